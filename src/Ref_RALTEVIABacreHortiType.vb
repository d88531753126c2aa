''' <summary>
''' Sends one Ref_RALTEVIABacreHortiType row at a time to its add, update or delete stored procedure,
''' and keeps the database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_RALTEVIABacreHortiType : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_RALTEVIABacreHortiType"
        m_IDColumn = "RALTEVIABacreHortiTypeID"
    End Sub
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim pRALTEVIABacreHortiTypeID As New SqlClient.SqlParameter("@RALTEVIABacreHortiTypeID", SqlDbType.Int)
        ' Description is capped at 50 characters, and SqlClient truncates a longer string to the
        ' parameter size.
        Dim pDescription As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        ' BacreHortiType goes as fixed-length character data and Active as a bit, so the row's
        ' values must convert to those types when the command runs.
        Dim pBacreHortiType As New SqlClient.SqlParameter("@BacreHortiType", SqlDbType.Char)
        Dim pActive As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim pUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' These directions let the procedure's message and status be read after ExecuteNonQuery
        ' returns.
        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue


        Dim params() As SqlClient.SqlParameter = _
         {pRALTEVIABacreHortiTypeID, pDescription, pBacreHortiType, pActive, pUpdateVer, pErrorMsg, pReturnValue}
        Dim sql As String

        ' Example: isAdd = False runs RU_Ref_RALTEVIABacreHortiType and isAdd = True runs
        ' RA_Ref_RALTEVIABacreHortiType.
        If isAdd Then
            sql = "RA_Ref_RALTEVIABacreHortiType"
        Else
            sql = "RU_Ref_RALTEVIABacreHortiType"
        End If

        'load the values into the parameter objects
        pRALTEVIABacreHortiTypeID.Value = dr.Item("RALTEVIABacreHortiTypeID")
        pDescription.Value = dr.Item("Description")
        pBacreHortiType.Value = dr.Item("BacreHortiType")
        pActive.Value = dr.Item("Active")
        ' All five column reads come before the Try, so a row without one of them throws to the
        ' caller rather than returning False.
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' Only a return value of 0 counts as success; for any other value the procedure's
            ' @ErrorMsg text becomes the last error.
            If pReturnValue.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                result = False
            Else
                result = True
            End If
            Return result

        Catch ex As Exception
            ' The message joins the procedure name and the exception text, so the caller can tell
            ' which call failed.
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim pRALTEVIABacreHortiTypeID As New SqlClient.SqlParameter("@RALTEVIABacreHortiTypeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = _
            {pRALTEVIABacreHortiTypeID, pErrorMsg, pReturnValue}


        'load the values into the parameter objects
        pRALTEVIABacreHortiTypeID.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        ' The delete call takes just the key plus the two values read back, @ErrorMsg and the
        ' return value.
        sql = "RD_Ref_RALTEVIABacreHortiType"
        Try
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' The rule is the same as in updateItem: a nonzero return gives False with @ErrorMsg
            ' in m_lastError, and 0 gives True and leaves m_lastError untouched.
            If pReturnValue.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                result = False
            Else
                result = True
            End If
            Return result


        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

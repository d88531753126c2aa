''' <summary>
''' Sends one Ref_RALTEVIABacrePlantPart row at a time to its add, update or delete stored procedure,
''' and keeps the database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_RALTEVIABacrePlantPart : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_RALTEVIABacrePlantPart"
        m_IDColumn = "RALTEVIABacrePlantPartID"
    End Sub
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim pRALTEVIABacrePlantPartID As New SqlClient.SqlParameter("@RALTEVIABacrePlantPartID", SqlDbType.Int)
        ' Description is capped at 50 characters, and a longer string is truncated to that size
        ' when sent.
        Dim pDescription As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' The procedure fills these two and they are read after the call; the other parameters
        ' only carry values in.
        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue


        ' Only three columns travel with a plant part (the ID, Description and UpdateVer), plus
        ' the two values read back.
        Dim params() As SqlClient.SqlParameter = _
         {pRALTEVIABacrePlantPartID, pDescription, pUpdateVer, pErrorMsg, pReturnValue}
        Dim sql As String

        ' isAdd = True runs RA_Ref_RALTEVIABacrePlantPart; otherwise RU_Ref_RALTEVIABacrePlantPart
        ' runs.
        If isAdd Then
            sql = "RA_Ref_RALTEVIABacrePlantPart"
        Else
            sql = "RU_Ref_RALTEVIABacrePlantPart"
        End If

        'load the values into the parameter objects
        pRALTEVIABacrePlantPartID.Value = dr.Item("RALTEVIABacrePlantPartID")
        pDescription.Value = dr.Item("Description")
        ' These reads are outside the Try, so a row missing any of the three columns throws to the
        ' caller.
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' A return value of 0 gives True; any other value gives False with @ErrorMsg copied
            ' into m_lastError.
            If pReturnValue.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                result = False
            Else
                result = True
            End If
            Return result

        Catch ex As Exception
            ' Any exception from the call is turned into False, with the procedure name and
            ' exception text kept in m_lastError.
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim pRALTEVIABacrePlantPartID As New SqlClient.SqlParameter("@RALTEVIABacrePlantPartID", SqlDbType.Int)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = _
            {pRALTEVIABacrePlantPartID, pErrorMsg, pReturnValue}


        'load the values into the parameter objects
        pRALTEVIABacrePlantPartID.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        ' Deletion needs only the key, and a refusal from the procedure comes back as a nonzero
        ' return value.
        sql = "RD_Ref_RALTEVIABacrePlantPart"
        Try
            ' ID is converted to an integer only when this runs, so an ID that cannot convert ends
            ' in the Catch and returns False.
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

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

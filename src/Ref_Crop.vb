Public Class Ref_Crop : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Crop"
        m_IDColumn = "CropID"
    End Sub
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim pActive As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim pCropID As New SqlClient.SqlParameter("@CropID", SqlDbType.Int)
        Dim pCropTypeID As New SqlClient.SqlParameter("@CropTypeID", SqlDbType.Int)
        Dim pDescription As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 255)
        Dim pUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue


        ' The array order does not follow the declarations: Active is declared first but comes
        ' fifth. Each value must go into the variable whose parameter name matches its column.
        Dim params() As SqlClient.SqlParameter = _
         {pCropID, pCropTypeID, pDescription, pUpdateVer, pActive, pErrorMsg, pReturnValue}
        Dim sql As String

        ' Example: isAdd = True runs RA_Ref_Crop and isAdd = False runs RU_Ref_Crop, with the same
        ' seven parameters either way.
        If isAdd Then
            sql = "RA_Ref_Crop"
        Else
            sql = "RU_Ref_Crop"
        End If

        'load the values into the parameter objects
        pCropID.Value = dr.Item("CropID")
        pCropTypeID.Value = dr.Item("CropTypeID")
        pDescription.Value = dr.Item("Description")
        pUpdateVer.Value = dr.Item("UpdateVer")
        ' Active is loaded last although it was declared first. A row missing any of these five
        ' columns throws here, outside the Try, so the caller sees the exception rather than
        ' False.
        pActive.Value = dr.Item("Active")
        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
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
            ' The message names the procedure, which tells an add failure apart from an update
            ' failure.
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim pCropID As New SqlClient.SqlParameter("@CropID", SqlDbType.Int)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = _
            {pCropID, pErrorMsg, pReturnValue}


        'load the values into the parameter objects
        pCropID.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        sql = "RD_Ref_Crop"
        ' ID goes into an Int parameter and is converted only when the command runs, so a value
        ' that cannot become an integer fails inside this Try and returns False.
        Try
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

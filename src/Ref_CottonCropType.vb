Public Class Ref_CottonCropType : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_CottonCropType"
        m_IDColumn = "CottonCropTypeID"
    End Sub
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim pCottonCropTypeID As New SqlClient.SqlParameter("@CottonCropTypeID", SqlDbType.Int)
        Dim pDescription As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 255)
        Dim pFactor As New SqlClient.SqlParameter("@Factor", SqlDbType.Decimal, 18, 4)
        Dim pUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' @ErrorMsg and RETURN_VALUE are read back after the call, and without these directions
        ' the procedure's values would not come back.
        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue


        Dim params() As SqlClient.SqlParameter = _
         {pCottonCropTypeID, pDescription, pFactor, pUpdateVer, pErrorMsg, pReturnValue}
        Dim sql As String

        ' isAdd picks the procedure: True gives RA_Ref_CottonCropType and False gives
        ' RU_Ref_CottonCropType, and both get the same parameter list.
        If isAdd Then
            sql = "RA_Ref_CottonCropType"
        Else
            sql = "RU_Ref_CottonCropType"
        End If

        'load the values into the parameter objects
        pCottonCropTypeID.Value = dr.Item("CottonCropTypeID")
        pDescription.Value = dr.Item("Description")
        pFactor.Value = dr.Item("Factor")
        ' These reads happen before the Try, so a row lacking one of these columns throws out of
        ' updateItem instead of returning False.
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rowsaffected As Integer

        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' A return value of 0 is success; any other value makes the text of @ErrorMsg the last
            ' error.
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

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim pCottonCropTypeID As New SqlClient.SqlParameter("@CottonCropTypeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlClient.SqlParameter = _
            {pCottonCropTypeID, pErrorMsg, pReturnValue}


        'load the values into the parameter objects
        pCottonCropTypeID.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        sql = "RD_Ref_CottonCropType"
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

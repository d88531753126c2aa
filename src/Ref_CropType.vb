Public Class Ref_CropType : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_CropType"
        m_IDColumn = "CropTypeID"
    End Sub
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim pAgeUnit As New SqlClient.SqlParameter("@AgeUnit", SqlDbType.VarChar, 50)
        Dim pDescription As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 255)
        Dim pCropTypeID As New SqlClient.SqlParameter("@CropTypeID", SqlDbType.Int)
        Dim pActive As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' YieldUnit is an integer while AgeUnit is text of up to 50 characters, so the row's
        ' YieldUnit value must convert to an integer when the command runs.
        Dim pYieldUnit As New SqlClient.SqlParameter("@YieldUnit", SqlDbType.Int)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue


        ' The array order differs from the declaration order. Each value must be loaded into the
        ' variable whose parameter name matches its column, not by position.
        Dim params() As SqlClient.SqlParameter = _
         {pCropTypeID, pDescription, pAgeUnit, pYieldUnit, pUpdateVer, pActive, pErrorMsg, pReturnValue}
        Dim sql As String

        ' True runs RA_Ref_CropType and False runs RU_Ref_CropType; nothing else differs between
        ' adding and updating here.
        If isAdd Then
            sql = "RA_Ref_CropType"
        Else
            sql = "RU_Ref_CropType"
        End If

        'load the values into the parameter objects
        pCropTypeID.Value = dr.Item("CropTypeID")
        pDescription.Value = dr.Item("Description")
        pAgeUnit.Value = dr.Item("AgeUnit")
        pYieldUnit.Value = dr.Item("YieldUnit")
        pUpdateVer.Value = dr.Item("UpdateVer")
        ' A missing column makes dr.Item throw here, before the Try, so that error reaches the
        ' caller instead of becoming False.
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
            ' m_lastError is set only on failure, so after True it still holds whatever an earlier
            ' call left there.
            Return result

        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim pCropTypeID As New SqlClient.SqlParameter("@CropTypeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = _
            {pCropTypeID, pErrorMsg, pReturnValue}


        'load the values into the parameter objects
        pCropTypeID.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        sql = "RD_Ref_CropType"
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

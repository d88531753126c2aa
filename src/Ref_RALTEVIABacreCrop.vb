''' <summary>
''' Sends one Ref_RALTEVIABacreCrop row at a time to its add, update or delete stored procedure, and
''' keeps the database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_RALTEVIABacreCrop : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_RALTEVIABacreCrop"
        m_IDColumn = "RALTEVIABacreCropID"
    End Sub
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim pRALTEVIABacreCropID As New SqlClient.SqlParameter("@RALTEVIABacreCropID", SqlDbType.Int)
        ' Description is limited to 50 characters here, and SqlClient cuts a longer string to that
        ' size before sending it.
        Dim pDescription As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pCropID As New SqlClient.SqlParameter("@CropID", SqlDbType.Int)
        Dim pEvaluationID As New SqlClient.SqlParameter("@EvaluationID", SqlDbType.Int)
        Dim pUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue


        ' The procedures bind these parameters by name, so what matters is that each variable gets
        ' the column whose name it carries, not the array order.
        Dim params() As SqlClient.SqlParameter = _
         {pRALTEVIABacreCropID, pDescription, pCropID, pEvaluationID, pUpdateVer, pErrorMsg, pReturnValue}
        Dim sql As String

        ' isAdd = True runs RA_Ref_RALTEVIABacreCrop, and False runs RU_Ref_RALTEVIABacreCrop with
        ' the same parameters.
        If isAdd Then
            sql = "RA_Ref_RALTEVIABacreCrop"
        Else
            sql = "RU_Ref_RALTEVIABacreCrop"
        End If

        'load the values into the parameter objects
        pRALTEVIABacreCropID.Value = dr.Item("RALTEVIABacreCropID")
        pDescription.Value = dr.Item("Description")
        pCropID.Value = dr.Item("CropID")
        pEvaluationID.Value = dr.Item("EvaluationID")
        ' The row must hold all five columns; these reads sit outside the Try, so a missing one
        ' throws to the caller.
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' Return value 0 means success. Any other value, for example 1, makes the method
            ' return False with @ErrorMsg as the reason.
            If pReturnValue.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                result = False
            Else
                result = True
            End If
            Return result

        Catch ex As Exception
            ' Exceptions from the call, such as a lost connection or a missing procedure, become a
            ' False result with a message naming the procedure.
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function


    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim pRALTEVIABacreCropID As New SqlClient.SqlParameter("@RALTEVIABacreCropID", SqlDbType.Int)
        Dim pErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pReturnValue.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = _
            {pRALTEVIABacreCropID, pErrorMsg, pReturnValue}


        'load the values into the parameter objects
        pRALTEVIABacreCropID.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        ' Deleting needs only the key, and the procedure's return value and @ErrorMsg are handled
        ' as in updateItem.
        sql = "RD_Ref_RALTEVIABacreCrop"
        ' ID is converted to an integer only when the command runs, so a value that cannot convert
        ' is caught below and returns False.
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

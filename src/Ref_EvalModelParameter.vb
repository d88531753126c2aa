' Persists rows of a table keyed by EvalModelParameterID by calling stored procedures on the
' inherited connection m_cnn. updateItem picks the add (RA_) or update (RU_) procedure, then sends
' the key, Description and UpdateVer taken from a DataRow. deleteItem sends the key alone to the
' RD_ procedure. Both methods signal failure by returning False and leave the explanation in
' m_lastError; a nonzero procedure return value and a thrown exception are both handled this way.
Imports System.Data.SqlClient

Public Class Ref_EvalModelParameter
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_EvalModelParameter"
        ' These inherited fields name the table and the key column that deleteItem identifies rows
        ' by.
        m_IDColumn = "EvalModelParameterID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String

        ' Only the procedure name depends on isAdd; the parameter list is identical for add and
        ' update.
        If isAdd = True Then
            spName = "RA_Ref_EvalModelParameter"
        Else
            spName = "RU_Ref_EvalModelParameter"
        End If

        Dim pEvalModelParameterID As New SqlParameter("@EvalModelParameterID", SqlDbType.Int)
		Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue

        ' The parameters are referenced from this array, so assigning their values afterwards
        ' still affects the executed call.
        Dim p() As SqlParameter = {pEvalModelParameterID, pDescription, pUpdateVer, pErrorMsg, pRV}
        ' Column lookups sit before the Try; a row without one of these columns throws to the
        ' caller and leaves m_lastError untouched.
        pEvalModelParameterID.Value = dr.Item("EvalModelParameterID")
		pDescription.Value = dr.Item("Description")
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            ' The return value decides success: zero returns True, and anything else copies
            ' @ErrorMsg into m_lastError.
            If pRV.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch exp As Exception
            ' The message names the procedure, for example "Error executing Stored Procedure
            ' 'RA_Ref_EvalModelParameter' - ", followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & exp.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pEvalModelParameterID As New SqlParameter("@EvalModelParameterID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue
        Dim p() As SqlParameter = {pEvalModelParameterID, pErrorMsg, pRV}
        ' ID goes in unchecked; if it cannot be converted to Int, the failure happens during
        ' execution and is caught below.
        pEvalModelParameterID.Value = ID

        Dim spName As String = "RD_Ref_EvalModelParameter"
        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            If pRV.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch exp As Exception
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & exp.Message
            Return False
        End Try
    End Function

End Class

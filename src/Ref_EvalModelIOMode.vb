' Adds, updates and deletes rows of a table keyed by EvalModelIOModeID through RA_, RU_ and RD_
' stored procedures on the inherited connection m_cnn. updateItem maps the key, Description and
' UpdateVer from a DataRow, and deleteItem passes only the key. Each method reports success as
' True; on failure it returns False with the reason in m_lastError, taken either from the
' procedure's @ErrorMsg output or from a caught exception.
Imports System.Data.SqlClient

Public Class Ref_EvalModelIOMode
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_EvalModelIOMode"
        ' The key column named here is the one both methods send as @EvalModelIOModeID.
        m_IDColumn = "EvalModelIOModeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String

        ' The same parameters are sent for both add and update, so an added row still has to carry
        ' EvalModelIOModeID and UpdateVer.
        If isAdd = True Then
            spName = "RA_Ref_EvalModelIOMode"
        Else
            spName = "RU_Ref_EvalModelIOMode"
        End If

        Dim pEvalModelIOModeID As New SqlParameter("@EvalModelIOModeID", SqlDbType.Int)
		Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue

        Dim p() As SqlParameter = {pEvalModelIOModeID, pDescription, pUpdateVer, pErrorMsg, pRV}
        ' Values are set after the array is built; this works because the array refers to these
        ' same parameter objects.
        pEvalModelIOModeID.Value = dr.Item("EvalModelIOModeID")
		' Reading the row happens outside the Try, so a missing column raises an exception to the
		' caller.
		pDescription.Value = dr.Item("Description")
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            ' @ErrorMsg is read only when the return value is nonzero; on a zero return it is
            ' ignored and the method succeeds.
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

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pEvalModelIOModeID As New SqlParameter("@EvalModelIOModeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue
        Dim p() As SqlParameter = {pEvalModelIOModeID, pErrorMsg, pRV}
        ' The ID's type is not checked here; a mismatch surfaces when the command executes and is
        ' caught into m_lastError.
        pEvalModelIOModeID.Value = ID

        Dim spName As String = "RD_Ref_EvalModelIOMode"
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

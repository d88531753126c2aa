' Writes rows keyed by EvalModelAnalyteID to the database through stored procedures, using the
' connection m_cnn inherited from ReferenceUpdateTable. updateItem copies the key, four other ID
' columns and UpdateVer from a DataRow and calls either the add or the update procedure.
' deleteItem sends only the key to the delete procedure. Both methods return False on failure and
' put the reason in m_lastError, whether the procedure signals failure with a nonzero return value
' or the call throws.
Imports System.Data.SqlClient

Public Class Ref_EvalModelAnalyte
    Inherits ReferenceUpdateTable

    Public Sub New()
        ' Stores the table name and key column in inherited fields; the key column is the same one
        ' deleteItem sends as its only input.
        m_tableName = "Ref_EvalModelAnalyte"
        m_IDColumn = "EvalModelAnalyteID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String

        ' isAdd chooses only the procedure name. Add and update send the same parameter list, key
        ' and UpdateVer included, so the row needs every one of these columns in both cases.
        If isAdd = True Then
            spName = "RA_Ref_EvalModelAnalyte"
        Else
            spName = "RU_Ref_EvalModelAnalyte"
        End If

        Dim pEvalModelAnalyteID As New SqlParameter("@EvalModelAnalyteID", SqlDbType.Int)
		Dim pEvalModelID As New SqlParameter("@EvalModelID", SqlDbType.Int)
		Dim pAnalyteID As New SqlParameter("@AnalyteID", SqlDbType.Int)
		Dim pEvalModelParameterID As New SqlParameter("@EvalModelParameterID", SqlDbType.Int)
		Dim pEvalModelIOModeID As New SqlParameter("@EvalModelIOModeID", SqlDbType.Int)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue

        ' The array holds references to the parameter objects, so the values assigned below still
        ' reach the call.
        Dim p() As SqlParameter = {pEvalModelAnalyteID, pEvalModelID, pAnalyteID, pEvalModelParameterID, pEvalModelIOModeID, pUpdateVer, pErrorMsg, pRV}
        ' These lookups run before the Try, so a column missing from the row throws out of the
        ' method and is not caught into m_lastError.
        pEvalModelAnalyteID.Value = dr.Item("EvalModelAnalyteID")
		pEvalModelID.Value = dr.Item("EvalModelID")
		pAnalyteID.Value = dr.Item("AnalyteID")
		pEvalModelParameterID.Value = dr.Item("EvalModelParameterID")
		pEvalModelIOModeID.Value = dr.Item("EvalModelIOModeID")
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            ' A nonzero return value is treated as a refusal: whatever text the procedure wrote to
            ' @ErrorMsg becomes m_lastError and the method returns False.
            If pRV.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch exp As Exception
            ' For a failed update this reads "Error executing Stored Procedure
            ' 'RU_Ref_EvalModelAnalyte' - " followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & exp.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pEvalModelAnalyteID As New SqlParameter("@EvalModelAnalyteID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue
        Dim p() As SqlParameter = {pEvalModelAnalyteID, pErrorMsg, pRV}
        ' ID is an Object; it is converted to Int only when the command runs inside the Try, so an
        ' unconvertible ID ends as an m_lastError message and not as an exception.
        pEvalModelAnalyteID.Value = ID

        Dim spName As String = "RD_Ref_EvalModelAnalyte"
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

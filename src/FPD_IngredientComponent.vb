''' <summary>
''' Persists FPD_IngredientComponent rows by stored procedure. updateItem maps one DataRow,
''' including a Float quantity and a short display-type code, to the add or update procedure, and
''' deleteItem sends an ID to the delete procedure. Both run on the inherited connection m_cnn and
''' return True only when the procedure returns 0; otherwise they return False with a reason in
''' m_lastError.
''' </summary>
Public Class FPD_IngredientComponent
	Inherits ReferenceUpdateTable
	Public Sub New()
		MyBase.New()
		m_tableName = "FPD_IngredientComponent"
		m_IDColumn = "FPDIngredientComponentID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim ID As New SqlClient.SqlParameter("@FPDIngredientComponentID", SqlDbType.Int)
		Dim prmFPDIngredientID As New SqlClient.SqlParameter("@FPDIngredientID", SqlDbType.Int)
		Dim FPDComponentID As New SqlClient.SqlParameter("@FPDComponentID", SqlDbType.Int)
		Dim FPDSourceID As New SqlClient.SqlParameter("@FPDSourceID", SqlDbType.Int)
		Dim Quantity As New SqlClient.SqlParameter("@Quantity", SqlDbType.Float)
		Dim FPDDisplayTypeID As New SqlClient.SqlParameter("@FPDDisplayTypeID", SqlDbType.VarChar, 5)
		Dim prmUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue

		' SqlClient matches stored-procedure parameters by name, so the name strings above must
		' equal the procedure's parameter names; the order in this array does not matter.
		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {ID, prmFPDIngredientID, FPDComponentID, _
			FPDSourceID, Quantity, FPDDisplayTypeID, prmUpdateVer, prmErrorMsg, prmReturnValue}

		ID.Value = dr("FPDIngredientComponentID")
		prmFPDIngredientID.Value = dr("FPDIngredientID")
		FPDComponentID.Value = dr("FPDComponentID")
		FPDSourceID.Value = dr("FPDSourceID")
		Quantity.Value = dr("Quantity")
		FPDDisplayTypeID.Value = dr("FPDDisplayTypeID")
		prmUpdateVer.Value = dr("UpdateVer")

		'now call the appropriate SProc
		Dim procName As String
		If isAdd Then
			procName = "RA_FPD_IngredientComponent"
		Else
			procName = "RU_FPD_IngredientComponent"
		End If

		Try
			Dim ct As Integer = SqlHelper.ExecuteNonQuery(m_cnn, System.Data.CommandType.StoredProcedure, procName, prmArray)
			If (prmReturnValue.Value <> 0) Then
				m_lastError = prmErrorMsg.Value
				Return False
			End If
			Return True
		Catch e2 As Exception
			' Any exception from the call ends here instead of reaching the caller. For example, a
			' failure in RA_FPD_IngredientComponent with the message "Timeout expired" leaves
			' m_lastError as "Error executing Stored Procedure 'RA_FPD_IngredientComponent' -
			' Timeout expired".
			m_lastError = "Error executing Stored Procedure '" & procName & "' - " & e2.Message
			Return False
		End Try
	End Function

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim prmID As New SqlClient.SqlParameter("@FPDIngredientComponentID", SqlDbType.Int)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue
		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmErrorMsg, prmReturnValue}

		' ID is passed as given into an Int parameter. A return code other than 0 from
		' RD_FPD_IngredientComponent yields False with its @ErrorMsg text.
		prmID.Value = ID
		'now call the appropriate SProc
		Dim procName As String = "RD_FPD_IngredientComponent"
		Try
			Dim ct As Integer = SqlHelper.ExecuteNonQuery(m_cnn, System.Data.CommandType.StoredProcedure, procName, prmArray)
			If (prmReturnValue.Value <> 0) Then
				m_lastError = prmErrorMsg.Value
				Return False
			End If
			Return True
		Catch e2 As Exception
			m_lastError = "Error executing Stored Procedure '" & procName & "' - " & e2.Message
			Return False
		End Try
	End Function
End Class

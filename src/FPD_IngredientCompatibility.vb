''' <summary>
''' Writes single FPD_IngredientCompatibility rows to the database through stored procedures.
''' updateItem sends the fields of a DataRow to an add or update procedure, and deleteItem sends one
''' ID to a delete procedure. Both run on the inherited connection m_cnn and follow the same outcome
''' rule: True only when the call completes and the procedure returns 0, otherwise False with the
''' reason left in m_lastError. The constructor only fills the inherited table name and ID column
''' fields.
''' </summary>
Public Class FPD_IngredientCompatibility
	Inherits ReferenceUpdateTable
	Public Sub New()
		MyBase.New()
		m_tableName = "FPD_IngredientCompatibility"
		m_IDColumn = "FPDIngredientCompatibilityID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim prmID As New SqlClient.SqlParameter("@FPDIngredientCompatibilityID", SqlDbType.Int)
		Dim prmFPDApplicationTypeID As New SqlClient.SqlParameter("@FPDApplicationTypeID", SqlDbType.Int)
		Dim prmFPDIngredientID As New SqlClient.SqlParameter("@FPDIngredientID", SqlDbType.Int)
		Dim prmFPDMixedIngredientID As New SqlClient.SqlParameter("@FPDMixedIngredientID", SqlDbType.Int)
		Dim prmFPDCompatibilityStateID As New SqlClient.SqlParameter("@FPDCompatibilityStateID", SqlDbType.VarChar, 3)
		Dim prmUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue

		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmFPDApplicationTypeID, prmFPDIngredientID, _
			prmFPDMixedIngredientID, prmFPDCompatibilityStateID, prmUpdateVer, prmErrorMsg, prmReturnValue}

		' The values are assigned after the array is built, which works because the array holds
		' these same parameter objects. A missing column makes dr(...) throw here, before the Try,
		' so that error reaches the caller instead of m_lastError.
		prmID.Value = dr("FPDIngredientCompatibilityID")
		prmFPDApplicationTypeID.Value = dr("FPDApplicationTypeID")
		prmFPDIngredientID.Value = dr("FPDIngredientID")
		prmFPDMixedIngredientID.Value = dr("FPDMixedIngredientID")
		prmFPDCompatibilityStateID.Value = dr("FPDCompatibilityStateID")
		prmUpdateVer.Value = dr("UpdateVer")

		'now call the appropriate SProc
		Dim procName As String
		If isAdd Then
			procName = "RA_FPD_IngredientCompatibility"
		Else
			procName = "RU_FPD_IngredientCompatibility"
		End If

		Try
			Dim ct As Integer = SqlHelper.ExecuteNonQuery(m_cnn, System.Data.CommandType.StoredProcedure, procName, prmArray)
			' A nonzero return code means the procedure refused the change. For example, a return
			' of 1 copies the @ErrorMsg text into m_lastError and the caller gets False.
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

	''' <summary>
	''' Deletes one row by its ID through RD_FPD_IngredientCompatibility, with the same return-code
	''' and exception handling as updateItem.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim prmID As New SqlClient.SqlParameter("@FPDIngredientCompatibilityID", SqlDbType.Int)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue
		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmErrorMsg, prmReturnValue}

		prmID.Value = ID
		'now call the appropriate SProc
		Dim procName As String = "RD_FPD_IngredientCompatibility"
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

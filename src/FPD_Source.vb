''' <summary>
''' Adds, updates and deletes FPD_Source rows through the RA_, RU_ and RD_FPD_Source procedures on
''' the inherited connection m_cnn. updateItem reads the enterprise, name, default table and
''' UpdateVer values from the DataRow, while deleteItem needs only the ID. Callers read m_lastError
''' after a False result.
''' </summary>
Public Class FPD_Source
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "FPD_Source"
		m_IDColumn = "FPDSourceID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim prmID As New SqlClient.SqlParameter("@FPDSourceID", SqlDbType.Int)
		Dim prmEnterpriseID As New SqlClient.SqlParameter("@EnterpriseID", SqlDbType.Int)
		Dim prmSourceName As New SqlClient.SqlParameter("@SourceName", SqlDbType.VarChar, 50)
		Dim prmDefaultTableID As New SqlClient.SqlParameter("@DefaultTableID", SqlDbType.Int)
		Dim prmUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		' Without these directions the procedure's message and return code would not be copied
		' back, and the check after ExecuteNonQuery would have nothing to read.
		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue

		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmEnterpriseID, prmSourceName, prmDefaultTableID, prmUpdateVer, prmErrorMsg, prmReturnValue}

		prmID.Value = dr("FPDSourceID")
		prmEnterpriseID.Value = dr("EnterpriseID")
		prmSourceName.Value = dr("SourceName")
		prmDefaultTableID.Value = dr("DefaultTableID")
		prmUpdateVer.Value = dr("UpdateVer")

		'now call the appropriate SProc
		Dim procName As String
		' The same seven parameters go to both procedures, so even an add passes the row's
		' FPDSourceID and UpdateVer columns as they stand.
		If isAdd Then
			procName = "RA_FPD_Source"
		Else
			procName = "RU_FPD_Source"
		End If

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

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim prmID As New SqlClient.SqlParameter("@FPDSourceID", SqlDbType.Int)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue
		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmErrorMsg, prmReturnValue}

		' Delete follows the same rule as updateItem: 0 from RD_FPD_Source means True, and
		' anything else means False with the procedure's message.
		prmID.Value = ID
		'now call the appropriate SProc
		Dim procName As String = "RD_FPD_Source"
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

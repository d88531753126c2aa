''' <summary>
''' Adds, updates and deletes FPD_Status rows by stored procedure on the inherited connection m_cnn,
''' using a short text key rather than a numeric one. Each method reports success as True and leaves
''' the reason for any failure in m_lastError.
''' </summary>
Public Class FPD_Status
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "FPD_Status"
		m_IDColumn = "FPDStatusId"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		' The key here is VarChar of size 5, not Int, so IDs are sent as text. SqlClient sends at
		' most 5 characters of a longer value.
		Dim ID As New SqlClient.SqlParameter("@FPDStatusId", SqlDbType.VarChar, 5)
		Dim StatusName As New SqlClient.SqlParameter("@StatusName", SqlDbType.VarChar, 50)
		Dim prmUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue

		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {ID, StatusName, prmUpdateVer, prmErrorMsg, prmReturnValue}

		ID.Value = dr("FPDStatusId")
		StatusName.Value = dr("StatusName")
		prmUpdateVer.Value = dr("UpdateVer")

		'now call the appropriate SProc
		Dim procName As String
		If isAdd Then
			procName = "RA_FPD_Status"
		Else
			procName = "RU_FPD_Status"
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
		' This must stay VarChar 5 to match the key type used in updateItem, since the ID passed
		' in is the same text key.
		Dim prmID As New SqlClient.SqlParameter("@FPDStatusId", SqlDbType.VarChar, 5)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue


		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmErrorMsg, prmReturnValue}

		prmID.Value = ID
		'now call the appropriate SProc
		Dim procName As String = "RD_FPD_Status"
		Try
			Dim ct As Integer = SqlHelper.ExecuteNonQuery(m_cnn, System.Data.CommandType.StoredProcedure, procName, prmArray)
			' Success depends only on the procedure's return code, not on how many rows changed. A
			' nonzero code copies @ErrorMsg into m_lastError.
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

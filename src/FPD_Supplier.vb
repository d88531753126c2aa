''' <summary>
''' Maintains FPD_Supplier rows, each holding a name, postal details and contact details, through
''' stored procedures on the inherited connection m_cnn. updateItem copies eleven columns, ID
''' included, plus UpdateVer from a DataRow into parameters and calls the add or update procedure.
''' deleteItem calls the delete procedure with an ID. Both return False and set m_lastError when the
''' procedure returns nonzero or the call throws.
''' </summary>
Public Class FPD_Supplier
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "FPD_Supplier"
		m_IDColumn = "FPDSupplierID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim prmID As New SqlClient.SqlParameter("@FPDSupplierID", SqlDbType.Int)
		' The sizes give the longest text sent for each field, for example 20 characters for
		' Postcode and 150 for Website. A longer string in the row is cut to that length by
		' SqlClient.
		Dim prmSupplierName As New SqlClient.SqlParameter("@SupplierName", SqlDbType.VarChar, 100)
		Dim prmAddress As New SqlClient.SqlParameter("@Address", SqlDbType.VarChar, 100)
		Dim prmState As New SqlClient.SqlParameter("@State", SqlDbType.VarChar, 50)
		Dim prmCity As New SqlClient.SqlParameter("@City", SqlDbType.VarChar, 100)
		Dim prmPostcode As New SqlClient.SqlParameter("@Postcode", SqlDbType.VarChar, 20)
		Dim prmTelephone As New SqlClient.SqlParameter("@Telephone", SqlDbType.VarChar, 50)
		Dim prmFax As New SqlClient.SqlParameter("@Fax", SqlDbType.VarChar, 50)
		Dim prmEmail As New SqlClient.SqlParameter("@Email", SqlDbType.VarChar, 100)
		Dim prmWebsite As New SqlClient.SqlParameter("@Website", SqlDbType.VarChar, 150)
		Dim prmContactPerson As New SqlClient.SqlParameter("@ContactPerson", SqlDbType.VarChar, 100)
		Dim prmUpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue

		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmSupplierName, prmAddress, prmState, prmCity, prmPostcode, _
		prmTelephone, prmFax, prmEmail, prmWebsite, prmContactPerson, prmUpdateVer, prmErrorMsg, prmReturnValue}

		' A DBNull in any of these columns is passed through and reaches the procedure as SQL
		' NULL. A missing column throws here, outside the Try, so that error goes to the caller.
		prmID.Value = dr("FPDSupplierID")
		prmSupplierName.Value = dr("SupplierName")
		prmAddress.Value = dr("Address")
		prmState.Value = dr("State")
		prmCity.Value = dr("City")
		prmPostcode.Value = dr("Postcode")
		prmTelephone.Value = dr("Telephone")
		prmFax.Value = dr("Fax")
		prmEmail.Value = dr("Email")
		prmWebsite.Value = dr("Website")
		prmContactPerson.Value = dr("ContactPerson")
		prmUpdateVer.Value = dr("UpdateVer")

		'now call the appropriate SProc
		Dim procName As String
		If isAdd Then
			procName = "RA_FPD_Supplier"
		Else
			procName = "RU_FPD_Supplier"
		End If

		' Failures inside the call are turned into a False result, with the procedure name
		' recorded in m_lastError.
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
		Dim prmID As New SqlClient.SqlParameter("@FPDSupplierID", SqlDbType.Int)
		Dim prmErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim prmReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		prmErrorMsg.Direction = ParameterDirection.Output
		prmReturnValue.Direction = ParameterDirection.ReturnValue
		Dim prmArray() As SqlClient.SqlParameter = New SqlClient.SqlParameter() {prmID, prmErrorMsg, prmReturnValue}

		' ID goes into an Int parameter as given, and the return code from RD_FPD_Supplier alone
		' decides the result.
		prmID.Value = ID
		'now call the appropriate SProc
		Dim procName As String = "RD_FPD_Supplier"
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

''' <summary>
''' Adds, updates and deletes Ref_RALTEVIASoilLupinHI rows through the RA_, RU_ and RD_ stored
''' procedures, keyed by RALTEVIASoilLupinHIID. The constructor names the table and ID column for
''' the base class. updateItem maps a DataRow's ID, Description and UpdateVer into parameters, and
''' deleteItem needs only the ID. Both methods return False on a nonzero procedure return code or an
''' exception, with the reason stored in m_lastError.
''' </summary>
Public Class Ref_RALTEVIASoilLupinHI
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "Ref_RALTEVIASoilLupinHI"
		m_IDColumn = "RALTEVIASoilLupinHIID"
	End Sub


	''' <summary>
	''' Rows in this list carry no Active column, unlike the soil grazing and texture lists, so only
	''' ID, Description and UpdateVer are sent.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim sqlParameters() As SqlClient.SqlParameter
		Dim sqlStoredProc As String
		If isAdd Then
			sqlStoredProc = "RA_Ref_RALTEVIASoilLupinHI"
		Else
			sqlStoredProc = "RU_Ref_RALTEVIASoilLupinHI"
		End If

		Dim Parameter_RALTEVIASoilLupinHIID As New SqlClient.SqlParameter("@RALTEVIASoilLupinHIID", SqlDbType.Int)
		Dim Parameter_Description As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
		Dim Parameter_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		' SqlClient matches stored-procedure parameters by name, so the order of this array does
		' not decide which value goes where.
		sqlParameters = New SqlClient.SqlParameter() {Parameter_RALTEVIASoilLupinHIID, Parameter_Description, Parameter_UpdateVer, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		Parameter_RALTEVIASoilLupinHIID.Value = dr("RALTEVIASoilLupinHIID")
		Parameter_Description.Value = dr("Description")
		Parameter_UpdateVer.Value = dr("UpdateVer")

		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			' The return value is read only after ExecuteNonQuery finishes; 0 means success, and
			' any other value copies @ErrorMsg into m_lastError.
			If Parameter_RETURN_VALUE.Value <> 0 Then
				m_lastError = Parameter_ERRORMSG.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sqlStoredProc & "' - " & ex.Message
			Return False
		End Try
	End Function

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim Parameter_RALTEVIASoilLupinHIID As New SqlClient.SqlParameter("@RALTEVIASoilLupinHIID", SqlDbType.Int)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		Dim sqlParameters() As SqlClient.SqlParameter = {Parameter_RALTEVIASoilLupinHIID, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		' Deletion sends only the key, so no row version goes with a delete.
		Parameter_RALTEVIASoilLupinHIID.Value = ID
		Dim sqlStoredProc As String = "RD_Ref_RALTEVIASoilLupinHI"
		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			If Parameter_RETURN_VALUE.Value <> 0 Then
				m_lastError = Parameter_ERRORMSG.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sqlStoredProc & "' - " & ex.Message
			Return False
		End Try
	End Function

End Class

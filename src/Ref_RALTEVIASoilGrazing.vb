''' <summary>
''' Keeps the Ref_RALTEVIASoilGrazing list through its RA_, RU_ and RD_ stored procedures.
''' </summary>
Public Class Ref_RALTEVIASoilGrazing
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "Ref_RALTEVIASoilGrazing"
		m_IDColumn = "RALTEVIASoilGrazingID"
	End Sub


	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim sqlParameters() As SqlClient.SqlParameter
		Dim sqlStoredProc As String
		If isAdd Then
			sqlStoredProc = "RA_Ref_RALTEVIASoilGrazing"
		Else
			sqlStoredProc = "RU_Ref_RALTEVIASoilGrazing"
		End If

		Dim Parameter_RALTEVIASoilGrazingID As New SqlClient.SqlParameter("@RALTEVIASoilGrazingID", SqlDbType.Int)
		' A Description longer than 50 characters is cut to 50 when sent, because the parameter
		' size is fixed here.
		Dim Parameter_Description As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
		Dim Parameter_Active As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
		' SqlDbType.Timestamp is the 8-byte rowversion type; the row's stored value is passed on
		' as read and is never generated here.
		Dim Parameter_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		' @ErrorMsg is output only, holds up to 255 characters, and is read back only when the
		' procedure returns nonzero.
		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		sqlParameters = New SqlClient.SqlParameter() {Parameter_RALTEVIASoilGrazingID, Parameter_Description, Parameter_Active, Parameter_UpdateVer, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		Parameter_RALTEVIASoilGrazingID.Value = dr("RALTEVIASoilGrazingID")
		Parameter_Description.Value = dr("Description")
		' A DBNull in Active or any other column is sent as SQL NULL, while a missing column
		' throws here, before the Try.
		Parameter_Active.Value = dr("Active")
		Parameter_UpdateVer.Value = dr("UpdateVer")

		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			If Parameter_RETURN_VALUE.Value <> 0 Then
				m_lastError = Parameter_ERRORMSG.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			' Connection and SQL errors land here, and m_lastError then reads, for example, Error
			' executing Stored Procedure 'RU_Ref_RALTEVIASoilGrazing' followed by the exception
			' message.
			m_lastError = "Error executing Stored Procedure '" & sqlStoredProc & "' - " & ex.Message
			Return False
		End Try
	End Function

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim Parameter_RALTEVIASoilGrazingID As New SqlClient.SqlParameter("@RALTEVIASoilGrazingID", SqlDbType.Int)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		Dim sqlParameters() As SqlClient.SqlParameter = {Parameter_RALTEVIASoilGrazingID, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		' ID is passed through unconverted; SqlClient turns it into an int when the command runs,
		' so a bad value fails inside the Try and returns False.
		Parameter_RALTEVIASoilGrazingID.Value = ID
		Dim sqlStoredProc As String = "RD_Ref_RALTEVIASoilGrazing"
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

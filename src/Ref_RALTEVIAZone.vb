''' <summary>
''' Keeps the Ref_RALTEVIAZone list; each zone row also carries a RegionID.
''' </summary>
Public Class Ref_RALTEVIAZone
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		' The table and key names are set here for the base class; RALTEVIAZoneID is also the
		' column updateItem pulls from dr.
		m_tableName = "Ref_RALTEVIAZone"
		m_IDColumn = "RALTEVIAZoneID"
	End Sub


	''' <summary>
	''' Sends the zone's ID, Description, RegionID, Active and UpdateVer to RA_Ref_RALTEVIAZone when
	''' isAdd is True, and otherwise to RU_Ref_RALTEVIAZone.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim sqlParameters() As SqlClient.SqlParameter
		Dim sqlStoredProc As String
		If isAdd Then
			sqlStoredProc = "RA_Ref_RALTEVIAZone"
		Else
			sqlStoredProc = "RU_Ref_RALTEVIAZone"
		End If

		Dim Parameter_RALTEVIAZoneID As New SqlClient.SqlParameter("@RALTEVIAZoneID", SqlDbType.Int)
		Dim Parameter_Description As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
		' RegionID is an int parameter, and a DBNull RegionID in the row is passed on as SQL NULL.
		Dim Parameter_RegionID As New SqlClient.SqlParameter("@RegionID", SqlDbType.Int)
		Dim Parameter_Active As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
		Dim Parameter_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		' The output and return-value parameters go in the same array, so they are attached to the
		' command and their values can be read after the call.
		sqlParameters = New SqlClient.SqlParameter() {Parameter_RALTEVIAZoneID, Parameter_Description, Parameter_RegionID, Parameter_Active, Parameter_UpdateVer, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		Parameter_RALTEVIAZoneID.Value = dr("RALTEVIAZoneID")
		Parameter_Description.Value = dr("Description")
		Parameter_RegionID.Value = dr("RegionID")
		Parameter_Active.Value = dr("Active")
		' UpdateVer must hold the byte array of the row's rowversion, and it is sent back as read.
		Parameter_UpdateVer.Value = dr("UpdateVer")

		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			' Only 0 counts as success; for example, a return of -1 gives False with m_lastError
			' set from @ErrorMsg.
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

	''' <summary>
	''' Deletes by RALTEVIAZoneID through RD_Ref_RALTEVIAZone and returns False on any failure.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim Parameter_RALTEVIAZoneID As New SqlClient.SqlParameter("@RALTEVIAZoneID", SqlDbType.Int)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		Dim sqlParameters() As SqlClient.SqlParameter = {Parameter_RALTEVIAZoneID, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		' ID is passed as given and converted to int only when the command runs, so a conversion
		' failure is caught below.
		Parameter_RALTEVIAZoneID.Value = ID
		Dim sqlStoredProc As String = "RD_Ref_RALTEVIAZone"
		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			If Parameter_RETURN_VALUE.Value <> 0 Then
				m_lastError = Parameter_ERRORMSG.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			' Exceptions are not rethrown, so callers see only False and must read m_lastError for
			' the cause.
			m_lastError = "Error executing Stored Procedure '" & sqlStoredProc & "' - " & ex.Message
			Return False
		End Try
	End Function

End Class

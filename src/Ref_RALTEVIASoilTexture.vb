''' <summary>
''' Keeps the Ref_RALTEVIASoilTexture list through its add, update and delete stored procedures.
''' </summary>
Public Class Ref_RALTEVIASoilTexture
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		' The key column named here is the same column updateItem reads from the row.
		m_tableName = "Ref_RALTEVIASoilTexture"
		m_IDColumn = "RALTEVIASoilTextureID"
	End Sub


	''' <summary>
	''' Builds six parameters from dr and runs RA_Ref_RALTEVIASoilTexture when isAdd is True,
	''' otherwise RU_Ref_RALTEVIASoilTexture.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim sqlParameters() As SqlClient.SqlParameter
		Dim sqlStoredProc As String
		If isAdd Then
			sqlStoredProc = "RA_Ref_RALTEVIASoilTexture"
		Else
			sqlStoredProc = "RU_Ref_RALTEVIASoilTexture"
		End If

		Dim Parameter_RALTEVIASoilTextureID As New SqlClient.SqlParameter("@RALTEVIASoilTextureID", SqlDbType.Int)
		Dim Parameter_Description As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
		' Active travels as a bit, so the DataRow value must convert to Boolean; True is sent as 1
		' and False as 0.
		Dim Parameter_Active As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
		Dim Parameter_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		sqlParameters = New SqlClient.SqlParameter() {Parameter_RALTEVIASoilTextureID, Parameter_Description, Parameter_Active, Parameter_UpdateVer, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		' Values are read by column name from dr, so the DataRow must carry RALTEVIASoilTextureID,
		' Description, Active and UpdateVer.
		Parameter_RALTEVIASoilTextureID.Value = dr("RALTEVIASoilTextureID")
		Parameter_Description.Value = dr("Description")
		Parameter_Active.Value = dr("Active")
		Parameter_UpdateVer.Value = dr("UpdateVer")

		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			' Value is an Object, so this compares it late-bound against 0: a return of 0 gives
			' True, and anything else returns False with @ErrorMsg as the reason.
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
		' Sends only the key plus the same @ErrorMsg and return-value pair, through
		' RD_Ref_RALTEVIASoilTexture.
		Dim Parameter_RALTEVIASoilTextureID As New SqlClient.SqlParameter("@RALTEVIASoilTextureID", SqlDbType.Int)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		Dim sqlParameters() As SqlClient.SqlParameter = {Parameter_RALTEVIASoilTextureID, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		Parameter_RALTEVIASoilTextureID.Value = ID
		Dim sqlStoredProc As String = "RD_Ref_RALTEVIASoilTexture"
		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			If Parameter_RETURN_VALUE.Value <> 0 Then
				m_lastError = Parameter_ERRORMSG.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			' Any exception, including a failed ID conversion, is reported through m_lastError
			' rather than rethrown.
			m_lastError = "Error executing Stored Procedure '" & sqlStoredProc & "' - " & ex.Message
			Return False
		End Try
	End Function

End Class

Public Class Ref_EvalModel
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "Ref_EvalModel"
		m_IDColumn = "EvalModelID"
	End Sub


	''' <summary>
	''' isAdd chooses the procedure: True calls RA_Ref_EvalModel and False calls RU_Ref_EvalModel,
	''' and both receive the same five parameters.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim sqlParameters() As SqlClient.SqlParameter
		Dim sqlStoredProc As String
		If isAdd Then
			sqlStoredProc = "RA_Ref_EvalModel"
		Else
			sqlStoredProc = "RU_Ref_EvalModel"
		End If

		Dim Parameter_EvalModelID As New SqlClient.SqlParameter("@EvalModelID", SqlDbType.Int)
		Dim Parameter_Description As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
		Dim Parameter_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		sqlParameters = New SqlClient.SqlParameter() {Parameter_EvalModelID, Parameter_Description, Parameter_UpdateVer, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		' These reads sit outside the Try, so a row that lacks any of these columns throws to the
		' caller instead of returning False.
		Parameter_EvalModelID.Value = dr("EvalModelID")
		Parameter_Description.Value = dr("Description")
		Parameter_UpdateVer.Value = dr("UpdateVer")

		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			' Only a return of 0 gives True; any other code, for example 1 with @ErrorMsg filled,
			' gives False with that text in m_lastError.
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
		Dim Parameter_EvalModelID As New SqlClient.SqlParameter("@EvalModelID", SqlDbType.Int)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		Dim sqlParameters() As SqlClient.SqlParameter = {Parameter_EvalModelID, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		Parameter_EvalModelID.Value = ID
		Dim sqlStoredProc As String = "RD_Ref_EvalModel"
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

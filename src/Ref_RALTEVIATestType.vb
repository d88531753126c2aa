''' <summary>
''' Keeps the Ref_RALTEVIATestType list, whose rows link a sample type, a horticulture type and a test
''' type rather than holding a description.
''' </summary>
Public Class Ref_RALTEVIATestType
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "Ref_RALTEVIATestType"
		m_IDColumn = "RALTEVIATestTypeID"
	End Sub


	''' <summary>
	''' All four ID columns are ints; isAdd selects RA_Ref_RALTEVIATestType, otherwise
	''' RU_Ref_RALTEVIATestType.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim sqlParameters() As SqlClient.SqlParameter
		Dim sqlStoredProc As String
		If isAdd Then
			sqlStoredProc = "RA_Ref_RALTEVIATestType"
		Else
			sqlStoredProc = "RU_Ref_RALTEVIATestType"
		End If

		Dim Parameter_RALTEVIATestTypeID As New SqlClient.SqlParameter("@RALTEVIATestTypeID", SqlDbType.Int)
		Dim Parameter_RALTEVIASampleTypeID As New SqlClient.SqlParameter("@RALTEVIASampleTypeID", SqlDbType.Int)
		Dim Parameter_RALTEVIABacreHortiTypeID As New SqlClient.SqlParameter("@RALTEVIABacreHortiTypeID", SqlDbType.Int)
		' TestTypeID has no RALTEVIA prefix, so both the row column and the parameter must be
		' named exactly TestTypeID.
		Dim Parameter_TestTypeID As New SqlClient.SqlParameter("@TestTypeID", SqlDbType.Int)
		Dim Parameter_Active As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
		Dim Parameter_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		' Eight parameters go out: six inputs taken from dr, plus @ErrorMsg and the return value,
		' which the procedure fills.
		sqlParameters = New SqlClient.SqlParameter() {Parameter_RALTEVIATestTypeID, Parameter_RALTEVIASampleTypeID, Parameter_RALTEVIABacreHortiTypeID, Parameter_TestTypeID, Parameter_Active, Parameter_UpdateVer, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		' Each link ID is copied from dr as it is; a DBNull reaches the procedure as SQL NULL, and
		' a missing column throws before the Try.
		Parameter_RALTEVIATestTypeID.Value = dr("RALTEVIATestTypeID")
		Parameter_RALTEVIASampleTypeID.Value = dr("RALTEVIASampleTypeID")
		Parameter_RALTEVIABacreHortiTypeID.Value = dr("RALTEVIABacreHortiTypeID")
		Parameter_TestTypeID.Value = dr("TestTypeID")
		Parameter_Active.Value = dr("Active")
		Parameter_UpdateVer.Value = dr("UpdateVer")

		Try
			' A run that inserts or updates nothing still returns True when the procedure returns
			' 0.
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			If Parameter_RETURN_VALUE.Value <> 0 Then
				m_lastError = Parameter_ERRORMSG.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			' The message names the procedure, for example Error executing Stored Procedure
			' 'RA_Ref_RALTEVIATestType' plus ex.Message, so add and update failures can be told
			' apart.
			m_lastError = "Error executing Stored Procedure '" & sqlStoredProc & "' - " & ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes one link row by RALTEVIATestTypeID through RD_Ref_RALTEVIATestType and reports
	''' failure the same way as updateItem.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim Parameter_RALTEVIATestTypeID As New SqlClient.SqlParameter("@RALTEVIATestTypeID", SqlDbType.Int)
		Dim Parameter_ERRORMSG As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Parameter_RETURN_VALUE As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		Parameter_ERRORMSG.Direction = ParameterDirection.Output
		Parameter_RETURN_VALUE.Direction = ParameterDirection.ReturnValue

		Dim sqlParameters() As SqlClient.SqlParameter = {Parameter_RALTEVIATestTypeID, Parameter_ERRORMSG, Parameter_RETURN_VALUE}

		Parameter_RALTEVIATestTypeID.Value = ID
		Dim sqlStoredProc As String = "RD_Ref_RALTEVIATestType"
		Try
			Dim nRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sqlStoredProc, sqlParameters)
			' A nonzero return code gives False, with the procedure's @ErrorMsg text stored in
			' m_lastError.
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

''' <summary>
''' Writes and deletes EnterpriseRegion rows through stored procedures on the inherited connection
''' m_cnn. The constructor fills the inherited table and key-column fields. updateItem copies four
''' row columns into parameters and calls RA_EnterpriseRegion for an add or RU_EnterpriseRegion for
''' an update. deleteItem sends only the key to RD_EnterpriseRegion. Both methods return a Boolean
''' and leave the reason for a failed call in m_lastError.
''' </summary>
Public Class EnterpriseRegion
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "EnterpriseRegion"
        m_IDColumn = "EnterpriseRegionID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

		Dim enterpriseIDParameter As System.Data.SqlClient.SqlParameter
		Dim spParameters As System.Data.SqlClient.SqlParameter()
		Dim spName As String
		Dim rowsAffected As Integer
		Dim rowIDParameter As System.Data.SqlClient.SqlParameter
		Dim errorParameter As System.Data.SqlClient.SqlParameter
		Dim retvalParameter As System.Data.SqlClient.SqlParameter

		' Add and update share one parameter list, so both procedures must accept these same
		' parameter names. Only the procedure name depends on isAdd.
		If isAdd Then
			spName = "RA_EnterpriseRegion"
		Else
            spName = "RU_EnterpriseRegion"
		End If

        rowIDParameter = New System.Data.SqlClient.SqlParameter("@EnterpriseRegionID", SqlDbType.Int)
        enterpriseIDParameter = New System.Data.SqlClient.SqlParameter("@EnterpriseID", SqlDbType.Int) 
        Dim RegionIDParameter As New System.Data.SqlClient.SqlParameter("@RegionID", SqlDbType.Int) 

        Dim updateVerParameter As New System.Data.SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        errorParameter = New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		retvalParameter = New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		' Only these two parameters bring values back. @ErrorMsg is an output limited to 255
		' characters, and RETURN_VALUE receives the integer the procedure returns.
		errorParameter.Direction = ParameterDirection.Output
		retvalParameter.Direction = ParameterDirection.ReturnValue

        spParameters = New SqlClient.SqlParameter() {rowIDParameter, enterpriseIDParameter, RegionIDParameter, updateVerParameter, _
            errorParameter, retvalParameter}

        'Populate parameters
            rowIDParameter.Value = dr("EnterpriseRegionID")
            ' These column reads come before the Try, so a row that lacks one of these columns
            ' throws to the caller instead of setting m_lastError. A DBNull in the row is sent as
            ' SQL NULL.
            enterpriseIDParameter.Value = dr.Item("EnterpriseID")
            RegionIDParameter.Value = dr.Item("RegionID")

        updateVerParameter.Value = dr.Item("UpdateVer")
		Try
			rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, spParameters)
			' Any non-zero return code counts as failure. For example, a return of 1 gives False
			' with the procedure's @ErrorMsg text stored in m_lastError.
			If retvalParameter.Value <> 0 Then
				m_lastError = errorParameter.Value
				Return False
			End If
			Return True
Catch ex As Exception
			' Call failures end up here. An add that fails produces "Error executing Stored
			' Procedure 'RA_EnterpriseRegion' - " followed by the exception message.
			m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
			Return False
		End Try

	End Function

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EnterpriseRegionID", System.Data.SqlDbType.Int)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", System.Data.SqlDbType.VarChar, 255)
		Dim retvalParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", System.Data.SqlDbType.Int)

		errorParameter.Direction = System.Data.ParameterDirection.Output
		retvalParameter.Direction = System.Data.ParameterDirection.ReturnValue

		Dim spParameters As System.Data.SqlClient.SqlParameter() = {rowIDParameter, errorParameter, retvalParameter}

		Dim spName As String
		Dim rowsAffected As Integer

		'Populate parameters
		rowIDParameter.Value = ID

        spName = "RD_EnterpriseRegion"
		Try
			rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, spParameters)
			If retvalParameter.Value <> 0 Then
				m_lastError = errorParameter.Value
				Return False
			End If
			Return True
Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
			Return False
		End Try

	End Function

End Class

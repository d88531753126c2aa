''' <summary>
''' Saves and deletes EvaluationAnalyteNonTested rows through stored procedures on the inherited
''' m_cnn connection. The constructor tells the base class which table and key column it handles.
''' updateItem copies six row columns into parameters and runs RA_EvaluationAnalyteNonTested for an
''' add or RU_EvaluationAnalyteNonTested for an update. deleteItem passes only the key to
''' RD_EvaluationAnalyteNonTested. Each returns True only when the procedure returns zero, and
''' otherwise leaves an explanation in m_lastError.
''' </summary>
Public Class EvaluationAnalyteNonTested
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "EvaluationAnalyteNonTested"
		m_IDColumn = "EvaluationAnalyteNonTestedID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

		Dim spParameters As System.Data.SqlClient.SqlParameter()
		Dim spName As String

		' The choice of procedure is the only difference between add and update. The parameter set
		' is the same, so both procedures must declare the same names.
		If isAdd Then
			spName = "RA_EvaluationAnalyteNonTested"
		Else
			spName = "RU_EvaluationAnalyteNonTested"
		End If

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationAnalyteNonTestedID", SqlDbType.Int)
		Dim evaluationIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationID", SqlDbType.Int)
		Dim AnalyteIDParameter As New System.Data.SqlClient.SqlParameter("@AnalyteID", SqlDbType.Int)
		' ApplyAmount is sent as Float, so the row's value must convert to a Double or be DBNull.
		Dim ApplyAmount As New System.Data.SqlClient.SqlParameter("@ApplyAmount", SqlDbType.Float)
		Dim CommentsParameter As New System.Data.SqlClient.SqlParameter("@Comments", SqlDbType.Text)
		Dim updateVerParameter As New System.Data.SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim retValParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		' The error text comes back through an output parameter sized at 255 characters. The
		' procedure's integer result arrives in RETURN_VALUE.
		errorParameter.Direction = ParameterDirection.Output
		retValParameter.Direction = ParameterDirection.ReturnValue

		spParameters = New System.Data.SqlClient.SqlParameter() {rowIDParameter, evaluationIDParameter, AnalyteIDParameter,
			ApplyAmount, CommentsParameter, updateVerParameter, errorParameter, retValParameter}

		'Populate parameters
        rowIDParameter.Value = dr.Item("EvaluationAnalyteNonTestedID")
        ' Row columns are read outside the Try. A column missing from the DataRow throws to the
        ' caller rather than being recorded in m_lastError.
        evaluationIDParameter.Value = dr.Item("EvaluationID")
        AnalyteIDParameter.Value = dr.Item("AnalyteID")
        ApplyAmount.Value = dr.Item("ApplyAmount")
        CommentsParameter.Value = dr.Item("Comments")
        updateVerParameter.Value = dr.Item("UpdateVer")

		Dim rowsAffected As Integer
		Try
			rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, spParameters)
			' Success is judged by the return code alone. Zero returns True, and any other code
			' returns False with @ErrorMsg as the reason.
			If retValParameter.Value <> 0 Then
				m_lastError = errorParameter.Value
				Return False
			End If
			Return True
Catch ex As Exception
			' A caught exception becomes a message naming the procedure. For example, "Error
			' executing Stored Procedure 'RA_EvaluationAnalyteNonTested' - " is followed by the
			' exception text.
			m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Deletes by key with the same result rules as updateItem: zero means True, and a non-zero
	''' code or an exception means False with m_lastError set.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationAnalyteNonTestedID", System.Data.SqlDbType.Int)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", System.Data.SqlDbType.VarChar, 255)
		Dim retvalParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", System.Data.SqlDbType.Int)

		errorParameter.Direction = System.Data.ParameterDirection.Output
		retvalParameter.Direction = System.Data.ParameterDirection.ReturnValue

		Dim spParameters As System.Data.SqlClient.SqlParameter() = {rowIDParameter, errorParameter, retvalParameter}

		Dim spName As String
		Dim rowsAffected As Integer

		'Populate parameters
		rowIDParameter.Value = ID

		spName = "RD_EvaluationAnalyteNonTested"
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

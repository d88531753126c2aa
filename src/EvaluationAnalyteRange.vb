''' <summary>
''' Writes and deletes EvaluationAnalyteRange rows through stored procedures on the inherited
''' connection m_cnn. The constructor sets the base class's table and key-column names. updateItem
''' moves ten row columns, including the LowerLevel and UpperLevel bounds, into parameters and calls
''' RA_EvaluationAnalyteRange or RU_EvaluationAnalyteRange according to isAdd. deleteItem calls
''' RD_EvaluationAnalyteRange with the key. Both methods report a Boolean, and when they return
''' False, m_lastError carries the procedure's message or the caught exception's text.
''' </summary>
Public Class EvaluationAnalyteRange
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "EvaluationAnalyteRange"
		m_IDColumn = "EvaluationAnalyteRangeID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

		Dim spParameters As System.Data.SqlClient.SqlParameter()
		Dim spName As String

		' Both procedures are called with the same parameter names, including the key, so they
		' have to stay in step when the parameter list changes.
		If isAdd Then
			spName = "RA_EvaluationAnalyteRange"
		Else
			spName = "RU_EvaluationAnalyteRange"
		End If

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationAnalyteRangeID", SqlDbType.Int)
		Dim evaluationIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationID", SqlDbType.Int)
		Dim AnalyteIDParameter As New System.Data.SqlClient.SqlParameter("@AnalyteID", SqlDbType.Int)
		' LowerLevel and UpperLevel are sent as Float without being compared here. A row holding
		' 5.0 and 2.0 reaches the procedure exactly as given.
		Dim LowerLevelParameter As New System.Data.SqlClient.SqlParameter("@LowerLevel", SqlDbType.Float)
		Dim UpperLevelParameter As New System.Data.SqlClient.SqlParameter("@UpperLevel", SqlDbType.Float)
		Dim AnalyteStatusIDParameter As New System.Data.SqlClient.SqlParameter("@AnalyteStatusID", SqlDbType.Int)
		Dim GraphRangeIDParameter As New System.Data.SqlClient.SqlParameter("@GraphRangeID", SqlDbType.Int)
		Dim ApplyAmountParameter As New System.Data.SqlClient.SqlParameter("@ApplyAmount", SqlDbType.Float)
		Dim CommentsParameter As New System.Data.SqlClient.SqlParameter("@Comments", SqlDbType.Text)
		Dim updateVerParameter As New System.Data.SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim retValParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		' After the call, only @ErrorMsg (up to 255 characters) and RETURN_VALUE are read. All
		' other parameters are inputs.
		errorParameter.Direction = ParameterDirection.Output
		retValParameter.Direction = ParameterDirection.ReturnValue

		spParameters = New System.Data.SqlClient.SqlParameter() {rowIDParameter, evaluationIDParameter, AnalyteIDParameter,
			LowerLevelParameter, UpperLevelParameter, AnalyteStatusIDParameter, GraphRangeIDParameter, ApplyAmountParameter,
            CommentsParameter, updateVerParameter, errorParameter, retValParameter}

		'Populate parameters
        rowIDParameter.Value = dr.Item("EvaluationAnalyteRangeID")
        ' Every column is read before the Try. A missing column throws to the caller, while a
        ' DBNull value is sent to the procedure as SQL NULL.
        evaluationIDParameter.Value = dr.Item("EvaluationID")
        AnalyteIDParameter.Value = dr.Item("AnalyteID")
        LowerLevelParameter.Value = dr.Item("LowerLevel")
        UpperLevelParameter.Value = dr.Item("UpperLevel")
        AnalyteStatusIDParameter.Value = dr.Item("AnalyteStatusID")
        GraphRangeIDParameter.Value = dr.Item("GraphRangeID")
        ApplyAmountParameter.Value = dr.Item("ApplyAmount")
        CommentsParameter.Value = dr.Item("Comments")
        updateVerParameter.Value = dr.Item("UpdateVer")

		Dim rowsAffected As Integer
		Try
			rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, spParameters)
			' rowsAffected does not decide the outcome; the return code does. Zero gives True, and
			' any other value gives False with @ErrorMsg stored in m_lastError.
			If retValParameter.Value <> 0 Then
				m_lastError = errorParameter.Value
				Return False
			End If
			Return True
Catch ex As Exception
			' Execution exceptions are caught and reported with the procedure name. An update
			' failure, for example, begins "Error executing Stored Procedure
			' 'RU_EvaluationAnalyteRange' - ".
			m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Removes one range row by key. The ID is bound to an Int parameter, so a value that cannot
	''' convert fails inside the Try and is reported as False.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationAnalyteRangeID", System.Data.SqlDbType.Int)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", System.Data.SqlDbType.VarChar, 255)
		Dim retvalParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", System.Data.SqlDbType.Int)

		errorParameter.Direction = System.Data.ParameterDirection.Output
		retvalParameter.Direction = System.Data.ParameterDirection.ReturnValue

		Dim spParameters As System.Data.SqlClient.SqlParameter() = {rowIDParameter, errorParameter, retvalParameter}

		Dim spName As String
		Dim rowsAffected As Integer

		'Populate parameters
		rowIDParameter.Value = ID

		spName = "RD_EvaluationAnalyteRange"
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

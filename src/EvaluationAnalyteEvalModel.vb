''' <summary>
''' Stores and removes EvaluationAnalyteEvalModel rows using stored procedures on the inherited
''' connection m_cnn. The constructor gives the base class its table name and key column. updateItem
''' builds nine input parameters from the row plus an error-message output and a return-value slot,
''' and calls RA_EvaluationAnalyteEvalModel or RU_EvaluationAnalyteEvalModel depending on isAdd.
''' deleteItem calls RD_EvaluationAnalyteEvalModel with the key alone. Failures, whether reported by
''' the procedure or thrown, are returned as False with text in m_lastError.
''' </summary>
Public Class EvaluationAnalyteEvalModel
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "EvaluationAnalyteEvalModel"
		m_IDColumn = "EvaluationAnalyteEvalModelID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

		Dim spParameters As System.Data.SqlClient.SqlParameter()
		Dim spName As String

		' The add and update procedures receive identical parameters, including the key, so a
		' parameter added to one must be added to the other as well.
		If isAdd Then
			spName = "RA_EvaluationAnalyteEvalModel"
		Else
			spName = "RU_EvaluationAnalyteEvalModel"
		End If

        Dim IDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationAnalyteEvalModelID", SqlDbType.Int)
        Dim EvaluationIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationID", SqlDbType.Int)
        Dim AnalyteIDParameter As New System.Data.SqlClient.SqlParameter("@AnalyteID", SqlDbType.Int)
        Dim ModelStatusParameter As New System.Data.SqlClient.SqlParameter("@ModelStatus", SqlDbType.Int)
        Dim GraphRangeIDParameter As New System.Data.SqlClient.SqlParameter("@GraphRangeID", SqlDbType.Int)
        Dim AnalyteStatusIDParameter As New System.Data.SqlClient.SqlParameter("@AnalyteStatusID", SqlDbType.Int)
        ' Float maps to a .NET Double, so ApplyAmount should hold a numeric value or DBNull.
        ' Comments uses Text with no size limit.
        Dim ApplyAmountParameter As New System.Data.SqlClient.SqlParameter("@ApplyAmount", SqlDbType.Float)
        Dim CommentsParameter As New System.Data.SqlClient.SqlParameter("@Comments", SqlDbType.Text)
        Dim UpdateVerParameter As New System.Data.SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim ErrorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim RetvalParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

		' Only @ErrorMsg and RETURN_VALUE are read back after the call. @ErrorMsg holds up to 255
		' characters.
		ErrorParameter.Direction = ParameterDirection.Output
		RetvalParameter.Direction = ParameterDirection.ReturnValue

		spParameters = New System.Data.SqlClient.SqlParameter() {IDParameter, EvaluationIDParameter, AnalyteIDParameter,
			ModelStatusParameter, GraphRangeIDParameter, AnalyteStatusIDParameter, ApplyAmountParameter, CommentsParameter,
        UpdateVerParameter, ErrorParameter, RetvalParameter}

		'Populate parameters
		IDParameter.Value = dr.Item("EvaluationAnalyteEvalModelID")
		' The row is read before the Try. A missing column such as GraphRangeID raises an
		' exception to the caller, not a False result. DBNull values pass through as SQL NULL.
		EvaluationIDParameter.Value = dr.Item("EvaluationID")
		AnalyteIDParameter.Value = dr.Item("AnalyteID")
		ModelStatusParameter.Value = dr.Item("ModelStatus")
		GraphRangeIDParameter.Value = dr.Item("GraphRangeID")
		AnalyteStatusIDParameter.Value = dr.Item("AnalyteStatusID")
		ApplyAmountParameter.Value = dr.Item("ApplyAmount")
		CommentsParameter.Value = dr.Item("Comments")
		UpdateVerParameter.Value = dr.Item("UpdateVer")

		Dim rowsAffected As Integer
		Try
			rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, spParameters)
			' Any non-zero return code means failure. For example, a return of 2 gives False and
			' copies the procedure's @ErrorMsg into m_lastError.
			If RetvalParameter.Value <> 0 Then
				m_lastError = ErrorParameter.Value
				Return False
			End If
			Return True
Catch ex As Exception
			' Exceptions during execution are caught here and prefixed with the procedure name
			' that was called, add or update.
			m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Removes one row by key. A non-zero return code or a caught exception gives False with the
	''' reason in m_lastError.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationAnalyteEvalModelID", System.Data.SqlDbType.Int)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", System.Data.SqlDbType.VarChar, 255)
		Dim retvalParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", System.Data.SqlDbType.Int)

		errorParameter.Direction = System.Data.ParameterDirection.Output
		retvalParameter.Direction = System.Data.ParameterDirection.ReturnValue

		Dim spParameters As System.Data.SqlClient.SqlParameter() = {rowIDParameter, errorParameter, retvalParameter}

		Dim spName As String
		Dim rowsAffected As Integer

		'Populate parameters
		rowIDParameter.Value = ID

		spName = "RD_EvaluationAnalyteEvalModel"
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

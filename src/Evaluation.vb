''' <summary>
''' Persists Evaluation rows by calling stored procedures over the inherited m_cnn connection. The
''' constructor names the table and key column for the base class. updateItem maps thirteen row
''' columns onto typed parameters and runs RA_Evaluation when isAdd is True, otherwise
''' RU_Evaluation. deleteItem passes just the EvaluationID to RD_Evaluation. Each method turns the
''' procedure's return code, or an exception, into a Boolean, and on failure writes the explanation
''' into the shared m_lastError field.
''' </summary>
Public Class Evaluation
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "Evaluation"
		m_IDColumn = "EvaluationID"
	End Sub

	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

		Dim evaluationRefParameter As System.Data.SqlClient.SqlParameter
		Dim spParameters As System.Data.SqlClient.SqlParameter()
		Dim spName As String
		Dim rowsAffected As Integer
		Dim rowIDParameter As System.Data.SqlClient.SqlParameter
		Dim errorParameter As System.Data.SqlClient.SqlParameter
		Dim retvalParameter As System.Data.SqlClient.SqlParameter

		' The same fifteen parameters go to both the add and the update procedure. This includes
		' @EvaluationID, so each procedure has to declare every one of these names.
		If isAdd Then
			spName = "RA_Evaluation"
		Else
			spName = "RU_Evaluation"
		End If

		rowIDParameter = New System.Data.SqlClient.SqlParameter("@EvaluationID", System.Data.SqlDbType.Int)
		' For variable-length types the size caps what is sent. An EvaluationRef longer than 15
		' characters reaches the server as its first 15. The same applies to EvaluationName at 80
		' and TypicalYield at 50.
		evaluationRefParameter = New System.Data.SqlClient.SqlParameter("@EvaluationRef", System.Data.SqlDbType.VarChar, 15)
		Dim evaluationNameParameter As New System.Data.SqlClient.SqlParameter("@EvaluationName", System.Data.SqlDbType.VarChar, 80)
		Dim cropIDParameter As New System.Data.SqlClient.SqlParameter("@CropID", System.Data.SqlDbType.Int) 'CropID
		Dim sampleTypeIDParameter As New System.Data.SqlClient.SqlParameter("@SampleTypeID", System.Data.SqlDbType.Int) 'SampleTypeID
		Dim dateLastUpdateParameter As New System.Data.SqlClient.SqlParameter("@DateLastUpdate", System.Data.SqlDbType.DateTime)
		Dim maintainedByUserIDParameter As New System.Data.SqlClient.SqlParameter("@MaintainedByUserID", System.Data.SqlDbType.Int)
		Dim activeParameter As New System.Data.SqlClient.SqlParameter("@Active", System.Data.SqlDbType.Bit)
		Dim typicalYieldParameter As New System.Data.SqlClient.SqlParameter("@TypicalYield", System.Data.SqlDbType.VarChar, 50)
		' Text is given no size, so ReferenceDetails goes to the server without the length cap
		' applied to the VarChar fields.
		Dim referenceDetailsParameter As New System.Data.SqlClient.SqlParameter("@ReferenceDetails", System.Data.SqlDbType.Text)

		' The row's UpdateVer value is passed in as a Timestamp input. Whatever the procedure does
		' with it happens on the server side.
		Dim updateVerParameter As New System.Data.SqlClient.SqlParameter("@UpdateVer", System.Data.SqlDbType.Timestamp)
		Dim isDevelopmentParameter As New System.Data.SqlClient.SqlParameter("@IsDevelopment", System.Data.SqlDbType.Bit)
		Dim isTemplateParameter As New System.Data.SqlClient.SqlParameter("@IsTemplate", System.Data.SqlDbType.Bit)
		errorParameter = New System.Data.SqlClient.SqlParameter("@ErrorMsg", System.Data.SqlDbType.VarChar, 255)
		retvalParameter = New System.Data.SqlClient.SqlParameter("RETURN_VALUE", System.Data.SqlDbType.Int)

		' The error text and the return code are the only values read after the call. Every other
		' parameter is input only.
		errorParameter.Direction = ParameterDirection.Output
		retvalParameter.Direction = ParameterDirection.ReturnValue

		spParameters = New System.Data.SqlClient.SqlParameter() {rowIDParameter, evaluationRefParameter, evaluationNameParameter, cropIDParameter, _
			sampleTypeIDParameter, dateLastUpdateParameter, maintainedByUserIDParameter, activeParameter, typicalYieldParameter, _
			referenceDetailsParameter, updateVerParameter, isDevelopmentParameter, isTemplateParameter, errorParameter, retvalParameter}

		'Populate parameters
		rowIDParameter.Value = dr.Item("EvaluationID")
		' All thirteen reads run outside the Try. A misspelt or missing column name throws
		' straight to the caller and never sets m_lastError.
		evaluationRefParameter.Value = dr.Item("EvaluationRef")
		evaluationNameParameter.Value = dr.Item("EvaluationName")
		cropIDParameter.Value = dr.Item("CropID") 'CropID
		sampleTypeIDParameter.Value = dr.Item("SampleTypeID") 'SampleTypeID
		dateLastUpdateParameter.Value = dr.Item("DateLastUpdate")
		maintainedByUserIDParameter.Value = dr.Item("MaintainedByUserID")
		activeParameter.Value = dr.Item("Active")
		typicalYieldParameter.Value = dr.Item("TypicalYield")
		referenceDetailsParameter.Value = dr.Item("ReferenceDetails")
		updateVerParameter.Value = dr.Item("UpdateVer")
		isDevelopmentParameter.Value = dr.Item("IsDevelopment")
		isTemplateParameter.Value = dr.Item("IsTemplate")

		Try
			rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, spParameters)
			' The result depends only on the return code, not on rowsAffected. Zero gives True,
			' and any other value gives False with @ErrorMsg copied into m_lastError.
			If retvalParameter.Value <> 0 Then
				m_lastError = errorParameter.Value
				Return False
			End If
			Return True
Catch ex As Exception
			' Driver or SQL errors are caught and reported with the procedure name. For example,
			' "Error executing Stored Procedure 'RU_Evaluation' - " is followed by the exception
			' message.
			m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Deletes by key. ID is bound to an Int parameter, so a value that cannot convert fails inside
	''' the Try and is reported through m_lastError as False.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

		Dim rowIDParameter As New System.Data.SqlClient.SqlParameter("@EvaluationID", System.Data.SqlDbType.Int)
		Dim errorParameter As New System.Data.SqlClient.SqlParameter("@ErrorMsg", System.Data.SqlDbType.VarChar, 255)
		Dim retvalParameter As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", System.Data.SqlDbType.Int)

		errorParameter.Direction = System.Data.ParameterDirection.Output
		retvalParameter.Direction = System.Data.ParameterDirection.ReturnValue

		Dim spParameters As System.Data.SqlClient.SqlParameter() = {rowIDParameter, errorParameter, retvalParameter}

		Dim spName As String
		Dim rowsAffected As Integer

		'Populate parameters
		rowIDParameter.Value = ID

		spName = "RD_Evaluation"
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

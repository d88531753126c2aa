' Six classes each tie one reference table to a set of stored procedures through the inherited
' ReferenceUpdateTable members. The constructor records the table name and key column. updateItem
' picks an add or update procedure from its flag, copies named columns of a DataRow into typed
' parameters and runs the procedure on m_cnn through SqlHelper.ExecuteNonQuery. deleteItem does
' the same with only the key. Both report success as a Boolean: a nonzero procedure return value
' or a caught exception yields False and leaves a message in m_lastError, so callers read
' m_lastError only after a False result.
Imports System.Data.SqlClient

Public Class EvaluationEnterprise
	Inherits ReferenceUpdateTable

	''' <summary>
	''' Fixes the table and key column for this class; the key column named here matches the
	''' parameter that deleteItem fills from its ID argument.
	''' </summary>
	Public Sub New()
		m_tableName = "EvaluationEnterprise"
		m_IDColumn = "EvaluationEnterpriseID"
	End Sub

	''' <summary>
	''' isAdd True runs RA_EvaluationEnterprise and False runs RU_EvaluationEnterprise, with
	''' identical parameters for both. The row must contain EvaluationEnterpriseID, EnterpriseID,
	''' EvaluationID and UpdateVer; a missing column makes dr.Item throw before the Try block, so
	''' that exception reaches the caller instead of m_lastError.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim EvaluationEnterpriseID As New SqlParameter("@EvaluationEnterpriseID", SqlDbType.Int)
		Dim EnterpriseID As New SqlParameter("@EnterpriseID", SqlDbType.Int)
		Dim EvaluationID As New SqlParameter("@EvaluationID", SqlDbType.Int)
		' SqlDbType.Timestamp maps to SQL Server rowversion; the value is sent exactly as it sits
		' in the row, so on update it is whatever version the row held when it was loaded.
		Dim UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		' Output-only text of up to 255 characters, read only when the return value is nonzero.
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		' A ReturnValue-direction parameter receives the procedure's RETURN status regardless of
		' its name.
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {EvaluationEnterpriseID, EnterpriseID, EvaluationID, UpdateVer, Err, Result}

		Dim sp As String
		If isAdd Then
			sp = "RA_EvaluationEnterprise"
		Else
			sp = "RU_EvaluationEnterprise"
		End If

		' Row values, including DBNull, are handed to the parameters unchanged; any conversion to
		' Int or rowversion happens only when the command executes, inside the Try.
		EvaluationEnterpriseID.Value = dr.Item("EvaluationEnterpriseID")
		EnterpriseID.Value = dr.Item("EnterpriseID")
		EvaluationID.Value = dr.Item("EvaluationID")
		UpdateVer.Value = dr.Item("UpdateVer")

		Dim ret As Integer

		Try
			' Success is judged from the RETURN_VALUE parameter read after this call, not from the
			' rows-affected count the call returns.
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			' Example: a procedure that ends with RETURN 0 gives True; one that ends with RETURN 1
			' after setting @ErrorMsg gives False with that text copied into m_lastError.
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			' Connection, timeout, parameter-conversion and server errors all land here, producing
			' text such as "Error executing Stored Procedure 'RU_EvaluationEnterprise' - "
			' followed by the exception message.
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' ID is taken as Object and placed in an Int parameter; a value that cannot convert fails
	''' during execution and is reported through m_lastError rather than thrown.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim EvaluationEnterpriseID As New SqlParameter("@EvaluationEnterpriseID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {EvaluationEnterpriseID, Err, Result}
		EvaluationEnterpriseID.Value = ID

		' Delete has a single procedure; there is no add/update choice here.
		Dim sp As String = "RD_EvaluationEnterprise"

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			' Same contract as updateItem: zero return means the delete succeeded, anything else
			' copies @ErrorMsg into m_lastError.
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function
End Class

''' <summary>
''' Same add/update/delete pattern as EvaluationEnterprise, keyed on EvaluationEvalModelID.
''' </summary>
Public Class EvaluationEvalModel
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "EvaluationEvalModel"
		m_IDColumn = "EvaluationEvalModelID"
	End Sub

	''' <summary>
	''' The row must contain EvaluationEvalModelID, EvaluationID, EvalModelID and UpdateVer; isAdd
	''' selects RA_EvaluationEvalModel or RU_EvaluationEvalModel.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim EvaluationEvalModelID As New SqlParameter("@EvaluationEvalModelID", SqlDbType.Int)
		Dim EvaluationID As New SqlParameter("@EvaluationID", SqlDbType.Int)
		Dim EvalModelID As New SqlParameter("@EvalModelID", SqlDbType.Int)
		Dim UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {EvaluationEvalModelID, EvaluationID, EvalModelID, UpdateVer, Err, Result}

		Dim sp As String
		If isAdd Then
			sp = "RA_EvaluationEvalModel"
		Else
			sp = "RU_EvaluationEvalModel"
		End If

		EvaluationEvalModelID.Value = dr.Item("EvaluationEvalModelID")
		EvaluationID.Value = dr.Item("EvaluationID")
		EvalModelID.Value = dr.Item("EvalModelID")
		UpdateVer.Value = dr.Item("UpdateVer")

		Dim ret As Integer

		Try
			' The outcome is decided by the procedure's return status; the assigned count plays no
			' part in the Boolean result.
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes by EvaluationEvalModelID only; the other columns of the row are not sent.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim EvaluationEvalModelID As New SqlParameter("@EvaluationEvalModelID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {EvaluationEvalModelID, Err, Result}
		EvaluationEvalModelID.Value = ID

		Dim sp As String = "RD_EvaluationEvalModel"

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function
End Class

''' <summary>
''' Same pattern again, keyed on EvaluationRegionID and linking EvaluationID with RegionID.
''' </summary>
Public Class EvaluationRegion
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "EvaluationRegion"
		m_IDColumn = "EvaluationRegionID"
	End Sub

	''' <summary>
	''' The row must contain EvaluationRegionID, EvaluationID, RegionID and UpdateVer; a missing
	''' column throws out of this method before the Try.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim EvaluationRegionID As New SqlParameter("@EvaluationRegionID", SqlDbType.Int)
		Dim EvaluationID As New SqlParameter("@EvaluationID", SqlDbType.Int)
		Dim RegionID As New SqlParameter("@RegionID", SqlDbType.Int)
		Dim UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {EvaluationRegionID, EvaluationID, RegionID, UpdateVer, Err, Result}

		Dim sp As String
		If isAdd Then
			sp = "RA_EvaluationRegion"
		Else
			sp = "RU_EvaluationRegion"
		End If

		EvaluationRegionID.Value = dr.Item("EvaluationRegionID")
		EvaluationID.Value = dr.Item("EvaluationID")
		RegionID.Value = dr.Item("RegionID")
		UpdateVer.Value = dr.Item("UpdateVer")

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim EvaluationRegionID As New SqlParameter("@EvaluationRegionID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {EvaluationRegionID, Err, Result}
		EvaluationRegionID.Value = ID

		Dim sp As String = "RD_EvaluationRegion"

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function
End Class

''' <summary>
''' The table name keeps its underscore while the key column FPDApplicationTypeID drops it, so both
''' strings must be kept exactly as written.
''' </summary>
Public Class FPD_ApplicationType
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "FPD_ApplicationType"
		m_IDColumn = "FPDApplicationTypeID"
	End Sub

	''' <summary>
	''' Carries one data column, ApplicationTypeName, besides the key and UpdateVer.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim FPDApplicationTypeID As New SqlParameter("@FPDApplicationTypeID", SqlDbType.Int)
		' For a sized VarChar input, SqlClient sends at most Size characters, so a 60-character
		' name arrives as its first 50.
		Dim ApplicationTypeName As New SqlParameter("@ApplicationTypeName", SqlDbType.VarChar, 50)
		Dim UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {FPDApplicationTypeID, ApplicationTypeName, UpdateVer, Err, Result}

		Dim sp As String
		If isAdd Then
			sp = "RA_FPD_ApplicationType"
		Else
			sp = "RU_FPD_ApplicationType"
		End If

		FPDApplicationTypeID.Value = dr.Item("FPDApplicationTypeID")
		ApplicationTypeName.Value = dr.Item("ApplicationTypeName")
		UpdateVer.Value = dr.Item("UpdateVer")

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function

	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim FPDApplicationTypeID As New SqlParameter("@FPDApplicationTypeID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {FPDApplicationTypeID, Err, Result}
		FPDApplicationTypeID.Value = ID

		Dim sp As String = "RD_FPD_ApplicationType"

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function
End Class

''' <summary>
''' The widest class here: eight row columns are sent, including a status code, a long warning text
''' and a supplier key.
''' </summary>
Public Class FPD_Blend
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "FPD_Blend"
		m_IDColumn = "FPDBlendID"
	End Sub

	''' <summary>
	''' The row must contain FPDBlendID, EnterpriseID, BlendCode, BlendName, FPDStatusID,
	''' BlendWarning, UpdateVer and FPDSupplierID; adding a parameter means declaring it, listing it
	''' in params and assigning it from the row.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim FPDBlendID As New SqlParameter("@FPDBlendID", SqlDbType.Int)
		Dim EnterpriseID As New SqlParameter("@EnterpriseID", SqlDbType.Int)
		Dim BlendCode As New SqlParameter("@BlendCode", SqlDbType.VarChar, 10)
		Dim BlendName As New SqlParameter("@BlendName", SqlDbType.VarChar, 50)
		' Despite its name, FPDStatusID is sent as text of up to 5 characters, not as an integer.
		Dim FPDStatusID As New SqlParameter("@FPDStatusID", SqlDbType.VarChar, 5)
		' BlendWarning is capped at 8000 characters, the largest size of a non-max VarChar; longer
		' text is cut at that length.
		Dim BlendWarning As New SqlParameter("@BlendWarning", SqlDbType.VarChar, 8000)
		Dim UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim FPDSupplierID As New SqlParameter("@FPDSupplierID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		' The array lists FPDSupplierID after UpdateVer; a new parameter counts only once it is in
		' this array, since parameters left out are never sent.
		Dim params() As SqlParameter = {FPDBlendID, EnterpriseID, BlendCode, BlendName, FPDStatusID, BlendWarning, UpdateVer, FPDSupplierID, Err, Result}

		Dim sp As String
		If isAdd Then
			sp = "RA_FPD_Blend"
		Else
			sp = "RU_FPD_Blend"
		End If

		FPDBlendID.Value = dr.Item("FPDBlendID")
		EnterpriseID.Value = dr.Item("EnterpriseID")
		BlendCode.Value = dr.Item("BlendCode")
		BlendName.Value = dr.Item("BlendName")
		FPDStatusID.Value = dr.Item("FPDStatusID")
		BlendWarning.Value = dr.Item("BlendWarning")
		UpdateVer.Value = dr.Item("UpdateVer")
		FPDSupplierID.Value = dr.Item("FPDSupplierID")

		Dim ret As Integer

		Try
			' Every field of the blend goes in one procedure call; on failure, nothing is retried
			' here.
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes a blend by FPDBlendID alone through RD_FPD_Blend.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim FPDBlendID As New SqlParameter("@FPDBlendID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {FPDBlendID, Err, Result}
		FPDBlendID.Value = ID

		Dim sp As String = "RD_FPD_Blend"

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function
End Class

''' <summary>
''' Link rows joining a blend (FPDBlendID) to an application type (FPDApplicationTypeID), with their
''' own key FPDBlendApplicationTypeID.
''' </summary>
Public Class FPD_BlendApplicationType
	Inherits ReferenceUpdateTable

	Public Sub New()
		m_tableName = "FPD_BlendApplicationType"
		m_IDColumn = "FPDBlendApplicationTypeID"
	End Sub

	''' <summary>
	''' The row must contain FPDBlendApplicationTypeID, FPDBlendID, FPDApplicationTypeID and
	''' UpdateVer; isAdd chooses RA_FPD_BlendApplicationType or RU_FPD_BlendApplicationType.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim FPDBlendApplicationTypeID As New SqlParameter("@FPDBlendApplicationTypeID", SqlDbType.Int)
		Dim FPDBlendID As New SqlParameter("@FPDBlendID", SqlDbType.Int)
		Dim FPDApplicationTypeID As New SqlParameter("@FPDApplicationTypeID", SqlDbType.Int)
		Dim UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {FPDBlendApplicationTypeID, FPDBlendID, FPDApplicationTypeID, UpdateVer, Err, Result}

		Dim sp As String
		If isAdd Then
			sp = "RA_FPD_BlendApplicationType"
		Else
			sp = "RU_FPD_BlendApplicationType"
		End If

		FPDBlendApplicationTypeID.Value = dr.Item("FPDBlendApplicationTypeID")
		FPDBlendID.Value = dr.Item("FPDBlendID")
		FPDApplicationTypeID.Value = dr.Item("FPDApplicationTypeID")
		UpdateVer.Value = dr.Item("UpdateVer")

		Dim ret As Integer

		Try
			' A nonzero return leaves the procedure's own message in m_lastError; an exception
			' leaves one naming the procedure.
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Removes one link row by its own key, not by the blend or application type it joins.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim FPDBlendApplicationTypeID As New SqlParameter("@FPDBlendApplicationTypeID", SqlDbType.Int)
		Dim Err As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		Dim Result As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
		Err.Direction = ParameterDirection.Output
		Result.Direction = ParameterDirection.ReturnValue

		Dim params() As SqlParameter = {FPDBlendApplicationTypeID, Err, Result}
		FPDBlendApplicationTypeID.Value = ID

		Dim sp As String = "RD_FPD_BlendApplicationType"

		Dim ret As Integer

		Try
			ret = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
			' As in every deleteItem here, only a zero return status counts as success.
			If Result.Value <> 0 Then
				m_lastError = Err.Value
				Return False
			End If
			Return True
		Catch ex As Exception
			m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
			Return False
		End Try
	End Function
End Class

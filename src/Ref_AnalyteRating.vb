' Wraps the add, update and delete stored procedures for Ref_AnalyteRating, a table of integer
' ratings with a description and an Active flag. updateItem copies the row's columns into
' parameters and calls RA_ or RU_ Ref_AnalyteRating depending on isAdd. deleteItem passes only
' AnalyteRatingID to RD_Ref_AnalyteRating. In both methods, success means a zero return code.
' Otherwise the procedure's message, or the exception text with the procedure name, goes into
' m_lastError and False is returned.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class Ref_AnalyteRating
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
        m_tableName = "Ref_AnalyteRating"
        m_IDColumn = "AnalyteRatingID"
	End Sub

	''' <summary>
	''' Builds five row-backed inputs plus the error and return parameters.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim paramErrorMsg As SqlParameter
		Dim paramRetVal As SqlParameter
		Dim paramUpdateVer As SqlParameter
        ' Reference Table Fields
        Dim paramAnalyteRatingID As SqlParameter
        Dim paramRating As SqlParameter
        Dim paramDesc As SqlParameter
        Dim paramActive As SqlParameter


		Dim params() As SqlParameter
		Dim procName As String
		If (isAdd = True) Then
			procName = "RA_Ref_AnalyteRating"
		Else
			procName = "RU_Ref_AnalyteRating"
		End If

        ' Make up Sql Parameters
        paramAnalyteRatingID = New SqlParameter("@AnalyteRatingID", SqlDbType.Int)
        paramRating = New SqlParameter("@Rating", SqlDbType.Int)
        ' Description is limited to 50 characters here.
        paramDesc = New SqlParameter("@Description", SqlDbType.VarChar, 50)
		paramUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
		paramActive = New SqlParameter("@Active", SqlDbType.Bit)

		paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

		paramErrorMsg.Direction = ParameterDirection.Output
		paramRetVal.Direction = ParameterDirection.ReturnValue

        ' An upper bound of 6 gives 7 slots, one for each parameter created above.
        ReDim params(6)
        params(0) = paramAnalyteRatingID
        params(1) = paramRating
        params(2) = paramDesc
        params(3) = paramUpdateVer
        params(4) = paramActive
        params(5) = paramErrorMsg
        params(6) = paramRetVal

        ' Set parameter values from datarow that represents values to add
        paramAnalyteRatingID.Value = dr("AnalyteRatingID")
        paramRating.Value = dr("Rating")
        paramDesc.Value = dr("Description")
        paramUpdateVer.Value = dr("UpdateVer")
        paramActive.Value = dr("Active")

		Try
			Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
			If (paramRetVal.Value <> 0) Then
				' An error occurred, get DB error message from parameter value
				m_lastError = paramErrorMsg.Value
				Return False
			End If
			Return True
		Catch e As Exception
			m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
			Return False
		End Try
	End Function


	''' <summary>
	''' Deletes by the integer AnalyteRatingID; a non-zero return code gives False with the
	''' procedure's message.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim paramIDVal As SqlParameter
		Dim paramErrorMsg As SqlParameter
		Dim paramRetVal As SqlParameter

		Dim params() As SqlParameter

        paramIDVal = New SqlParameter("@AnalyteRatingID", SqlDbType.Int)
		paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

		paramErrorMsg.Direction = ParameterDirection.Output
		paramRetVal.Direction = ParameterDirection.ReturnValue

		ReDim params(2)
		params(0) = paramIDVal
		params(1) = paramErrorMsg
		params(2) = paramRetVal
		paramIDVal.Value = ID
        Dim procName As String = "RD_Ref_AnalyteRating"
		Try
			Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
			If (paramRetVal.Value <> 0) Then
				' An error occurred, get DB error message from parameter value
				m_lastError = paramErrorMsg.Value
				Return False
			End If
			Return True
		Catch e As Exception
			m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
			Return False
		End Try
	End Function
End Class

' Wraps the add, update and delete stored procedures for Ref_AnalyteGroup, a table linking a group
' ID to an analyte ID. updateItem copies the row's columns into parameters and calls RA_ or RU_
' Ref_AnalyteGroup depending on its flag. deleteItem sends only the group key to
' RD_Ref_AnalyteGroup. Both methods return False and set m_lastError on a non-zero return code or
' an exception.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class Ref_AnalyteGroup
	Inherits ReferenceUpdateTable

	Public Sub New()
		MyBase.New()
		m_tableName = "Ref_AnalyteGroup"
		m_IDColumn = "AnalyteGroupID"
	End Sub

	''' <summary>
	''' Sends AnalyteGroupID, AnalyteID and UpdateVer from the row, plus output error and
	''' return-code parameters.
	''' </summary>
	Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
		Dim paramErrorMsg As SqlParameter
		Dim paramRetVal As SqlParameter
        Dim paramUpdateVer As SqlParameter
        ' Reference Table Fields
        Dim paramAnalyteGroupID As SqlParameter
        Dim paramAnalyteID As SqlParameter

		Dim params() As SqlParameter
        Dim procName As String
		If (isAdd = True) Then
            procName = "RA_Ref_AnalyteGroup"
		Else
            procName = "RU_Ref_AnalyteGroup"
		End If

        ' Make up Sql Parameters
        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        paramAnalyteGroupID = New SqlParameter("@AnalyteGroupID", SqlDbType.Int)
        paramAnalyteID = New SqlParameter("@AnalyteID", SqlDbType.Int)
        paramUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

		paramErrorMsg.Direction = ParameterDirection.Output
		paramRetVal.Direction = ParameterDirection.ReturnValue

        ' An upper bound of 4 gives 5 slots, one for each parameter created above.
        ReDim params(4)
        params(0) = paramAnalyteGroupID
        params(1) = paramAnalyteID
        params(2) = paramUpdateVer
        params(3) = paramErrorMsg
        params(4) = paramRetVal

        ' Set parameter values from datarow that represents values to add
        paramAnalyteGroupID.Value = dr("AnalyteGroupID")
        paramAnalyteID.Value = dr("AnalyteID")
        paramUpdateVer.Value = dr("UpdateVer")

		Try
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
			' A non-zero return code means failure, and the procedure's @ErrorMsg becomes
			' m_lastError.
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
	''' Deletes by the integer AnalyteGroupID alone; success and failure follow the same return-code
	''' rule as updateItem.
	''' </summary>
	Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
		Dim paramIDVal As SqlParameter
		Dim paramErrorMsg As SqlParameter
		Dim paramRetVal As SqlParameter

		Dim params() As SqlParameter

        paramIDVal = New SqlParameter("@AnalyteGroupID", SqlDbType.Int)
		paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
		paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

		paramErrorMsg.Direction = ParameterDirection.Output
		paramRetVal.Direction = ParameterDirection.ReturnValue

		ReDim params(2)
		params(0) = paramIDVal
		params(1) = paramErrorMsg
		params(2) = paramRetVal
        paramIDVal.Value = ID
        Dim procName As String = "RD_Ref_AnalyteGroup"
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

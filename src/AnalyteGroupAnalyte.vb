' Saves and deletes AnalyteGroupAnalyte rows through stored procedures, on top of the inherited
' ReferenceUpdateTable fields m_cnn and m_lastError. Both methods build a SqlParameter array and
' run it with SqlHelper.ExecuteNonQuery. Success is judged by the procedure's return value, and
' any failure leaves a message in m_lastError before False is returned.
Imports System.Data.SqlClient

Public Class AnalyteGroupAnalyte
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Stores the table name and key column name in inherited fields.
    ''' </summary>
    Public Sub New()
        m_tableName = "AnalyteGroupAnalyte"
        m_IDColumn = "AnalyteGroupAnalyteID"
    End Sub

    ''' <summary>
    ''' isAdd chooses between two procedures that take the same parameters. The four row columns are
    ''' read before the Try, so a missing column throws to the caller and m_lastError is not set.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean


#Region "Generic Code to Copy"
        Dim sSPName As String
        If isAdd Then
            sSPName = "RA_AnalyteGroupAnalyte"
        Else
            sSPName = "RU_AnalyteGroupAnalyte"
        End If

        ' Setup parameters for stored procedure
        Dim paramAnalyteGroupAnalyteID As New SqlParameter("@AnalyteGroupAnalyteID", SqlDbType.Int)
        Dim paramAnalyteGroupID As New SqlParameter("@AnalyteGroupID", SqlDbType.Int)
        Dim paramAnalyteID As New SqlParameter("@AnalyteID", SqlDbType.Int)
        ' The UpdateVer column is passed through unchanged as a Timestamp parameter.
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim paramErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim paramRetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        Dim params() As SqlParameter = New SqlParameter() {paramAnalyteGroupAnalyteID, paramAnalyteGroupID, paramAnalyteID, _
                        paramUpdateVer, paramErrorMsg, paramRetVal}
        ' Only these two parameters are read back after the call; the rest are inputs.
        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue
        ' Get the data
        paramAnalyteGroupAnalyteID.Value = dr("AnalyteGroupAnalyteID")
        paramAnalyteGroupID.Value = dr("AnalyteGroupID")
        paramAnalyteID.Value = dr("AnalyteID")
        paramUpdateVer.Value = dr("UpdateVer")

        ' Run the stored procedure
        Try
            Dim iRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSPName, params)
            ' Any nonzero return counts as failure; for example, a return of 1 sets m_lastError to
            ' the procedure's @ErrorMsg text.
            If paramRetVal.Value <> 0 Then
                ' An error was returned from the SP
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Exceptions are not rethrown; the procedure name is added to help locate the failing
            ' call.
            m_lastError = "Error executing Stored Procedure '" & sSPName & "' - " & ex.Message
            Return False
        End Try
#End Region

    End Function

    ''' <summary>
    ''' Sends only the key to the delete procedure and reports errors the same way as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

#Region "Generic Code to Copy"
        ' Setup parameters for stored procedure
        Dim paramID As New SqlParameter("@AnalyteGroupAnalyteID", SqlDbType.Int)
        Dim paramErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim paramRetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        Dim params() As SqlParameter = New SqlParameter() {paramID, paramErrorMsg, paramRetVal}
        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue
        ' ID is typed Object but is bound to an Int parameter.
        paramID.Value = ID
        Dim sSPName As String = "RD_AnalyteGroupAnalyte"
        Try
            Dim iRowsAffected As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSPName, params)
            If paramRetVal.Value <> 0 Then
                ' An error was returned from the SP
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSPName & "' - " & ex.Message
            Return False
        End Try
#End Region

    End Function

End Class

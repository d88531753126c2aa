' Saves and deletes AnalyteLabImport records through stored procedures on the inherited connection
' m_cnn. updateItem copies one DataRow's columns into parameters and uses isAdd to choose the add
' or update procedure. deleteItem sends only the key. Both methods return True on success. On
' failure they return False and leave a message in m_lastError, taken either from the procedure's
' @ErrorMsg output when its return value is nonzero or from a caught exception.
Imports System.Data.SqlClient

Public Class AnalyteLabImport
    Inherits ReferenceUpdateTable

    Public Sub New()
        ' Table and key-column names for this table, stored in inherited fields.
        m_tableName = "AnalyteLabImport"
        m_IDColumn = "AnalyteLabImportID"
    End Sub

    ' Insert or update a record using the passed row
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        ' The row must hold every column read below. Those reads sit outside the Try, so a missing
        ' column throws to the caller instead of setting m_lastError.
        Dim IDParam As New SqlParameter("@AnalyteLabImportID", SqlDbType.Int)
        Dim LabIDParam As New SqlParameter("@LabID", SqlDbType.Int)
        Dim AnalyteIDParam As New SqlParameter("@AnalyteID", SqlDbType.Int)
        Dim ImportAliasParam As New SqlParameter("@ImportAlias", SqlDbType.VarChar, 50)
        Dim updateVerParam As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' Both are filled by the procedure and read only after ExecuteNonQuery returns.
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, LabIDParam, AnalyteIDParam, ImportAliasParam, updateVerParam, errorMsgParam, retValParam}

        ' A DBNull in the row is sent to the procedure as SQL NULL.
        IDParam.Value = dr("AnalyteLabImportID")
        LabIDParam.Value = dr("LabID")
        AnalyteIDParam.Value = dr("AnalyteID")
        ImportAliasParam.Value = dr("ImportAlias")
        updateVerParam.Value = dr("UpdateVer")

        Dim procName As String
        ' Add and update receive the same parameters, UpdateVer included; isAdd only picks the
        ' procedure name.
        If (isAdd) Then
            procName = "RA_AnalyteLabImport"
        Else
            procName = "RU_AnalyteLabImport"
        End If

        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                ' The procedure can report failure through a nonzero return value rather than an
                ' exception, so its own @ErrorMsg text becomes the reported error.
                m_lastError = CType(errorMsgParam.Value, String)
                Return False
            End If
            ' Everything successful
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try
    End Function

    ' Delete a record
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' ID is assigned exactly as passed in; deletion needs only the key plus the same
        ' error-message and return-value pair.
        Dim IDParam As New SqlParameter("@AnalyteLabImportID", SqlDbType.Int)

        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, errorMsgParam, retValParam}

        IDParam.Value = ID

        Dim procName As String = "RD_AnalyteLabImport"
        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                m_lastError = CType(errorMsgParam.Value, String)
                Return False
            End If
            ' Everything successful
            Return True
        Catch ex As Exception
            ' Execution failures are caught here, so the caller sees only False and reads the
            ' cause from m_lastError.
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

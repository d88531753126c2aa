' Saves and deletes AnalyteSoilTextureImport records through stored procedures on the inherited
' connection m_cnn. updateItem maps LabID, SoilTextureID, ImportAlias and UpdateVer from one
' DataRow and uses isAdd to pick the add or update procedure. deleteItem passes only the key.
' Results are reported as True or False, and on False the reason is in m_lastError. That reason is
' either the @ErrorMsg text from a procedure that returned nonzero or an exception message
' prefixed with the procedure name.
Imports System.Data.SqlClient

Public Class AnalyteSoilTextureImport
    Inherits ReferenceUpdateTable

    Public Sub New()
        ' Table and key-column names for this table, stored in inherited fields.
        m_tableName = "AnalyteSoilTextureImport"
        m_IDColumn = "AnalyteSoilTextureImportID"
    End Sub

    ' Insert or update a record using the passed row
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        ' The row must contain AnalyteSoilTextureImportID, LabID, SoilTextureID, ImportAlias and
        ' UpdateVer. The reads happen outside the Try, so a missing column throws to the caller.
        Dim IDParam As New SqlParameter("@AnalyteSoilTextureImportID", SqlDbType.Int)
        Dim LabIDParam As New SqlParameter("@LabID", SqlDbType.Int)
        Dim SoilTextureIDParam As New SqlParameter("@SoilTextureID", SqlDbType.Int)
        Dim ImportAliasParam As New SqlParameter("@ImportAlias", SqlDbType.VarChar, 50)
        Dim updateVerParam As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' These two are outputs: @ErrorMsg holds up to 255 characters of procedure text, and the
        ' return value carries the procedure's status code.
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, LabIDParam, SoilTextureIDParam, ImportAliasParam, updateVerParam, errorMsgParam, retValParam}

        ' On an add, the key is still taken from the row and sent like every other column.
        IDParam.Value = dr("AnalyteSoilTextureImportID")
        LabIDParam.Value = dr("LabID")
        SoilTextureIDParam.Value = dr("SoilTextureID")
        ImportAliasParam.Value = dr("ImportAlias")
        updateVerParam.Value = dr("UpdateVer")

        Dim procName As String
        ' Only the procedure name depends on isAdd; both procedures get the same seven parameters.
        If (isAdd) Then
            procName = "RA_AnalyteSoilTextureImport"
        Else
            procName = "RU_AnalyteSoilTextureImport"
        End If

        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                ' A nonzero return code is treated as failure and replaces m_lastError with the
                ' procedure's message.
                m_lastError = CType(errorMsgParam.Value, String)
                Return False
            End If
            ' Everything successful
            Return True
        Catch ex As Exception
            ' Any exception during execution is turned into False, with the message recorded
            ' instead of rethrown.
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try
    End Function

    ' Delete a record
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Deletion sends just the key and reads back the same error-message and return-value pair
        ' as updateItem.
        Dim IDParam As New SqlParameter("@AnalyteSoilTextureImportID", SqlDbType.Int)

        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, errorMsgParam, retValParam}

        IDParam.Value = ID

        Dim procName As String = "RD_AnalyteSoilTextureImport"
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
            ' As in updateItem, the caller never sees the exception itself, only False and
            ' m_lastError.
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

' Saves and deletes AnalyteSoilColourImport records by calling stored procedures on the inherited
' connection m_cnn. Each record carries LabID, SoilColourID, an ImportAlias declared as
' VarChar(50) and an UpdateVer timestamp. updateItem sends all of these, with the procedure chosen
' by isAdd, and deleteItem sends only the key. A nonzero procedure return value or a caught
' exception makes either method return False, with the reason left in m_lastError.
Imports System.Data.SqlClient

Public Class AnalyteSoilColourImport
    Inherits ReferenceUpdateTable

    Public Sub New()
        ' Table and key-column names for this table, kept in inherited fields.
        m_tableName = "AnalyteSoilColourImport"
        m_IDColumn = "AnalyteSoilColourImportID"
    End Sub

    ' Insert or update a record using the passed row
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        ' Reading dr(...) below happens before the Try, so a row lacking any of these five columns
        ' throws out of the method instead of returning False.
        Dim IDParam As New SqlParameter("@AnalyteSoilColourImportID", SqlDbType.Int)
        Dim LabIDParam As New SqlParameter("@LabID", SqlDbType.Int)
        Dim SoilColourIDParam As New SqlParameter("@SoilColourID", SqlDbType.Int)
        Dim ImportAliasParam As New SqlParameter("@ImportAlias", SqlDbType.VarChar, 50)
        Dim updateVerParam As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' The error text and return code come back from the procedure and are only read after
        ' execution.
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, LabIDParam, SoilColourIDParam, ImportAliasParam, updateVerParam, errorMsgParam, retValParam}

        IDParam.Value = dr("AnalyteSoilColourImportID")
        LabIDParam.Value = dr("LabID")
        SoilColourIDParam.Value = dr("SoilColourID")
        ImportAliasParam.Value = dr("ImportAlias")
        ' UpdateVer is copied from the row unchanged for both the add and the update call.
        updateVerParam.Value = dr("UpdateVer")

        Dim procName As String
        If (isAdd) Then
            procName = "RA_AnalyteSoilColourImport"
        Else
            procName = "RU_AnalyteSoilColourImport"
        End If

        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                ' A return value of anything other than 0 counts as failure even though no
                ' exception occurred, and the procedure's message is kept for the caller.
                m_lastError = CType(errorMsgParam.Value, String)
                Return False
            End If
            ' Everything successful
            Return True
        Catch ex As Exception
            ' The procedure name is put in the message so the caller can tell which call failed.
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try
    End Function

    ' Delete a record
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Only the key is sent; ID is an Object and is assigned exactly as given.
        Dim IDParam As New SqlParameter("@AnalyteSoilColourImportID", SqlDbType.Int)

        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, errorMsgParam, retValParam}

        IDParam.Value = ID

        Dim procName As String = "RD_AnalyteSoilColourImport"
        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                ' The delete procedure signals refusal the same way as add and update, through a
                ' nonzero return and @ErrorMsg.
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
End Class

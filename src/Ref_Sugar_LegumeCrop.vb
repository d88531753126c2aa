' Sends additions, edits and deletions of legume-crop reference rows to SQL Server stored
' procedures over the inherited connection m_cnn. The constructor gives the ReferenceUpdateTable
' base the table name and key column. updateItem copies the key, description, last-updated date
' and UpdateVer timestamp from a DataRow into the add or update procedure's parameters. deleteItem
' sends only the key. Both methods report failure by returning False and setting m_lastError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Sugar_LegumeCrop
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the base-class fields naming this table and its key column.
    ''' </summary>
    Sub New()
        m_tableName = "Ref_Sugar_LegumeCrop"
        m_IDColumn = "Sugar_LegumeCropID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlParameter
        Dim sp As String

        ' isAdd selects between the RA_ add and RU_ update procedures, which are sent the same
        ' parameters.
        If (isAdd) Then
            sp = "RA_Ref_Sugar_LegumeCrop"
        Else
            sp = "RU_Ref_Sugar_LegumeCrop"
        End If

        Dim pID As New SqlParameter("@Sugar_LegumeCropID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pLastUpdated As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only the error text and return code are read back, and the other parameters stay as
        ' inputs.
        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() _
            {pID, pDescription, pLastUpdated, pUpdateVer, pError, pReturn}

        ' Reading these columns happens outside the Try, so a missing column raises to the caller
        ' instead of filling m_lastError.
        pID.Value = dr("Sugar_LegumeCropID")
        pDescription.Value = dr("Description")
        pLastUpdated.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        'try to update the record
        Try
            Dim i As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
            ' A return code of 0 gives True. Any other code gives False and copies the procedure's
            ' @ErrorMsg into m_lastError.
            If pReturn.Value <> 0 Then
                m_lastError = CStr(pError.Value)
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes by key via the RD_ procedure, using the same return-code and exception handling as
    ''' updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for SP
        Dim pID As New SqlParameter("@Sugar_LegumeCropID", SqlDbType.Int)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {pID, pError, pReturn}
        pID.Value = ID
        Dim sp As String = "RD_Ref_Sugar_LegumeCrop"

        'try to delete the record
        Try
            Dim i As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
            If pReturn.Value <> 0 Then
                m_lastError = CStr(pError.Value)
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try
    End Function

End Class

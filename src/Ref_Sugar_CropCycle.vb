' Sends additions, edits and deletions of crop-cycle reference rows to SQL Server stored
' procedures over the inherited connection m_cnn. The constructor tells the ReferenceUpdateTable
' base which table and key column it works on. updateItem copies one DataRow into parameters for
' the add or update procedure, while deleteItem needs only a key. Both return a Boolean and leave
' the failure reason in m_lastError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Sugar_CropCycle
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the base-class fields naming the table and its key column.
    ''' </summary>
    Sub New()
        m_tableName = "Ref_Sugar_CropCycle"
        m_IDColumn = "Sugar_CropCycleID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlParameter
        Dim sp As String

        ' isAdd selects the RA_ procedure for a new row and the RU_ procedure for an existing one,
        ' and both are sent the same parameter list.
        If (isAdd) Then
            sp = "RA_Ref_Sugar_CropCycle"
        Else
            sp = "RU_Ref_Sugar_CropCycle"
        End If

        Dim pID As New SqlParameter("@Sugar_CropCycleID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pLastUpdated As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() _
            {pID, pDescription, pLastUpdated, pUpdateVer, pError, pReturn}

        ' These reads run before the Try, so a DataRow missing one of these columns throws to the
        ' caller instead of setting m_lastError.
        pID.Value = dr("Sugar_CropCycleID")
        pDescription.Value = dr("Description")
        pLastUpdated.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        'try to update the record
        Try
            Dim i As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
            ' A non-zero return code means the procedure refused the change. A return of 1 yields
            ' False with @ErrorMsg's text in m_lastError, and 0 yields True.
            If pReturn.Value <> 0 Then
                m_lastError = CStr(pError.Value)
                Return False
            End If
            Return True
        Catch ex As Exception
            ' The message names the procedure, so a failed add can be told apart from a failed
            ' update.
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes by key alone through the RD_ procedure, handling the return code and exceptions the
    ''' same way as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for SP
        Dim pID As New SqlParameter("@Sugar_CropCycleID", SqlDbType.Int)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {pID, pError, pReturn}
        pID.Value = ID
        Dim sp As String = "RD_Ref_Sugar_CropCycle"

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

' Sends additions, edits and deletions of mill by-product reference rows to SQL Server stored
' procedures over the inherited connection m_cnn. The constructor gives the ReferenceUpdateTable
' base its table and key column names. updateItem copies key, description, last-updated date and
' UpdateVer from a DataRow into the add or update procedure, while deleteItem sends only the key.
' Results come back as a Boolean, with the failure reason in m_lastError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Sugar_MillByProduct
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the base-class fields naming this table and its key column.
    ''' </summary>
    Sub New()
        m_tableName = "Ref_Sugar_MillByProduct"
        m_IDColumn = "Sugar_MillByProductID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlParameter
        Dim sp As String

        ' isAdd selects the RA_ add procedure or the RU_ update procedure, and both use the same
        ' parameter list.
        If (isAdd) Then
            sp = "RA_Ref_Sugar_MillByProduct"
        Else
            sp = "RU_Ref_Sugar_MillByProduct"
        End If

        Dim pID As New SqlParameter("@Sugar_MillByProductID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pLastUpdated As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only the error text and return code are read back, and the other parameters remain
        ' inputs.
        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() _
            {pID, pDescription, pLastUpdated, pUpdateVer, pError, pReturn}

        ' These reads sit before the Try, so a DataRow missing any of these columns throws to the
        ' caller rather than setting m_lastError.
        pID.Value = dr("Sugar_MillByProductID")
        pDescription.Value = dr("Description")
        pLastUpdated.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        'try to update the record
        Try
            Dim i As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
            ' A return code of 0 yields True. Any other value yields False, with the procedure's
            ' @ErrorMsg text in m_lastError.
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
    ''' Deletes by key via the RD_ procedure, handling the return code and exceptions as updateItem
    ''' does.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for SP
        Dim pID As New SqlParameter("@Sugar_MillByProductID", SqlDbType.Int)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {pID, pError, pReturn}
        pID.Value = ID
        Dim sp As String = "RD_Ref_Sugar_MillByProduct"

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

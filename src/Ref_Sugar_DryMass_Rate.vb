' Sends additions, edits and deletions of dry-mass rate reference rows to SQL Server stored
' procedures through the inherited connection m_cnn. The constructor gives the
' ReferenceUpdateTable base the table and key column names. updateItem maps one DataRow, including
' a decimal rate, onto the add or update procedure's parameters, and deleteItem passes only the
' key. Failures return False and put the reason in m_lastError, taken from the procedure's
' @ErrorMsg output or from a caught exception.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Sugar_DryMass_Rate
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the base-class fields that name the table and its key column.
    ''' </summary>
    Sub New()
        m_tableName = "Ref_Sugar_DryMass_Rate"
        m_IDColumn = "Sugar_DryMass_RateID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlParameter
        Dim sp As String

        ' True calls the RA_ add procedure and False calls the RU_ update procedure, each with
        ' identical parameters.
        If (isAdd) Then
            sp = "RA_Ref_Sugar_DryMass_Rate"
        Else
            sp = "RU_Ref_Sugar_DryMass_Rate"
        End If

        Dim pID As New SqlParameter("@Sugar_DryMass_RateID", SqlDbType.Int)
        ' The rate is declared as a decimal with precision 18 and scale 2.
        Dim pRate As New SqlParameter("@DryMassRate", SqlDbType.Decimal, 18, 2)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pLastUpdated As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() _
            {pID, pRate, pDescription, pLastUpdated, pUpdateVer, pError, pReturn}

        ' These column reads come before the Try, so a DataRow lacking any of these columns throws
        ' to the caller rather than recording m_lastError.
        pID.Value = dr("Sugar_DryMass_RateID")
        pRate.Value = dr("DryMassRate")
        pDescription.Value = dr("Description")
        pLastUpdated.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        'try to update the record
        Try
            Dim i As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
            ' Any non-zero return code counts as failure: 0 gives True, while any other code gives
            ' False with the @ErrorMsg text stored in m_lastError.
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
    ''' Removes a row by key through the RD_ procedure, using the same success test and exception
    ''' handling as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for SP
        Dim pID As New SqlParameter("@Sugar_DryMass_RateID", SqlDbType.Int)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {pID, pError, pReturn}
        pID.Value = ID
        Dim sp As String = "RD_Ref_Sugar_DryMass_Rate"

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

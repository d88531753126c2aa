' Sends additions, edits and deletions of legume-crop credit rows to SQL Server stored procedures
' over the inherited connection m_cnn. Each row carries its own key plus a Sugar_LegumeCropID, a
' dry-mass rate, a harvested flag, a credit rate and a NutrientID. updateItem maps these from a
' DataRow onto the add or update procedure, and deleteItem needs only the credit key. Failures
' return False and leave the reason in m_lastError, from @ErrorMsg or a caught exception.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Sugar_LegumeCrop_Credit
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the base-class fields naming this table and its key column.
    ''' </summary>
    Sub New()
        m_tableName = "Ref_Sugar_LegumeCrop_Credit"
        m_IDColumn = "Sugar_LegumeCrop_CreditID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlParameter
        Dim sp As String

        ' isAdd selects the RA_ add procedure or the RU_ update procedure, and both receive the
        ' same ten parameters.
        If (isAdd) Then
            sp = "RA_Ref_Sugar_LegumeCrop_Credit"
        Else
            sp = "RU_Ref_Sugar_LegumeCrop_Credit"
        End If

        Dim pID As New SqlParameter("@Sugar_LegumeCrop_CreditID", SqlDbType.Int)
        Dim pSugar_LegumeCropID As New SqlParameter("@Sugar_LegumeCropID", SqlDbType.Int)
        ' Both rates are declared as decimals with precision 18 and scale 2, and Harvested is sent
        ' as a bit.
        Dim pDMRate As New SqlParameter("@DryMassRate", SqlDbType.Decimal, 18, 2)
        Dim pHarvested As New SqlParameter("@Harvested", SqlDbType.Bit)
        Dim pCreditRate As New SqlParameter("@Credit_Rate", SqlDbType.Decimal, 18, 2)
        Dim pNutrient As New SqlParameter("@NutrientID", SqlDbType.Int)
        Dim pLastUpdated As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() _
            {pID, pSugar_LegumeCropID, pDMRate, pHarvested, pCreditRate, pNutrient, pLastUpdated, pUpdateVer, pError, pReturn}

        ' Every column is read before the Try, so a DataRow lacking any of these eight columns
        ' throws to the caller and leaves m_lastError unchanged.
        pID.Value = dr("Sugar_LegumeCrop_CreditID")
        pSugar_LegumeCropID.Value = dr("Sugar_LegumeCropID")
        pDMRate.Value = dr("DryMassRate")
        pHarvested.Value = dr("Harvested")
        pCreditRate.Value = dr("Credit_Rate")
        pNutrient.Value = dr("NutrientID")
        pLastUpdated.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        'try to update the record
        Try
            Dim i As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, params)
            ' Success requires a return code of exactly 0. Any other code makes the method return
            ' False with @ErrorMsg's text saved in m_lastError.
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
    ''' Deletes by credit key through the RD_ procedure, with the same return-code and exception
    ''' handling as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for SP
        Dim pID As New SqlParameter("@Sugar_LegumeCrop_CreditID", SqlDbType.Int)
        Dim pError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pError.Direction = ParameterDirection.Output
        pReturn.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {pID, pError, pReturn}
        pID.Value = ID
        Dim sp As String = "RD_Ref_Sugar_LegumeCrop_Credit"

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

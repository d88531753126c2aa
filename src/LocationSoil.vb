' Persists soil rows attached to a location through stored procedures. updateItem copies sixteen
' DataRow columns into parameters for the add or update procedure: the key and SoilName, four
' default bulk densities, the CN ratio, the mineralisation and starting organic values, the
' created and modified user and time columns, and UpdateVer. deleteItem passes only
' LocationSoilID. The procedure's return value decides the result: zero gives True, anything else
' gives False with its ErrorMsg in m_lastError, and caught exceptions also end up in m_lastError.
Imports System.Data.SqlClient

Public Class LocationSoil
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the inherited table and key column names; LocationSoilID is the key.
    ''' </summary>
    Public Sub New()
        m_tableName = "LocationSoil"
        m_IDColumn = "LocationSoilID"
    End Sub

    ''' <summary>
    ''' True for isAdd runs RA_LocationSoil and False runs RU_LocationSoil, each with eighteen
    ''' parameters: sixteen row values, the ErrorMsg output and the return value.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlClient.SqlParameter
        Dim spName As String

        Select Case isAdd
            Case True
                spName = "RA_LocationSoil"
            Case Else
                spName = "RU_LocationSoil"
        End Select

        Dim p_LocationSoilID As New SqlClient.SqlParameter("@LocationSoilID", SqlDbType.Int)
        Dim p_LocationID As New SqlClient.SqlParameter("@LocationID", SqlDbType.Int)
        Dim p_SoilName As New SqlClient.SqlParameter("@SoilName", SqlDbType.VarChar, 50)
        Dim p_DefaultBulkDensity1 As New SqlClient.SqlParameter("@DefaultBulkDensity1", SqlDbType.Decimal, 18, 2)
        Dim p_DefaultBulkDensity2 As New SqlClient.SqlParameter("@DefaultBulkDensity2", SqlDbType.Decimal, 18, 2)
        Dim p_DefaultBulkDensity3 As New SqlClient.SqlParameter("@DefaultBulkDensity3", SqlDbType.Decimal, 18, 2)
        Dim p_DefaultBulkDensity4 As New SqlClient.SqlParameter("@DefaultBulkDensity4", SqlDbType.Decimal, 18, 2)
        Dim p_SoilCNRatio As New SqlClient.SqlParameter("@SoilCNRatio", SqlDbType.Decimal, 18, 2)
        Dim p_AnnualNMineralisation As New SqlClient.SqlParameter("@AnnualNMineralisation", SqlDbType.Decimal, 18, 2)
        Dim p_StartingOrganicC As New SqlClient.SqlParameter("@StartingOrganicC", SqlDbType.Decimal, 18, 2)
        Dim p_StartingOrganicN As New SqlClient.SqlParameter("@StartingOrganicN", SqlDbType.Decimal, 18, 2)
        Dim p_CreatedUserID As New SqlClient.SqlParameter("@CreatedUserID", SqlDbType.Int)
        Dim p_CreatedDateTime As New SqlClient.SqlParameter("@CreatedDateTime", SqlDbType.DateTime)
        Dim p_ModifiedUserID As New SqlClient.SqlParameter("@ModifiedUserID", SqlDbType.Int)
        Dim p_ModifiedDateTime As New SqlClient.SqlParameter("@ModifiedDateTime", SqlDbType.DateTime)
        Dim p_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only ErrorMsg and the return value flow back from the procedure.
        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() {p_LocationSoilID, p_LocationID, p_SoilName, p_DefaultBulkDensity1, p_DefaultBulkDensity2, p_DefaultBulkDensity3, p_DefaultBulkDensity4, p_SoilCNRatio, p_AnnualNMineralisation, p_StartingOrganicC, p_StartingOrganicN, p_CreatedUserID, p_CreatedDateTime, p_ModifiedUserID, p_ModifiedDateTime, p_UpdateVer, p_ErrorMsg, p_ReturnValue}

        '' Set the parameters

        p_LocationSoilID.Value = dr("LocationSoilID")
        ' All sixteen values are read before the Try. A row lacking any of these columns throws to
        ' the caller, while DBNull values are passed on to the procedure as they are.
        p_LocationID.Value = dr("LocationID")
        p_SoilName.Value = dr("SoilName")
        p_DefaultBulkDensity1.Value = dr("DefaultBulkDensity1")
        p_DefaultBulkDensity2.Value = dr("DefaultBulkDensity2")
        p_DefaultBulkDensity3.Value = dr("DefaultBulkDensity3")
        p_DefaultBulkDensity4.Value = dr("DefaultBulkDensity4")
        p_SoilCNRatio.Value = dr("SoilCNRatio")
        p_AnnualNMineralisation.Value = dr("AnnualNMineralisation")
        p_StartingOrganicC.Value = dr("StartingOrganicC")
        p_StartingOrganicN.Value = dr("StartingOrganicN")
        p_CreatedUserID.Value = dr("CreatedUserID")
        p_CreatedDateTime.Value = dr("CreatedDateTime")
        p_ModifiedUserID.Value = dr("ModifiedUserID")
        p_ModifiedDateTime.Value = dr("ModifiedDateTime")
        p_UpdateVer.Value = dr("UpdateVer")


        '' Execute the stored procedure and return.
        Try

            ' The affected row count goes unused; the return value alone decides the outcome.
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, spName, params)

            '' Get the SP return value.

            If p_ReturnValue.Value <> 0 Then
                ' Non-zero means failure, and the procedure's message is kept for the caller in
                ' m_lastError.
                m_lastError = p_ErrorMsg.Value
                Return False
            Else
                Return True
            End If

        Catch Ex As Exception
            ' Any exception, for example from the connection, gives False and a message naming
            ' RA_LocationSoil or RU_LocationSoil, followed by the exception text.
            Me.m_lastError = "Error executing Stored Procedure '" & spName & "' - " & Ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes one soil row by key via RD_LocationSoil, returning False with m_lastError set on a
    ''' non-zero return or a caught exception.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim p_ID As New SqlClient.SqlParameter("@LocationSoilID", SqlDbType.Int)
        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_ID, p_ErrorMsg, p_ReturnValue}

        p_ID.Value = ID

        Dim sql As String = "RD_LocationSoil"

        Try

            Dim rows As Integer = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sql, params)

            If p_ReturnValue.Value <> 0 Then
                m_lastError = p_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch Ex As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sql & "' - " & Ex.Message
            Return False
        End Try

    End Function

End Class

' Saves and removes LocationClimate rows by calling stored procedures, one row per call.
' updateItem copies the row's key, LocationID, MonthID and the four measurement columns into
' parameters for either the add or the update procedure, while deleteItem passes only
' LocationClimateID. A non-zero procedure return or a caught exception gives False, with the
' reason stored in m_lastError.
Imports System.Data.SqlClient

Public Class LocationClimate
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the inherited table and key names; the key column is LocationClimateID, not LocationID.
    ''' </summary>
    Public Sub New()
        m_tableName = "LocationClimate"
        m_IDColumn = "LocationClimateID"
    End Sub

    ''' <summary>
    ''' With isAdd True the row goes to RA_LocationClimate, otherwise to RU_LocationClimate. Both
    ''' get ten parameters and, unlike Location, no created or modified audit values.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlClient.SqlParameter
        Dim spName As String

        Select Case isAdd
            Case True
                spName = "RA_LocationClimate"
            Case Else
                spName = "RU_LocationClimate"
        End Select

        Dim p_LocationClimateID As New SqlClient.SqlParameter("@LocationClimateID", SqlDbType.Int)
        Dim p_LocationID As New SqlClient.SqlParameter("@LocationID", SqlDbType.Int)
        Dim p_MonthID As New SqlClient.SqlParameter("@MonthID", SqlDbType.Int)
        Dim p_RainFall As New SqlClient.SqlParameter("@RainFall", SqlDbType.Decimal, 18, 2)
        Dim p_PanEvap As New SqlClient.SqlParameter("@PanEvap", SqlDbType.Decimal, 18, 2)
        Dim p_TempMax As New SqlClient.SqlParameter("@TempMax", SqlDbType.Decimal, 18, 2)
        Dim p_TempMin As New SqlClient.SqlParameter("@TempMin", SqlDbType.Decimal, 18, 2)

        Dim p_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' ErrorMsg and the return value are the only outputs, and ErrorMsg is read only when the
        ' return value is non-zero.
        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() {p_LocationClimateID, p_LocationID, p_MonthID, p_RainFall, p_PanEvap, p_TempMax, p_TempMin, p_UpdateVer, p_ErrorMsg, p_ReturnValue}

        '' Set the parameters

        p_LocationClimateID.Value = dr("LocationClimateID")
        ' Values are read from the row before entering the Try, so a missing column surfaces as an
        ' exception to the caller, not as m_lastError.
        p_LocationID.Value = dr("LocationID")
        p_MonthID.Value = dr("MonthID")
        p_RainFall.Value = dr("RainFall")
        p_PanEvap.Value = dr("PanEvap")
        p_TempMax.Value = dr("TempMax")
        p_TempMin.Value = dr("TempMin")
        p_UpdateVer.Value = dr("UpdateVer")


        '' Execute the stored procedure and return.
        Try

            Dim rows As Integer = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, spName, params)

            '' Get the SP return value.

            If p_ReturnValue.Value <> 0 Then
                ' A non-zero return means the procedure did not accept the change; its message,
                ' within the 255 characters the parameter allows, becomes m_lastError.
                m_lastError = p_ErrorMsg.Value
                Return False
            Else
                Return True
            End If

        Catch Ex As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & spName & "' - " & Ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes by key through RD_LocationClimate; a failed delete returns False with m_lastError
    ''' set, exactly as updateItem does.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim p_ID As New SqlClient.SqlParameter("@LocationClimateID", SqlDbType.Int)
        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_ID, p_ErrorMsg, p_ReturnValue}

        p_ID.Value = ID

        Dim sql As String = "RD_LocationClimate"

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

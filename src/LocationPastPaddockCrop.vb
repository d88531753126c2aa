' Writes LocationPastPaddockCrop rows, which pair a LocationID and a PastPaddockCropID with three
' integer RotationCreditN values numbered M1 to M3, through add, update and delete stored
' procedures. updateItem builds one parameter per column from the DataRow, and deleteItem needs
' only the row's key. Failures from the procedure call come back as False, with the reason in the
' inherited m_lastError field rather than thrown.
Imports System.Data.SqlClient

Public Class LocationPastPaddockCrop
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Stores the table and key column names in inherited fields; no connection is touched here.
    ''' </summary>
    Public Sub New()
        m_tableName = "LocationPastPaddockCrop"
        m_IDColumn = "LocationPastPaddockCropID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlClient.SqlParameter
        Dim spName As String

        Select Case isAdd
            Case True
                spName = "RA_LocationPastPaddockCrop"
            Case Else
                spName = "RU_LocationPastPaddockCrop"
        End Select

        Dim p_LocationPastPaddockCropID As New SqlClient.SqlParameter("@LocationPastPaddockCropID", SqlDbType.Int)
        Dim p_LocationID As New SqlClient.SqlParameter("@LocationID", SqlDbType.Int)
        Dim p_PastPaddockCropID As New SqlClient.SqlParameter("@PastPaddockCropID", SqlDbType.Int)
        Dim p_M1RotationCreditN As New SqlClient.SqlParameter("@M1RotationCreditN", SqlDbType.Int)
        Dim p_M2RotationCreditN As New SqlClient.SqlParameter("@M2RotationCreditN", SqlDbType.Int)
        Dim p_M3RotationCreditN As New SqlClient.SqlParameter("@M3RotationCreditN", SqlDbType.Int)
        Dim p_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' The procedure fills ErrorMsg and returns a status; every other parameter is input only.
        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() {p_LocationPastPaddockCropID, p_LocationID, p_PastPaddockCropID, p_M1RotationCreditN, p_M2RotationCreditN, p_M3RotationCreditN, p_UpdateVer, p_ErrorMsg, p_ReturnValue}

        '' Set the parameters

        p_LocationPastPaddockCropID.Value = dr("LocationPastPaddockCropID")
        ' The three credit columns are sent as Int parameters. These reads happen outside the Try,
        ' so an absent column propagates as an exception.
        p_LocationID.Value = dr("LocationID")
        p_PastPaddockCropID.Value = dr("PastPaddockCropID")
        p_M1RotationCreditN.Value = dr("M1RotationCreditN")
        p_M2RotationCreditN.Value = dr("M2RotationCreditN")
        p_M3RotationCreditN.Value = dr("M3RotationCreditN")
        p_UpdateVer.Value = dr("UpdateVer")


        '' Execute the stored procedure and return.
        Try

            ' The returned row count is unused; success depends only on RETURN_VALUE being zero.
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, spName, params)

            '' Get the SP return value.

            If p_ReturnValue.Value <> 0 Then
                m_lastError = p_ErrorMsg.Value
                Return False
            Else
                Return True
            End If

        Catch Ex As Exception
            ' Exceptions from the call become False plus a message naming whichever of RA_ or
            ' RU_LocationPastPaddockCrop was chosen, followed by the exception text.
            Me.m_lastError = "Error executing Stored Procedure '" & spName & "' - " & Ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim p_ID As New SqlClient.SqlParameter("@LocationPastPaddockCropID", SqlDbType.Int)
        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_ID, p_ErrorMsg, p_ReturnValue}

        p_ID.Value = ID

        Dim sql As String = "RD_LocationPastPaddockCrop"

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

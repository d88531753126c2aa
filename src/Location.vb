' Persists Location reference rows through stored procedures: updateItem maps a DataRow onto
' parameters for the add or update procedure, and deleteItem sends only the key to the delete
' procedure. Both return True on success. On a non-zero procedure return or an exception they
' return False and leave the reason in the inherited m_lastError field, which a caller should read
' after a False result.
Imports System.Data.SqlClient

Public Class Location
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Only records the table and key column names in fields inherited from ReferenceUpdateTable.
    ''' </summary>
    Public Sub New()
        m_tableName = "Location"
        m_IDColumn = "LocationID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim params() As SqlClient.SqlParameter
        Dim spName As String

        Select Case isAdd
            Case True
                spName = "RA_Location"
            Case Else
                spName = "RU_Location"
        End Select

        Dim p_LocationID As New SqlClient.SqlParameter("@LocationID", SqlDbType.Int)
        Dim p_LocationName As New SqlClient.SqlParameter("@LocationName", SqlDbType.VarChar, 50)
        Dim p_CottonClimateFactor As New SqlClient.SqlParameter("@CottonClimateFactor", SqlDbType.Decimal, 18, 2)
        Dim p_ReferenceDetails As New SqlClient.SqlParameter("@ReferenceDetails", SqlDbType.Text)
        Dim p_CreatedUserID As New SqlClient.SqlParameter("@CreatedUserID", SqlDbType.Int)
        Dim p_CreatedDateTime As New SqlClient.SqlParameter("@CreatedDateTime", SqlDbType.DateTime)
        Dim p_ModifiedUserID As New SqlClient.SqlParameter("@ModifiedUserID", SqlDbType.Int)
        Dim p_ModifiedDateTime As New SqlClient.SqlParameter("@ModifiedDateTime", SqlDbType.DateTime)
        Dim p_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only these two are read back after the call; the rest keep the default input direction.
        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        params = New SqlParameter() {p_LocationID, p_LocationName, p_CottonClimateFactor, p_ReferenceDetails, p_CreatedUserID, p_CreatedDateTime, p_ModifiedUserID, p_ModifiedDateTime, p_UpdateVer, p_ErrorMsg, p_ReturnValue}

        '' Set the parameters

        p_LocationID.Value = dr("LocationID")
        ' Column reads happen before the Try, so a row missing any of these columns throws to the
        ' caller rather than setting m_lastError.
        p_LocationName.Value = dr("LocationName")
        p_CottonClimateFactor.Value = dr("CottonClimateFactor")
        p_ReferenceDetails.Value = dr("ReferenceDetails")
        p_CreatedUserID.Value = dr("CreatedUserID")
        p_CreatedDateTime.Value = dr("CreatedDateTime")
        p_ModifiedUserID.Value = dr("ModifiedUserID")
        p_ModifiedDateTime.Value = dr("ModifiedDateTime")
        p_UpdateVer.Value = dr("UpdateVer")


        '' Execute the stored procedure and return.
        Try

            ' The affected row count is ignored; the outcome rests on the procedure's return value
            ' alone.
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, spName, params)

            '' Get the SP return value.

            If p_ReturnValue.Value <> 0 Then
                m_lastError = p_ErrorMsg.Value
                Return False
            Else
                Return True
            End If

        Catch Ex As Exception

            ' Turns any execution error into False, with a message such as Error executing Stored
            ' Procedure 'RA_Location' - followed by the exception text.
            Me.m_lastError = "Error executing Stored Procedure '" & spName & "' - " & Ex.Message

            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim p_ID As New SqlClient.SqlParameter("@LocationID", SqlDbType.Int)
        Dim p_ErrorMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_ReturnValue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_ErrorMsg.Direction = ParameterDirection.Output
        p_ReturnValue.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_ID, p_ErrorMsg, p_ReturnValue}

        p_ID.Value = ID

        Dim sql As String = "RD_Location"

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

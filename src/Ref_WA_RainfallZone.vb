''' <summary>
''' Writes rainfall zone reference rows through stored procedures chosen by operation: RA_ for add,
''' RU_ for update, RD_ for delete. updateItem copies a description, three decimal values, a
''' last-updated date and the row's timestamp from a DataRow into parameters. deleteItem sends only
''' the key. Both run on the inherited connection m_cnn through SqlHelper.ExecuteNonQuery and turn
''' the procedure's return code into a Boolean. Error text is left in m_lastError for the caller.
''' </summary>
Public Class Ref_WA_RainfallZone
  Inherits ReferenceUpdateTable
  Sub New()
    m_tableName = "Ref_WA_RainfallZone"
    m_IDColumn = "WA_RainfallZoneID"
  End Sub

  Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
    Dim storedProc As String
    ' The isAdd flag picks only the procedure; the parameter set below is the same for both paths.
    If isAdd Then
      storedProc = "RA_Ref_WA_RainfallZone"
    Else
      storedProc = "RU_Ref_WA_RainfallZone"
    End If

    Dim prm_ID As New SqlClient.SqlParameter("@wa_rainfallZoneID", SqlDbType.Int)
    Dim prm_description As New SqlClient.SqlParameter("@description", SqlDbType.VarChar, 100)
    ' The three decimal parameters are filled from the row columns "a", "b" and "Maint_S".
    Dim prm_a As New SqlClient.SqlParameter("@a", SqlDbType.Decimal, 10, 2)
    Dim prm_b As New SqlClient.SqlParameter("@b", SqlDbType.Decimal, 10, 2)
    Dim prm_Maint_S As New SqlClient.SqlParameter("@maint_S", SqlDbType.Decimal, 10, 2)
    Dim prm_LastUpdatedDate As New SqlClient.SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
    Dim prm_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
    Dim prm_ErrMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
    Dim prm_Status As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

    ' Without these directions the server would not fill @ErrorMsg or the return code, and the
    ' status test after the call would have nothing to read.
    prm_ErrMsg.Direction = ParameterDirection.Output
    prm_Status.Direction = ParameterDirection.ReturnValue

    Dim params() As SqlClient.SqlParameter = {prm_ID, prm_description, prm_a, prm_b, prm_Maint_S, prm_LastUpdatedDate, prm_UpdateVer, prm_ErrMsg, prm_Status}

    ' A column absent from dr raises an exception here, before the Try block, so it reaches the
    ' caller unhandled.
    prm_ID.Value = dr("wa_RainfallZoneID")
    prm_description.Value = dr("description")
    prm_a.Value = dr("a")
    prm_b.Value = dr("b")
    prm_Maint_S.Value = dr("Maint_S")
    prm_LastUpdatedDate.Value = dr("LastUpdatedDate")
    ' UpdateVer is a SQL Server timestamp value; it is passed back exactly as read from the row.
    prm_UpdateVer.Value = dr("UpdateVer")

    Try
      Dim rows As Integer
      rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, storedProc, params)
      ' A return value of 0 is the only success. For example, a return of -1 stores the
      ' procedure's @ErrorMsg in m_lastError and returns False.
      If prm_Status.Value <> 0 Then
        m_lastError = prm_ErrMsg.Value
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      ' Connection or SQL errors are converted into a False result, with the procedure name
      ' prefixed to the exception message.
      m_lastError = "Error executing Stored Procedure '" & storedProc & "' - " & ex.Message
      Return False
    End Try
  End Function

  Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
    Dim prm_DeleteID As New SqlClient.SqlParameter("@wa_RainfallZoneID", SqlDbType.Int)
    Dim prm_ErrMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
    Dim prm_Status As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

    prm_ErrMsg.Direction = ParameterDirection.Output
    prm_Status.Direction = ParameterDirection.ReturnValue

    Dim params() As SqlClient.SqlParameter = {prm_DeleteID, prm_ErrMsg, prm_Status}
    ' The key is passed as given, whatever its runtime type, and is converted to Int when the
    ' command executes.
    prm_DeleteID.Value = ID

    Dim storedProc As String
    storedProc = "RD_Ref_WA_RainfallZone"

    Try
      Dim rows As Integer
      rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, storedProc, params)
      ' Delete reports failure the same way as update: a nonzero return code copies @ErrorMsg into
      ' m_lastError.
      If prm_Status.Value <> 0 Then
        m_lastError = prm_ErrMsg.Value
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      m_lastError = "Error executing Stored Procedure '" & storedProc & "' - " & ex.Message
      Return False
    End Try
  End Function

End Class

''' <summary>
''' Persists texture K-factor reference rows by calling RA_, RU_ or RD_ stored procedures. Each row
''' links a soil texture ID to three decimal factors: critical, capital and maintenance. updateItem
''' maps those columns plus the last-updated date and timestamp into nine parameters. deleteItem
''' sends just the key. Both run on the inherited connection m_cnn and interpret the procedure's
''' return code, writing any error text to m_lastError and returning False.
''' </summary>
Public Class Ref_WA_TextureKFactor
  Inherits ReferenceUpdateTable
  Sub New()
    m_tableName = "Ref_WA_TextureKFactor"
    m_IDColumn = "WA_TextureKFactorID"
  End Sub

  Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
    Dim storedProc As String
    ' Choosing the procedure is the only difference between adding and updating; both receive the
    ' same parameters in the same order.
    If isAdd Then
      storedProc = "RA_Ref_WA_TextureKFactor"
    Else
      storedProc = "RU_Ref_WA_TextureKFactor"
    End If

    Dim prm_ID As New SqlClient.SqlParameter("@wa_TextureKFactorID", SqlDbType.Int)
    ' soilTextureID is sent as an Int, so the row's value must convert to an integer.
    Dim prm_soiltextureid As New SqlClient.SqlParameter("@soilTextureID", SqlDbType.Int)
    Dim prm_crit_k As New SqlClient.SqlParameter("@crit_K", SqlDbType.Decimal, 10, 2)
    Dim prm_capital_k As New SqlClient.SqlParameter("@capital_K", SqlDbType.Decimal, 10, 2)
    Dim prm_maint_k As New SqlClient.SqlParameter("@maint_K", SqlDbType.Decimal, 10, 2)
    Dim prm_LastUpdatedDate As New SqlClient.SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
    Dim prm_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
    Dim prm_ErrMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
    Dim prm_Status As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

    ' @ErrorMsg and RETURN_VALUE are the only parameters read after the call; all the others are
    ' inputs.
    prm_ErrMsg.Direction = ParameterDirection.Output
    prm_Status.Direction = ParameterDirection.ReturnValue

    Dim params() As SqlClient.SqlParameter = {prm_ID, prm_soiltextureid, prm_crit_k, prm_capital_k, prm_maint_k, prm_LastUpdatedDate, prm_UpdateVer, prm_ErrMsg, prm_Status}

    ' The row must hold every column read here. A missing one throws before the Try and escapes
    ' updateItem rather than setting m_lastError.
    prm_ID.Value = dr("wa_TextureKFactorID")
    prm_soiltextureid.Value = dr("soilTextureID")
    prm_crit_k.Value = dr("crit_K")
    prm_capital_k.Value = dr("Capital_K")
    prm_maint_k.Value = dr("Maint_k")
    prm_LastUpdatedDate.Value = dr("LastUpdatedDate")
    prm_UpdateVer.Value = dr("UpdateVer")

    Try
      Dim rows As Integer
      rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, storedProc, params)
      ' A return code of 0 gives True. Any other value, such as 2, copies @ErrorMsg into
      ' m_lastError and gives False.
      If prm_Status.Value <> 0 Then
        m_lastError = prm_ErrMsg.Value
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      ' Caught exceptions never propagate. The caller sees only False and a message beginning
      ' "Error executing Stored Procedure 'RA_Ref_WA_TextureKFactor'" or the RU_ name, depending
      ' on isAdd.
      m_lastError = "Error executing Stored Procedure '" & storedProc & "' - " & ex.Message
      Return False
    End Try

  End Function

  Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
    ' The delete procedure receives the key under the same parameter name the update procedures
    ' use.
    Dim prm_DeleteID As New SqlClient.SqlParameter("@wa_TextureKFactorID", SqlDbType.Int)
    Dim prm_ErrMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
    Dim prm_Status As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

    prm_ErrMsg.Direction = ParameterDirection.Output
    prm_Status.Direction = ParameterDirection.ReturnValue

    Dim params() As SqlClient.SqlParameter = {prm_DeleteID, prm_ErrMsg, prm_Status}
    ' ID is passed through as an Object, so a value that cannot convert to Int fails at execution
    ' and is caught below.
    prm_DeleteID.Value = ID

    Dim storedProc As String
    storedProc = "RD_Ref_WA_TextureKFactor"

    Try
      Dim rows As Integer
      rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, storedProc, params)
      ' Same status rule as updateItem: a nonzero return code means the procedure refused the
      ' delete, and its @ErrorMsg becomes m_lastError.
      If prm_Status.Value <> 0 Then
        m_lastError = prm_ErrMsg.Value
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      ' Exceptions here also end in False, with "RD_Ref_WA_TextureKFactor" named in the stored
      ' message.
      m_lastError = "Error executing Stored Procedure '" & storedProc & "' - " & ex.Message
      Return False
    End Try
  End Function

End Class

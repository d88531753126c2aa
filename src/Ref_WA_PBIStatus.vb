''' <summary>
''' Sends adds, updates and deletes for the PBI status reference table to stored procedures. The
''' procedure names follow an RA_/RU_/RD_ prefix scheme. updateItem and deleteItem each build an
''' SqlParameter array and run it through SqlHelper.ExecuteNonQuery on the inherited connection
''' m_cnn. On a nonzero procedure return code or an exception, each stores a message in m_lastError
''' and returns False.
''' </summary>
Public Class Ref_WA_PBIStatus
  Inherits ReferenceUpdateTable
  Sub New()
    ' Only the constructor sets these inherited names; nothing in this class reads them back.
    m_tableName = "Ref_WA_PBIStatus"
    m_IDColumn = "WA_PBIStatusID"
  End Sub

  Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
    Dim storedProc As String
    ' Add and update send the identical seven-parameter list and differ only in procedure name, so
    ' both procedures must accept the same signature.
    If isAdd Then
      storedProc = "RA_Ref_WA_PBIStatus"
    Else
      storedProc = "RU_Ref_WA_PBIStatus"
    End If

    Dim prm_ID As New SqlClient.SqlParameter("@wa_PBIStatusID", SqlDbType.Int)
    Dim prm_pbi As New SqlClient.SqlParameter("@pbi", SqlDbType.Int)
    Dim prm_pbiStatus As New SqlClient.SqlParameter("@status", SqlDbType.VarChar, 50)
    Dim prm_LastUpdatedDate As New SqlClient.SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
    Dim prm_UpdateVer As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
    Dim prm_ErrMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
    Dim prm_Status As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

    ' Only the error text and return code come back from the server; every other parameter keeps
    ' the default Input direction.
    prm_ErrMsg.Direction = ParameterDirection.Output
    prm_Status.Direction = ParameterDirection.ReturnValue

    Dim params() As SqlClient.SqlParameter = {prm_ID, prm_pbi, prm_pbiStatus, prm_LastUpdatedDate, prm_UpdateVer, prm_ErrMsg, prm_Status}

    ' These row reads sit outside the Try, so a missing column throws out of updateItem instead of
    ' being recorded in m_lastError.
    prm_ID.Value = dr("wa_PBIStatusID")
    prm_pbi.Value = dr("pbi")
    prm_pbiStatus.Value = dr("status")
    prm_LastUpdatedDate.Value = dr("LastUpdatedDate")
    prm_UpdateVer.Value = dr("UpdateVer")

    Try
      Dim rows As Integer
      rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, storedProc, params)
      ' Any nonzero return code means failure: a return of 1 copies @ErrorMsg into m_lastError and
      ' yields False, while 0 yields True.
      If prm_Status.Value <> 0 Then
        m_lastError = prm_ErrMsg.Value
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      ' Exceptions are not rethrown. The stored message names the procedure, for example "Error
      ' executing Stored Procedure 'RU_Ref_WA_PBIStatus' - " followed by the exception text.
      m_lastError = "Error executing Stored Procedure '" & storedProc & "' - " & ex.Message
      Return False
    End Try
  End Function

  Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
    ' Deletion needs only the key plus the two return channels. ID is assigned untyped, so
    ' whatever the caller passes must be convertible to Int when the command runs.
    Dim prm_DeleteID As New SqlClient.SqlParameter("@wa_PBIStatusID", SqlDbType.Int)
    Dim prm_ErrMsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
    Dim prm_Status As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

    prm_ErrMsg.Direction = ParameterDirection.Output
    prm_Status.Direction = ParameterDirection.ReturnValue

    Dim params() As SqlClient.SqlParameter = {prm_DeleteID, prm_ErrMsg, prm_Status}
    prm_DeleteID.Value = ID

    Dim storedProc As String
    storedProc = "RD_Ref_WA_PBIStatus"

    Try
      Dim rows As Integer
      rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, storedProc, params)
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

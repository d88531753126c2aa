' Writes FPD_CompatibilityState rows, keyed by a short text code rather than a number, through
' add, update and delete stored procedures. The constructor records the inherited table and
' key-column names. updateItem sends a row's code, name, description and version to the add or
' update procedure chosen by isAdd, and deleteItem sends just the code. A failure reported by the
' procedure, or an exception thrown during the call, ends in False with a message in the inherited
' m_lastError.
Imports System.Data
Imports System.Data.SqlClient

Public Class FPD_CompatibilityState
    Inherits ReferenceUpdateTable

    Public Sub New()

        m_tableName = "FPD_CompatibilityState"
        m_IDColumn = "FPDCompatibilityStateID"

    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        ' The key is VarChar of size 3, and SqlClient cuts longer input to the set size, so a code
        ' such as "ABCD" would reach the procedure as "ABC".
        Dim FPDCompatibilityStateIDParam As SqlParameter = New SqlParameter("@FPDCompatibilityStateID", _
                SqlDbType.VarChar, 3)
        ' The name and description are likewise capped, at 50 and 500 characters.
        Dim CompatibilityStateNameParam As SqlParameter = New SqlParameter("@CompatibilityStateName", _
                SqlDbType.VarChar, 50)
        Dim CompatibilityStateDescriptionParam As SqlParameter = New SqlParameter("@CompatibilityStateDescription", _
                SqlDbType.VarChar, 500)
        Dim UpdateVerParam As SqlParameter = New SqlParameter("@UpdateVer", _
                SqlDbType.Timestamp)
        Dim ErrorMsgParam As SqlParameter = New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As SqlParameter = New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ' @ErrorMsg is a 255-character output and RETURN_VALUE takes the procedure's RETURN
        ' status; both are read back after execution.
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDCompatibilityStateIDParam, CompatibilityStateNameParam, CompatibilityStateDescriptionParam, _
            UpdateVerParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        If isAdd Then
            sprocName = "RA_FPD_CompatibilityState"
        Else
            sprocName = "RU_FPD_CompatibilityState"
        End If

        ' Row values are copied outside the Try, so a missing column throws to the caller, and a
        ' DBNull description is sent as SQL NULL.
        FPDCompatibilityStateIDParam.Value = dr("FPDCompatibilityStateID")
        CompatibilityStateNameParam.Value = dr("CompatibilityStateName")
        CompatibilityStateDescriptionParam.Value = dr("CompatibilityStateDescription")
        UpdateVerParam.Value = dr("UpdateVer")

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            If ReturnParam.Value <> 0 Then
                m_lastError = CStr(ErrorMsgParam.Value)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception

            m_lastError = "Error executing Stored Procedure '" & sprocName _
                & "' - " & ex.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes by the text code. ID goes through the same 3-character VarChar parameter, and the
    ''' result is True only when the procedure returns 0.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim FPDCompatibilityStateIDParam As New SqlParameter("@FPDCompatibilityStateID", _
                SqlDbType.VarChar, 3)
        Dim ErrorMsgParam As New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDCompatibilityStateIDParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        FPDCompatibilityStateIDParam.Value = ID
        sprocName = "RD_FPD_CompatibilityState"

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            If ReturnParam.Value <> 0 Then
                m_lastError = CType(ErrorMsgParam.Value, String)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception

            m_lastError = "Error executing Stored Procedure '" & sprocName _
                & "' - " & ex.Message
            Return False

        End Try

    End Function

End Class

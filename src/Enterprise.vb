' Writes the Enterprise table through stored procedures. The constructor names the table and its
' EnterpriseID key in inherited fields. updateItem maps a DataRow's name, blend prefix, product
' name and UpdateVer onto parameters and calls RA_Enterprise or RU_Enterprise. deleteItem calls
' RD_Enterprise with a key. A procedure's nonzero return code or a thrown exception makes either
' method return False with the reason in m_lastError.
Imports System.Data.SqlClient

Public Class Enterprise
    Inherits ReferenceUpdateTable

    Sub New()
        MyBase.New()
        m_tableName = "Enterprise"
        ' EnterpriseID is both the inherited key column name and the parameter that identifies the
        ' row in all three procedures.
        m_IDColumn = "EnterpriseID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String
        ' True adds through RA_Enterprise and False updates through RU_Enterprise. The parameter
        ' list is identical in both cases.
        If isAdd Then
            spName = "RA_Enterprise"
        Else
            spName = "RU_Enterprise"
        End If

        Dim paramID As New SqlParameter("@EnterpriseID", SqlDbType.Int)
        Dim p_EnterpriseName As New SqlParameter("@EnterpriseName", SqlDbType.VarChar, 50)
        Dim p_CustomBlendPrefix As New SqlParameter("@CustomBlendPrefix", SqlDbType.VarChar, 50)
        Dim p_ProductName As New SqlParameter("@ProductName", SqlDbType.VarChar, 50)
        ' UpdateVer is a rowversion value taken from the row and passed back unchanged with the
        ' edited columns.
        Dim p_UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' The error message and return code are only available after execution because of these
        ' directions.
        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_EnterpriseName, p_CustomBlendPrefix, p_ProductName, p_UpdateVer, p_errorMsg, p_retval}

        ' A missing column throws here, before the Try, so the exception reaches the caller rather
        ' than m_lastError.
        paramID.Value = dr("EnterpriseID")
        p_EnterpriseName.Value = dr("EnterpriseName")
        p_CustomBlendPrefix.Value = dr("CustomBlendPrefix")
        p_ProductName.Value = dr("ProductName")
        p_UpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            ' Any nonzero return code, such as -1 or 2, is treated as failure, and the procedure's
            ' @ErrorMsg becomes the error text.
            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            ' For example, a failed add records "Error executing Stored Procedure 'RA_Enterprise'
            ' - " plus the exception message.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Removes the Enterprise row whose key is ID through RD_Enterprise, with the same
        ' return-code and exception handling as updateItem.
        Dim paramID As New SqlParameter("@EnterpriseID", SqlDbType.Int)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_errorMsg, p_retval}

        paramID.Value = ID
        Dim spName As String = "RD_Enterprise"

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function
End Class

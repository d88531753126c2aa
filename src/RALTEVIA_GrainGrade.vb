' Maintains the RALTEVIA_GrainGrade table through stored procedures. The constructor records the
' table name and its GrainGradeID key in inherited fields. updateItem sends a DataRow's
' description, base price, active flag and UpdateVer to RA_RALTEVIA_GrainGrade or
' RU_RALTEVIA_GrainGrade. deleteItem sends a key to RD_RALTEVIA_GrainGrade. Failures, whether a
' nonzero return code or an exception, return False and leave the reason in m_lastError.
Imports System.Data.SqlClient

Public Class RALTEVIA_GrainGrade
    Inherits ReferenceUpdateTable

    Sub New()
        MyBase.New()
        m_tableName = "RALTEVIA_GrainGrade"
        ' The key column is GrainGradeID, without the table's RALTEVIA_ prefix, while the
        ' procedure names do carry the prefix.
        m_IDColumn = "GrainGradeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String
        ' isAdd picks the add procedure and otherwise the update procedure, and both take the same
        ' parameters.
        If isAdd Then
            spName = "RA_RALTEVIA_GrainGrade"
        Else
            spName = "RU_RALTEVIA_GrainGrade"
        End If

        Dim p_GrainGradeID As New SqlParameter("@GrainGradeID", SqlDbType.Int)
        Dim p_Description As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim p_BasePrice As New SqlParameter("@BasePrice", SqlDbType.Decimal, 18, 2)
        ' A Bit parameter sends a Boolean True from the row as 1 and False as 0, and a DBNull as
        ' NULL.
        Dim p_Active As New SqlParameter("@Active", SqlDbType.Bit)
        Dim p_UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' Marking these as Output and ReturnValue lets the code read the procedure's error text
        ' and status after execution.
        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_GrainGradeID, p_Description, p_BasePrice, p_Active, p_UpdateVer, p_errorMsg, p_retval}

        ' The row is read outside the Try, so a missing column throws to the caller instead of
        ' being recorded in m_lastError.
        p_GrainGradeID.Value = dr("GrainGradeID")
        p_Description.Value = dr("Description")
        p_BasePrice.Value = dr("BasePrice")
        p_Active.Value = dr("Active")
        p_UpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            ' A nonzero status, for example 1, copies @ErrorMsg into m_lastError and returns
            ' False.
            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            ' The message names the procedure, for example "Error executing Stored Procedure
            ' 'RA_RALTEVIA_GrainGrade' - " followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Deletes by GrainGradeID through RD_RALTEVIA_GrainGrade and reports errors in the same
        ' way as updateItem.
        Dim paramID As New SqlParameter("@GrainGradeID", SqlDbType.Int)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_errorMsg, p_retval}

        paramID.Value = ID
        Dim spName As String = "RD_RALTEVIA_GrainGrade"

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

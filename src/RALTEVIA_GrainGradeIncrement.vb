' Adds, updates and deletes rows of the RALTEVIA_GrainGradeIncrement table through stored
' procedures. Each row holds its own key, a GrainGradeID, a protein percent and an increment. The
' constructor sets the inherited table and key column names. updateItem copies a DataRow into
' parameters for the RA_ or RU_ procedure, and deleteItem passes a key to the RD_ procedure. Both
' return False with m_lastError set when the procedure returns a nonzero code or an exception is
' thrown.
Imports System.Data.SqlClient

Public Class RALTEVIA_GrainGradeIncrement
    Inherits ReferenceUpdateTable

    Sub New()
        MyBase.New()
        m_tableName = "RALTEVIA_GrainGradeIncrement"
        ' The key column is GrainGradeIncrementID. GrainGradeID is a separate data column here,
        ' the same name that RALTEVIA_GrainGrade uses as its key.
        m_IDColumn = "GrainGradeIncrementID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String
        ' The same parameter set goes to RA_RALTEVIA_GrainGradeIncrement when adding and to
        ' RU_RALTEVIA_GrainGradeIncrement when updating.
        If isAdd Then
            spName = "RA_RALTEVIA_GrainGradeIncrement"
        Else
            spName = "RU_RALTEVIA_GrainGradeIncrement"
        End If

        Dim p_GrainGradeIncrementID As New SqlParameter("@GrainGradeIncrementID", SqlDbType.Int)
        Dim p_GrainGradeID As New SqlParameter("@GrainGradeID", SqlDbType.Int)
        ' ProteinPercent and Increment are both declared with precision 18 and scale 2.
        Dim p_ProteinPercent As New SqlParameter("@ProteinPercent", SqlDbType.Decimal, 18, 2)
        Dim p_Increment As New SqlParameter("@Increment", SqlDbType.Decimal, 18, 2)
        Dim p_UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' These directions make the procedure's error text and return code readable once the call
        ' finishes.
        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_GrainGradeIncrementID, p_GrainGradeID, p_ProteinPercent, p_Increment, p_UpdateVer, p_errorMsg, p_retval}

        ' The columns are read before the Try, so a row that lacks one throws to the caller.
        ' DBNull values are passed as NULL.
        p_GrainGradeIncrementID.Value = dr("GrainGradeIncrementID")
        p_GrainGradeID.Value = dr("GrainGradeID")
        p_ProteinPercent.Value = dr("ProteinPercent")
        p_Increment.Value = dr("Increment")
        ' The row's UpdateVer rowversion is returned to the procedure along with the other
        ' columns.
        p_UpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            ' A return code other than 0, for example 2, records the procedure's @ErrorMsg and
            ' makes the method return False.
            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            ' For example, "Error executing Stored Procedure 'RU_RALTEVIA_GrainGradeIncrement' - "
            ' followed by the exception message.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Deletes one increment row by key through RD_RALTEVIA_GrainGradeIncrement, with the same
        ' return-code and exception handling as updateItem.
        Dim paramID As New SqlParameter("@GrainGradeIncrementID", SqlDbType.Int)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_errorMsg, p_retval}

        paramID.Value = ID
        Dim spName As String = "RD_RALTEVIA_GrainGradeIncrement"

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

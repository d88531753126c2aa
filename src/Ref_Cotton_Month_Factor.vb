' Writes the month factor reference table through stored procedures, on top of the
' ReferenceUpdateTable base class. The constructor names the table and its key column in inherited
' fields. updateItem maps a DataRow's ID, Description, Factor and UpdateVer onto the RA_ or RU_
' procedure, and deleteItem sends only the ID to the RD_ procedure. Success is a True result; on
' failure the reason lands in the inherited m_lastError.
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Cotton_Month_Factor
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Cotton_Month_Factor"
        ' The key column name here matches the row column and the @Cotton_Month_FactorID parameter
        ' that both methods send.
        m_IDColumn = "Cotton_Month_FactorID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Build Stored Procedure Name
        Dim sProcName As String
        ' Add and update differ only in the procedure name; the ID is sent in both cases.
        If isAdd Then
            sProcName = "RA_Ref_Cotton_Month_Factor"
        Else
            sProcName = "RU_Ref_Cotton_Month_Factor"
        End If

        ' Build the parameters for this procedure
        Dim param_Cotton_Month_FactorID As New SqlParameter("@Cotton_Month_FactorID", SqlDbType.Int)
        ' The parameter size caps Description at 50 characters.
        Dim param_Description As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim paramFactor As New SqlParameter("@Factor", SqlDbType.Decimal)
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue

        Dim arParms() As SqlParameter = {param_Cotton_Month_FactorID, param_Description, paramFactor, _
        paramUpdateVer, param_ErrorMsg, param_RetVal}


        ' Load in the parameter values
        param_Cotton_Month_FactorID.Value = dr.Item("Cotton_Month_FactorID")
        ' The reads run before the Try, so a DataRow lacking any of these columns raises an
        ' exception to the caller instead of setting m_lastError.
        param_Description.Value = dr.Item("Description")
        paramFactor.Value = dr.Item("Factor")
        ' UpdateVer is sent back exactly as the row holds it, as a timestamp value.
        paramUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' Only a zero return code counts as success; any other value takes its message from
            ' @ErrorMsg.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            ' Exceptions from the call are turned into text naming the procedure, then the method
            ' reports False.
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramID As New SqlParameter("@Cotton_Month_FactorID", SqlDbType.Int)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue
        Dim arParms() As SqlParameter = {paramID, param_ErrorMsg, param_RetVal}

        ' Load in the parameter values
        paramID.Value = ID

        ' Build Stored Procedure Name
        Dim sProcName As String
        sProcName = "RD_Ref_Cotton_Month_Factor"

        ' The ID value is converted to int when the command executes, inside this Try, so a bad ID
        ' is reported through m_lastError.
        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' A nonzero return code from RD_Ref_Cotton_Month_Factor means the delete failed, and
            ' @ErrorMsg gives the reason.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

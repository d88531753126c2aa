' Writes the production type reference table through stored procedures, on top of the
' ReferenceUpdateTable base class. The constructor sets the inherited table and key column names.
' updateItem sends only the ID, Description and UpdateVer to the RA_ or RU_ procedure, and
' deleteItem sends the ID to the RD_ procedure. Failures return False with the reason in the
' inherited m_lastError. Its key column name is the one the previous crop factor rows also carry.
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Cotton_ProductionType
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Cotton_ProductionType"
        ' Ref_Cotton_PreviousCrop_Factor sends a column with this same name with each of its rows.
        m_IDColumn = "Cotton_ProductionTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Build Stored Procedure Name
        Dim sProcName As String
        ' Add and update share the parameter list; only the procedure name changes.
        If isAdd Then
            sProcName = "RA_Ref_Cotton_ProductionType"
        Else
            sProcName = "RU_Ref_Cotton_ProductionType"
        End If

        ' Build the parameters for this procedure
        Dim param_Cotton_ProductionTypeID As New SqlParameter("@Cotton_ProductionTypeID", SqlDbType.Int)
        ' The parameter size caps Description at 50 characters.
        Dim param_Description As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue

        ' Five parameters: three inputs, then @ErrorMsg and RETURN_VALUE for the procedure to
        ' fill.
        Dim arParms() As SqlParameter = {param_Cotton_ProductionTypeID, param_Description, _
        paramUpdateVer, param_ErrorMsg, param_RetVal}


        ' Load in the parameter values
        param_Cotton_ProductionTypeID.Value = dr.Item("Cotton_ProductionTypeID")
        ' These column reads happen before the Try, so a row lacking a column raises an exception
        ' to the caller rather than setting m_lastError.
        param_Description.Value = dr.Item("Description")
        ' UpdateVer is passed back unchanged as a timestamp value.
        paramUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' Zero means success; any other return code takes its message from @ErrorMsg.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            ' Exceptions during execution become text naming the procedure followed by the
            ' exception message.
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramID As New SqlParameter("@Cotton_ProductionTypeID", SqlDbType.Int)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue
        Dim arParms() As SqlParameter = {paramID, param_ErrorMsg, param_RetVal}

        ' Load in the parameter values
        paramID.Value = ID

        ' Build Stored Procedure Name
        Dim sProcName As String
        sProcName = "RD_Ref_Cotton_ProductionType"

        ' The Object ID is converted to int only when the command runs here, so a bad ID is caught
        ' and reported through m_lastError.
        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' A nonzero code from RD_Ref_Cotton_ProductionType means the delete did not succeed;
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

' Writes the soil type factor reference table through stored procedures, on top of the
' ReferenceUpdateTable base class. The constructor sets the inherited table and key column names.
' updateItem sends the ID, Description, Factor, MineralisationPct and UpdateVer from one DataRow
' to the RA_ or RU_ procedure, and deleteItem sends only the ID to the RD_ procedure. Failures
' return False and keep the reason in the inherited m_lastError for the caller to read.
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Cotton_SoilType_Factor
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Cotton_SoilType_Factor"
        m_IDColumn = "Cotton_SoilType_FactorID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Build Stored Procedure Name
        Dim sProcName As String
        ' Add and update receive identical parameters, including the ID; only the procedure name
        ' differs.
        If isAdd Then
            sProcName = "RA_Ref_Cotton_SoilType_Factor"
        Else
            sProcName = "RU_Ref_Cotton_SoilType_Factor"
        End If

        ' Build the parameters for this procedure
        Dim param_Cotton_SoilType_FactorID As New SqlParameter("@Cotton_SoilType_FactorID", SqlDbType.Int)
        ' The parameter size caps Description at 50 characters.
        Dim param_Description As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim paramFactor As New SqlParameter("@Factor", SqlDbType.Decimal)
        ' MineralisationPct goes out as a plain decimal, beside Factor.
        Dim paramMineralisationPct As New SqlParameter("@MineralisationPct", SqlDbType.Decimal)
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue

        ' Seven parameters: five inputs taken from the row, then @ErrorMsg and RETURN_VALUE set by
        ' the procedure.
        Dim arParms() As SqlParameter = {param_Cotton_SoilType_FactorID, param_Description, paramFactor, _
        paramMineralisationPct, paramUpdateVer, param_ErrorMsg, param_RetVal}


        ' Load in the parameter values
        param_Cotton_SoilType_FactorID.Value = dr.Item("Cotton_SoilType_FactorID")
        ' The column reads run before the Try, so a row missing any of these columns throws to the
        ' caller and leaves m_lastError unchanged.
        param_Description.Value = dr.Item("Description")
        paramFactor.Value = dr.Item("Factor")
        ' A DBNull in the row is sent to the procedure as SQL NULL.
        paramMineralisationPct.Value = dr.Item("MineralisationPct")
        paramUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' Zero means success; any other return code takes its message from the @ErrorMsg
            ' output.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            ' An exception in the call is reported as text naming the procedure, followed by the
            ' exception message.
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramID As New SqlParameter("@Cotton_SoilType_FactorID", SqlDbType.Int)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue
        Dim arParms() As SqlParameter = {paramID, param_ErrorMsg, param_RetVal}

        ' Load in the parameter values
        paramID.Value = ID

        ' Build Stored Procedure Name
        Dim sProcName As String
        sProcName = "RD_Ref_Cotton_SoilType_Factor"

        ' The Object ID is converted to int when the command runs inside this Try, so a bad ID
        ' ends in m_lastError and False.
        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' A nonzero code from RD_Ref_Cotton_SoilType_Factor means the delete failed, with
            ' @ErrorMsg giving the reason.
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

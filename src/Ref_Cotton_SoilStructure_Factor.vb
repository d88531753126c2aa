' Writes the soil structure factor reference table through stored procedures, on top of the
' ReferenceUpdateTable base class. The constructor sets the inherited table and key column names.
' updateItem maps a DataRow's ID, Description, Factor and UpdateVer onto the RA_ or RU_ procedure,
' and deleteItem passes the ID to the RD_ procedure. Each returns True on a zero return code and
' False otherwise, with the reason in the inherited m_lastError.
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Cotton_SoilStructure_Factor
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Cotton_SoilStructure_Factor"
        ' This key column name matches the row column and the parameter name sent to all three
        ' procedures.
        m_IDColumn = "Cotton_SoilStructure_FactorID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Build Stored Procedure Name
        Dim sProcName As String
        ' isAdd only picks the procedure; the ID is sent on add as well as on update.
        If isAdd Then
            sProcName = "RA_Ref_Cotton_SoilStructure_Factor"
        Else
            sProcName = "RU_Ref_Cotton_SoilStructure_Factor"
        End If

        ' Build the parameters for this procedure
        Dim param_Cotton_SoilStructure_FactorID As New SqlParameter("@Cotton_SoilStructure_FactorID", SqlDbType.Int)
        ' The parameter size caps Description at 50 characters.
        Dim param_Description As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim paramFactor As New SqlParameter("@Factor", SqlDbType.Decimal)
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue

        ' @ErrorMsg and RETURN_VALUE come last and are filled by the procedure, not from the row.
        Dim arParms() As SqlParameter = {param_Cotton_SoilStructure_FactorID, param_Description, paramFactor, _
        paramUpdateVer, param_ErrorMsg, param_RetVal}


        ' Load in the parameter values
        param_Cotton_SoilStructure_FactorID.Value = dr.Item("Cotton_SoilStructure_FactorID")
        ' The reads sit outside the Try, so a DataRow missing one of these columns throws to the
        ' caller and m_lastError is not set.
        param_Description.Value = dr.Item("Description")
        paramFactor.Value = dr.Item("Factor")
        ' UpdateVer is sent back just as it was read, as a timestamp value.
        paramUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' A return of 0 yields True; any other value, for example 1, copies @ErrorMsg into
            ' m_lastError and yields False.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            ' Exceptions during the call become text like "Error executing Stored Procedure
            ' 'RA_Ref_Cotton_SoilStructure_Factor' - " plus the message.
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramID As New SqlParameter("@Cotton_SoilStructure_FactorID", SqlDbType.Int)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue
        Dim arParms() As SqlParameter = {paramID, param_ErrorMsg, param_RetVal}

        ' Load in the parameter values
        paramID.Value = ID

        ' Build Stored Procedure Name
        Dim sProcName As String
        sProcName = "RD_Ref_Cotton_SoilStructure_Factor"

        ' ID is converted to int only during execution, inside this Try, so a value that cannot
        ' convert is reported through m_lastError.
        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' Same return-code rule as updateItem.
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

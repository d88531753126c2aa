' Writes the previous crop factor reference table through stored procedures, on top of the
' ReferenceUpdateTable base class. The constructor sets the inherited table and key column names.
' updateItem carries the widest row of these tables, with a production type ID, Efficiency, avalue
' and bvalue beside the factor, into the RA_ or RU_ procedure. deleteItem sends only the ID to the
' RD_ procedure. Both record failures in the inherited m_lastError.
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_Cotton_PreviousCrop_Factor
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Cotton_PreviousCrop_Factor"
        m_IDColumn = "Cotton_PreviousCrop_FactorID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Build Stored Procedure Name
        Dim sProcName As String
        ' The same ten parameters go to both procedures; isAdd only picks which one runs.
        If isAdd Then
            sProcName = "RA_Ref_Cotton_PreviousCrop_Factor"
        Else
            sProcName = "RU_Ref_Cotton_PreviousCrop_Factor"
        End If

        ' Build the parameters for this procedure
        Dim param_Cotton_PreviousCrop_FactorID As New SqlParameter("@Cotton_PreviousCrop_FactorID", SqlDbType.Int)
        Dim param_Description As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim paramFactor As New SqlParameter("@Factor", SqlDbType.Decimal)
        ' This column has the same name as the key that Ref_Cotton_ProductionType uses for its own
        ' table.
        Dim param_Cotton_ProductionTypeID As New SqlParameter("@Cotton_ProductionTypeID", SqlDbType.Int)
        Dim paramEfficiency As New SqlParameter("@Efficiency", SqlDbType.Decimal)
        ' avalue and bvalue go out as plain decimals, like Factor and Efficiency.
        Dim param_avalue As New SqlParameter("@avalue", SqlDbType.Decimal)
        Dim param_bvalue As New SqlParameter("@bvalue", SqlDbType.Decimal)
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue

        ' The list holds ten parameters: the eight inputs are loaded from the row below, while
        ' @ErrorMsg and RETURN_VALUE are filled by the procedure.
        Dim arParms() As SqlParameter = {param_Cotton_PreviousCrop_FactorID, param_Description, paramFactor, _
        param_Cotton_ProductionTypeID, paramEfficiency, param_avalue, param_bvalue, paramUpdateVer, param_ErrorMsg, param_RetVal}


        ' Load in the parameter values
        param_Cotton_PreviousCrop_FactorID.Value = dr.Item("Cotton_PreviousCrop_FactorID")
        ' Every one of these columns must exist in the DataRow; the reads sit outside the Try, so
        ' a missing column throws to the caller.
        param_Description.Value = dr.Item("Description")
        paramFactor.Value = dr.Item("Factor")
        param_Cotton_ProductionTypeID.Value = dr.Item("Cotton_ProductionTypeID")
        paramEfficiency.Value = dr.Item("Efficiency")
        param_avalue.Value = dr.Item("avalue")
        param_bvalue.Value = dr.Item("bvalue")
        ' A DBNull in any column is sent to the procedure as SQL NULL.
        paramUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' A nonzero return code copies @ErrorMsg into m_lastError and gives False; zero gives
            ' True.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            ' An exception during the call is reported as text naming the procedure plus the
            ' exception message.
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramID As New SqlParameter("@Cotton_PreviousCrop_FactorID", SqlDbType.Int)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue
        Dim arParms() As SqlParameter = {paramID, param_ErrorMsg, param_RetVal}

        ' Load in the parameter values
        paramID.Value = ID

        ' Build Stored Procedure Name
        Dim sProcName As String
        sProcName = "RD_Ref_Cotton_PreviousCrop_Factor"

        ' Conversion of the Object ID to int happens during execution, inside this Try, so an
        ' unconvertible value fails through m_lastError.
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

' Sends add, update and delete requests for the compaction factor reference table to stored
' procedures, on top of the ReferenceUpdateTable base class. The constructor fills the inherited
' table and ID column names. updateItem copies one DataRow into parameters for the RA_ or RU_
' procedure, and deleteItem sends only the ID to the RD_ procedure. Both return True or False and
' leave any failure text in the inherited m_lastError.
Option Explicit On

Imports System.Data.SqlClient

Public Class Ref_CottonCompactionFactor
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_CottonCompactionFactor"
        m_IDColumn = "CottonCompactionFactorID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Build Stored Procedure Name
        Dim sProcName As String
        ' isAdd only chooses between the RA_ and RU_ procedures; both receive the same parameter
        ' list, including the ID and UpdateVer.
        If isAdd Then
            sProcName = "RA_Ref_CottonCompactionFactor"
        Else
            sProcName = "RU_Ref_CottonCompactionFactor"
        End If

        ' Build the parameters for this procedure
        Dim param_CottonCompactionFactorID As New SqlParameter("@CottonCompactionFactorID", SqlDbType.Int)
        ' The parameter size caps Description at 255 characters here, against 50 in the other
        ' cotton tables.
        Dim param_Description As New SqlParameter("@Description", SqlDbType.VarChar, 255)
        ' Factor goes out as a decimal with precision 18 and scale 4.
        Dim paramFactor As New SqlParameter("@Factor", SqlDbType.Decimal, 18, 4)
        Dim paramUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' An output varchar needs its size set to receive text; its value is read only when the
        ' return code is nonzero.
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue

        Dim arParms() As SqlParameter = {param_CottonCompactionFactorID, param_Description, paramFactor, _
        paramUpdateVer, param_ErrorMsg, param_RetVal}


        ' Load in the parameter values
        param_CottonCompactionFactorID.Value = dr.Item("CottonCompactionFactorID")
        ' These Item reads look up columns by name outside the Try, so a row missing one of them
        ' throws to the caller and m_lastError stays unchanged.
        param_Description.Value = dr.Item("Description")
        paramFactor.Value = dr.Item("Factor")
        paramUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

            ' Zero from the procedure means success; a return of, say, 1 copies the @ErrorMsg text
            ' into m_lastError and yields False.
            If param_RetVal.Value <> 0 Then
                m_lastError = param_ErrorMsg.Value
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An unexpected error has occured

            m_lastError = "Error executing Stored Procedure '" & sProcName & "' - " & ex.Message
            ' A thrown exception, such as a failed connection, becomes text like "Error executing
            ' Stored Procedure 'RU_Ref_CottonCompactionFactor' - " followed by its message.
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramID As New SqlParameter("@CottonCompactionFactorID", SqlDbType.Int)
        Dim param_ErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim param_RetVal As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        param_ErrorMsg.Direction = ParameterDirection.Output
        param_RetVal.Direction = ParameterDirection.ReturnValue
        Dim arParms() As SqlParameter = {paramID, param_ErrorMsg, param_RetVal}

        ' Load in the parameter values
        paramID.Value = ID

        ' Build Stored Procedure Name
        Dim sProcName As String
        sProcName = "RD_Ref_CottonCompactionFactor"

        ' ID arrives as Object and is converted to int only when the command runs inside this Try,
        ' so a value that cannot convert ends in m_lastError and False.
        Try
            Dim it As Integer
            it = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
            sProcName, arParms)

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

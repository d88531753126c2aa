' Adds, updates and deletes rows of the Ref_TemperatureMineralisation reference table, a
' temperature paired with a decimal index, through stored procedures. As a ReferenceUpdateTable
' subclass, its constructor sets the inherited table and key names. updateItem sends a DataRow's
' values to the add or update procedure, and deleteItem sends only the key. Both use m_cnn and
' report errors through m_lastError and a False result.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class Ref_TemperatureMineralisation
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_TemperatureMineralisation"
        m_IDColumn = "TemperatureMineralisationID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim SP_Name As String

        ' True runs RA_Ref_TemperatureMineralisation and False runs
        ' RU_Ref_TemperatureMineralisation.
        If isAdd Then
            SP_Name = "RA_Ref_TemperatureMineralisation"
        Else
            SP_Name = "RU_Ref_TemperatureMineralisation"
        End If

        Dim prmTemperatureMineralisationID As New SqlParameter("@TemperatureMineralisationID", SqlDbType.Int)
        Dim prmTemperature As New SqlParameter("@Temperature", SqlDbType.Int)
        Dim prmMineralisationIndex As New SqlParameter("@MineralisationIndex", SqlDbType.Decimal, 18, 2)
        ' Unlike the other reference tables, no @LastUpdatedDate is sent here, only the key, the
        ' two values and the rowversion.
        Dim prmUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue


        ' The bound 5 gives six parameters: four row values, then @ErrorMsg and the return value.
        Dim prmArray() As SqlParameter = New SqlParameter(5) {prmTemperatureMineralisationID, _
        prmTemperature, prmMineralisationIndex, prmUpdateVer, _
        prmMsg, prmReturnValue}

        ' These reads happen outside the Try, so a missing column throws to the caller.
        prmTemperatureMineralisationID.Value = dr("TemperatureMineralisationID")
        prmTemperature.Value = dr("Temperature")
        prmMineralisationIndex.Value = dr("MineralisationIndex")
        prmUpdateVer.Value = dr("UpdateVer")


        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            ' A return code of 0 means success, and any other value makes the procedure's
            ' @ErrorMsg the stored error.
            If prmReturnValue.Value <> 0 Then
                m_lastError = prmMsg.Value
                Return False
            End If
        Catch excep As Exception
            m_lastError = "Error executing Stored Procedure '" & SP_Name & "' - " & excep.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' The delete sends only ID, through RD_Ref_TemperatureMineralisation, and handles results as
    ''' updateItem does.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmTemperatureMineralisationID As New SqlParameter("@TemperatureMineralisationID", SqlDbType.Int)
        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue

        Dim prmArray() As SqlParameter = New SqlParameter(2) {prmTemperatureMineralisationID, _
        prmMsg, prmReturnValue}

        prmTemperatureMineralisationID.Value = ID

        Dim SP_Name As String
        SP_Name = "RD_Ref_TemperatureMineralisation"

        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            If prmReturnValue.Value <> 0 Then
                m_lastError = prmMsg.Value
                Return False
            End If
        Catch excep As Exception
            m_lastError = "Error executing Stored Procedure '" & SP_Name & "' - " & excep.Message
            Return False
        End Try

        Return True

    End Function

End Class

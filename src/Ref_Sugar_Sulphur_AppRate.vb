' Adds, updates and deletes rows of the Ref_Sugar_Sulphur_AppRate reference table through stored
' procedures, as a subclass of ReferenceUpdateTable. The constructor stores the table and key
' column names in inherited fields. updateItem turns a DataRow into typed parameters for the add
' or update procedure; deleteItem sends only the key. Both run on the inherited m_cnn and report
' failure as False plus a message in m_lastError.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class Ref_Sugar_Sulphur_AppRate
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Sugar_Sulphur_AppRate"
        m_IDColumn = "Sugar_Sulphur_AppRateID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim SP_Name As String

        ' isAdd decides between RA_Ref_Sugar_Sulphur_AppRate for a new row and
        ' RU_Ref_Sugar_Sulphur_AppRate for an existing one.
        If isAdd Then
            SP_Name = "RA_Ref_Sugar_Sulphur_AppRate"
        Else
            SP_Name = "RU_Ref_Sugar_Sulphur_AppRate"
        End If

        Dim prmSugar_Sulphur_AppRateID As New SqlParameter("@Sugar_Sulphur_AppRateID", SqlDbType.Int)
        Dim prmSulphate_From As New SqlParameter("@Sulphate_From", SqlDbType.Decimal, 18, 2)
        Dim prmSulphate_To As New SqlParameter("@Sulphate_To", SqlDbType.Decimal, 18, 2)
        ' The index goes in twice, as text of at most 5 characters and as the integer key
        ' Sugar_NMineralisationIndexID, each taken from its own column.
        Dim prmN_Mineralisation_Index As New SqlParameter("@N_Mineralisation_Index", SqlDbType.VarChar, 5)
        Dim prmSugar_NMineralisationIndexID As New SqlParameter("@Sugar_NMineralisationIndexID", SqlDbType.Int)
        Dim prmBase_Rate As New SqlParameter("@Base_Rate", SqlDbType.Decimal, 18, 2)
        Dim prmLastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim prmUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue


        ' The upper bound 9 gives 10 entries: eight column values followed by @ErrorMsg and the
        ' return value, so a new column means a new entry and a bound one higher.
        Dim prmArray() As SqlParameter = New SqlParameter(9) {prmSugar_Sulphur_AppRateID, prmSulphate_From, _
        prmSulphate_To, prmN_Mineralisation_Index, prmSugar_NMineralisationIndexID, prmBase_Rate, prmLastUpdatedDate, prmUpdateVer, _
        prmMsg, prmReturnValue}

        ' dr is indexed by column name before the Try, so a missing or misnamed column throws to
        ' the caller instead of setting m_lastError.
        prmSugar_Sulphur_AppRateID.Value = dr("Sugar_Sulphur_AppRateID")
        prmSulphate_From.Value = dr("Sulphate_From")
        prmSulphate_To.Value = dr("Sulphate_To")
        prmN_Mineralisation_Index.Value = dr("N_Mineralisation_Index")
        prmSugar_NMineralisationIndexID.Value = dr("Sugar_NMineralisationIndexID")
        prmBase_Rate.Value = dr("Base_Rate")
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        prmUpdateVer.Value = dr("UpdateVer")


        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            ' The procedure's return code decides the result: 0 gives True, and any other value
            ' copies @ErrorMsg into m_lastError and gives False.
            If prmReturnValue.Value <> 0 Then
                m_lastError = prmMsg.Value
                Return False
            End If
        Catch excep As Exception
            ' An exception raised by the call, such as a connection error, becomes a message
            ' naming the procedure, followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & SP_Name & "' - " & excep.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' The delete passes ID alone to RD_Ref_Sugar_Sulphur_AppRate, with the same return-code and
    ''' exception handling as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmSugar_Sulphur_AppRateID As New SqlParameter("@Sugar_Sulphur_AppRateID", SqlDbType.Int)
        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue

        Dim prmArray() As SqlParameter = New SqlParameter(2) {prmSugar_Sulphur_AppRateID, _
        prmMsg, prmReturnValue}

        prmSugar_Sulphur_AppRateID.Value = ID

        Dim SP_Name As String
        SP_Name = "RD_Ref_Sugar_Sulphur_AppRate"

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

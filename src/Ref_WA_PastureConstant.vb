' Connects the pasture-constant reference table, keyed by WA_PastureConstantID, to its add, update
' and delete stored procedures for the ReferenceUpdateTable base class. updateItem sends the row's
' ID, constant text, two Colwell values, last-updated date and UpdateVer to the procedure chosen
' by isAdd, while deleteItem sends only the key. Both run one SqlHelper.ExecuteNonQuery call on
' m_cnn. They return True only for a completed call with a 0 return code and otherwise set
' m_lastError.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports C1.C1Zip
Public Class Ref_WA_PastureConstant
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_WA_PastureConstant"
        m_IDColumn = "WA_PastureConstantID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmWA_PastureConstantID As SqlParameter
        Dim prmConstant As SqlParameter
        Dim prmCrit_ColwellPBI As SqlParameter
        Dim prmColwell_CapitalRate As SqlParameter
        Dim prmLastUpdatedDate As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmMessage As SqlParameter
        Dim prmReturn As SqlParameter
        Dim sqlParams() As SqlParameter
        Dim intRowsAffected As Integer
        Dim strSPName As String
        Dim ex As Exception

        '@wa_PastureConstantID  int ,
        '@constant  nvarchar(10) ,
        '@Crit_ColwellPBI  decimal(18,8) ,
        '@Colwell_CapitalRate  decimal(18,8) ,
        '@LastUpdatedDate  datetime ,

        If isAdd Then
            ' isAdd chooses between the add and update procedures, which receive the same eight
            ' parameters.
            strSPName = "RA_Ref_WA_PastureConstant"
        Else
            strSPName = "RU_Ref_WA_PastureConstant"
        End If

        prmWA_PastureConstantID = New SqlParameter("@WA_PastureConstantID", SqlDbType.Int)
        prmConstant = New SqlParameter("@Constant", SqlDbType.VarChar, 10)
        prmCrit_ColwellPBI = New SqlParameter("@Crit_ColwellPBI", SqlDbType.Decimal, 18, 8)
        prmColwell_CapitalRate = New SqlParameter("@Colwell_CapitalRate", SqlDbType.Decimal, 18, 8)
        prmLastUpdatedDate = New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmMessage = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmReturn = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue

        ' Upper bound 7 provides eight slots, 0 to 7; a new parameter needs a larger bound here.
        ReDim sqlParams(7)
        sqlParams(0) = prmWA_PastureConstantID
        sqlParams(1) = prmConstant
        sqlParams(2) = prmCrit_ColwellPBI
        sqlParams(3) = prmColwell_CapitalRate
        sqlParams(4) = prmLastUpdatedDate
        sqlParams(5) = prmUpdateVer
        sqlParams(6) = prmMessage
        sqlParams(7) = prmReturn

        ' The lowercase column names still resolve through DataRow's case-insensitive fallback
        ' lookup. A missing column throws here, before the Try, so the exception reaches the
        ' caller.
        prmWA_PastureConstantID.Value = dr("wa_PastureConstantID")
        prmConstant.Value = dr("constant")
        prmCrit_ColwellPBI.Value = dr("Crit_ColwellPBI")
        prmColwell_CapitalRate.Value = dr("Colwell_CapitalRate")
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        prmUpdateVer.Value = dr("UpdateVer")

        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            ' 0 is the only success code; a code such as 1 puts the @ErrorMsg text into
            ' m_lastError and returns False.
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            End If
            Return True
        Catch ex
            ' Exceptions from the call are recorded with the procedure name, e.g.
            ' 'RU_Ref_WA_PastureConstant' for an update.
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the row with key ID through RD_Ref_WA_PastureConstant, applying the same return-code
    ''' and m_lastError rules as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim prmID As New SqlParameter("@wa_PastureConstantID", SqlDbType.Int)
        Dim prmMessage As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue
        Dim sqlParams() As SqlParameter = {prmID, prmMessage, prmReturn}
        Dim strSPName As String
        Dim intRowsAffected As Integer
        Dim ex As Exception

        ' ID is assigned as given and is converted to the Int parameter type only when the command
        ' executes, so a conversion failure lands in the Catch.
        prmID.Value = ID
        strSPName = "RD_Ref_WA_PastureConstant"
        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            Else
                Return True
            End If

        Catch ex
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try
    End Function


End Class

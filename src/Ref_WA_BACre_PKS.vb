' Connects the reference table keyed by WA_BAcre_PKSID to its add, update and delete stored
' procedures for the ReferenceUpdateTable base class. The constructor records the table and
' key-column names in base fields. updateItem copies fourteen row values into parameters and runs
' the add or update procedure, while deleteItem runs the delete procedure with just a key. Both
' execute through SqlHelper.ExecuteNonQuery on the base connection m_cnn and return True only when
' the call completes and the procedure returns 0. On failure, m_lastError holds either the
' procedure's @ErrorMsg output or text from the caught exception.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports C1.C1Zip
Public Class Ref_WA_BACre_PKS
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_WA_BAcre_PKS"
        m_IDColumn = "WA_BAcre_PKSID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmWA_BAcre_PKSID As SqlParameter
        Dim prmRALTEVIABacreCropID As SqlParameter
        Dim prmCFertP As SqlParameter
        Dim prmCstP As SqlParameter
        Dim prmPMaint As SqlParameter
        Dim prmCFertK As SqlParameter
        Dim prmCstK As SqlParameter
        Dim prmKMaint As SqlParameter
        Dim prmSoilCritS As SqlParameter
        Dim prmSpecSUpt As SqlParameter
        Dim prmInt As SqlParameter
        Dim prmSMaint As SqlParameter
        Dim prmLastUpdatedDate As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmMessage As SqlParameter
        Dim prmReturn As SqlParameter
        Dim sqlParams() As SqlParameter
        Dim intRowsAffected As Integer
        Dim strSPName As String
        Dim ex As Exception

        '@WA_BAcre_PKSID  int ,
        '@RALTEVIABacreCropID  int ,
        '@CFertP  decimal(10,2) ,
        '@CstP  decimal(10,2) ,
        '@PMaint  decimal(10,2) ,
        '@CFertK  decimal(10,2) ,
        '@CstK  decimal(10,2) ,
        '@KMaint  decimal(10,2) ,
        '@SoilCritS  decimal(10,2) ,
        '@SpecSUpt  decimal(10,2) ,
        '@Int  decimal(10,2) ,
        '@SMaint  decimal(10,2) ,
        '@LastUpdatedDate  datetime ,


        If isAdd Then
            ' isAdd selects the add procedure; otherwise the update procedure runs, and both get
            ' the same sixteen parameters.
            strSPName = "RA_Ref_WA_BAcre_PKS"
        Else
            strSPName = "RU_Ref_WA_BAcre_PKS"
        End If

        prmWA_BAcre_PKSID = New SqlParameter("@WA_BAcre_PKSID", SqlDbType.Int)
        prmRALTEVIABacreCropID = New SqlParameter("@RALTEVIABacreCropID", SqlDbType.Int)
        prmCFertP = New SqlParameter("@CFertP", SqlDbType.Decimal, 10, 2)
        prmCstP = New SqlParameter("@CstP", SqlDbType.Decimal, 10, 2)
        prmPMaint = New SqlParameter("@PMaint", SqlDbType.Decimal, 10, 2)
        prmCFertK = New SqlParameter("@CFertK", SqlDbType.Decimal, 10, 2)
        prmCstK = New SqlParameter("@CstK", SqlDbType.Decimal, 10, 2)
        prmKMaint = New SqlParameter("@KMaint", SqlDbType.Decimal, 10, 2)
        prmSoilCritS = New SqlParameter("@SoilCritS", SqlDbType.Decimal, 10, 2)
        prmSpecSUpt = New SqlParameter("@SpecSUpt", SqlDbType.Decimal, 10, 2)
        prmInt = New SqlParameter("@Int", SqlDbType.Decimal, 10, 2)
        prmSMaint = New SqlParameter("@SMaint", SqlDbType.Decimal, 10, 2)
        prmLastUpdatedDate = New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmMessage = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmReturn = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' Only @ErrorMsg and the return value come back; the other fourteen stay inputs, so dr is
        ' not changed by this call.
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue

        ' Upper bound 15 gives sixteen slots, 0 to 15, one per parameter built above; the bound
        ' must grow with the list.
        ReDim sqlParams(15)
        sqlParams(0) = prmWA_BAcre_PKSID
        sqlParams(1) = prmRALTEVIABacreCropID
        sqlParams(2) = prmCFertP
        sqlParams(3) = prmCstP
        sqlParams(4) = prmPMaint
        sqlParams(5) = prmCFertK
        sqlParams(6) = prmCstK
        sqlParams(7) = prmKMaint
        sqlParams(8) = prmSoilCritS
        sqlParams(9) = prmSpecSUpt
        sqlParams(10) = prmInt
        sqlParams(11) = prmSMaint
        sqlParams(12) = prmLastUpdatedDate
        sqlParams(13) = prmUpdateVer
        sqlParams(14) = prmMessage
        sqlParams(15) = prmReturn

        ' Column reads precede the Try, so a missing or misnamed column in dr raises an exception
        ' to the caller instead of returning False.
        prmWA_BAcre_PKSID.Value = dr("WA_BAcre_PKSID")
        prmRALTEVIABacreCropID.Value = dr("RALTEVIABacreCropID")
        prmCFertP.Value = dr("CFertP")
        prmCstP.Value = dr("CstP")
        prmPMaint.Value = dr("PMaint")
        prmCFertK.Value = dr("CFertK")
        prmCstK.Value = dr("CstK")
        prmKMaint.Value = dr("KMaint")
        prmSoilCritS.Value = dr("SoilCritS")
        prmSpecSUpt.Value = dr("SpecSUpt")
        prmInt.Value = dr("Int")
        prmSMaint.Value = dr("SMaint")
        ' LastUpdatedDate and UpdateVer are taken from the row as they are; this method sets
        ' neither value itself.
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        prmUpdateVer.Value = dr("UpdateVer")

        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            ' A nonzero return code, e.g. 1, is treated as a failure reported by the procedure,
            ' and its @ErrorMsg text replaces m_lastError.
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            End If
            Return True
        Catch ex
            ' Exceptions raised while executing become a message naming the procedure, so the
            ' caller can tell the add and update paths apart.
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the row with key ID via RD_Ref_WA_BAcre_PKS, passing ID, an output message and the
    ''' return value.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim prmID As New SqlParameter("@WA_BAcre_PKSID", SqlDbType.Int)
        Dim prmMessage As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue
        ' The initializer sizes this array to three elements, so there is no bound to keep in step
        ' here.
        Dim sqlParams() As SqlParameter = {prmID, prmMessage, prmReturn}
        Dim strSPName As String
        Dim intRowsAffected As Integer
        Dim ex As Exception

        prmID.Value = ID
        strSPName = "RD_Ref_WA_BAcre_PKS"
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

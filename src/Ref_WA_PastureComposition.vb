' Connects the pasture-composition reference table, keyed by WA_PastureCompositionID, to its add,
' update and delete stored procedures for the ReferenceUpdateTable base class. The constructor
' fills the base table and key-column names. updateItem maps seven row columns onto parameters of
' the add or update procedure, and deleteItem passes only the key to the delete procedure. Each
' call runs once through SqlHelper.ExecuteNonQuery on m_cnn, and m_lastError is assigned before
' every False result.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports C1.C1Zip
Public Class Ref_WA_PastureComposition
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_WA_PastureComposition"
        m_IDColumn = "WA_PastureCompositionID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmWA_PastureCompositionID As SqlParameter
        Dim prmDescription As SqlParameter
        Dim prmMaintenanceP As SqlParameter
        Dim prmFactorCriticalK As SqlParameter
        Dim prmTargetS As SqlParameter
        Dim prmLastUpdatedDate As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmMessage As SqlParameter
        Dim prmReturn As SqlParameter
        Dim sqlParams() As SqlParameter
        Dim intRowsAffected As Integer
        Dim strSPName As String
        Dim ex As Exception

        '@wa_PastureCompositionID  int ,
        '@description  nvarchar(250) ,
        '@MaintenanceP  decimal(10,2) ,
        '@FactorCriticalK  decimal(10,2) ,
        '@TargetS  decimal(10,2) ,

        If isAdd Then
            ' isAdd picks the add procedure; otherwise the update one runs with the same nine
            ' parameters.
            strSPName = "RA_Ref_WA_PastureComposition"
        Else
            strSPName = "RU_Ref_WA_PastureComposition"
        End If

        prmWA_PastureCompositionID = New SqlParameter("@WA_PastureCompositionID", SqlDbType.Int)
        prmDescription = New SqlParameter("@Description", SqlDbType.VarChar, 250)
        prmMaintenanceP = New SqlParameter("@MaintenanceP", SqlDbType.Decimal, 10, 2)
        prmFactorCriticalK = New SqlParameter("@FactorCriticalK", SqlDbType.Decimal, 10, 2)
        prmTargetS = New SqlParameter("@TargetS", SqlDbType.Decimal, 10, 2)
        prmLastUpdatedDate = New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmMessage = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmReturn = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue

        ' Upper bound 8 means nine slots, 0 through 8, matching the nine parameters created above.
        ReDim sqlParams(8)
        sqlParams(0) = prmWA_PastureCompositionID
        sqlParams(1) = prmDescription
        sqlParams(2) = prmMaintenanceP
        sqlParams(3) = prmFactorCriticalK
        sqlParams(4) = prmTargetS
        sqlParams(5) = prmLastUpdatedDate
        sqlParams(6) = prmUpdateVer
        sqlParams(7) = prmMessage
        sqlParams(8) = prmReturn

        ' DataRow lookup by name falls back to a case-insensitive match, so the lowercase names
        ' here still find differently cased columns. These reads happen before the Try, so an
        ' absent column throws to the caller.
        prmWA_PastureCompositionID.Value = dr("wa_PastureCompositionID")
        prmDescription.Value = dr("description")
        prmMaintenanceP.Value = dr("MaintenanceP")
        prmFactorCriticalK.Value = dr("FactorCriticalK")
        prmTargetS.Value = dr("TargetS")
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        ' LastUpdatedDate and UpdateVer are passed on from the row unchanged.
        prmUpdateVer.Value = dr("UpdateVer")

        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            ' Any nonzero return code, e.g. 2, marks failure, and m_lastError takes the
            ' procedure's @ErrorMsg output.
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            End If
            Return True
        Catch ex
            ' Execution exceptions are turned into a message that names the procedure, so
            ' m_lastError is set on this path as well.
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes the row whose key is ID through RD_Ref_WA_PastureComposition, reporting failure the
    ''' same way as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim prmID As New SqlParameter("@wa_PastureCompositionID", SqlDbType.Int)
        Dim prmMessage As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue
        Dim sqlParams() As SqlParameter = {prmID, prmMessage, prmReturn}
        Dim strSPName As String
        Dim intRowsAffected As Integer
        Dim ex As Exception

        prmID.Value = ID
        strSPName = "RD_Ref_WA_PastureComposition"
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

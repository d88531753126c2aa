' Adds, updates and deletes rows of the Ref_SugarDistrict reference table through stored
' procedures, as a subclass of ReferenceUpdateTable. The constructor records the table and key
' column in inherited fields. updateItem copies a DataRow into typed parameters and runs the add
' or update procedure; deleteItem sends only the key to the delete procedure. Both run on the
' inherited connection m_cnn and return True on success; on failure they return False and leave a
' message in m_lastError.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class Ref_SugarDistrict
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_SugarDistrict"
        m_IDColumn = "SugarDistrictID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim SP_Name As String

        ' isAdd picks the procedure: True runs RA_Ref_SugarDistrict and False runs
        ' RU_Ref_SugarDistrict, and both get the same parameter list.
        If isAdd Then
            SP_Name = "RA_Ref_SugarDistrict"
        Else
            SP_Name = "RU_Ref_SugarDistrict"
        End If

        Dim prmSugarDistrictID As New SqlParameter("@SugarDistrictID", SqlDbType.Int)
        Dim prmDistrictName As New SqlParameter("@DistrictName", SqlDbType.VarChar, 100)
        Dim prmYieldPotential As New SqlParameter("@YieldPotential", SqlDbType.Decimal, 18, 0)
        Dim prmBaseline_N_AppRate As New SqlParameter("@Baseline_N_AppRate", SqlDbType.Decimal, 18, 0)
        Dim prmGrassCropCredit As New SqlParameter("@GrassCropCredit", SqlDbType.Decimal, 18, 2)
        Dim prmLastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        ' SqlDbType.Timestamp is SQL Server's rowversion type, and the row's stored value is
        ' passed on unchanged.
        Dim prmUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue


        ' The 8 is the highest index, so the array holds 9 parameters, one per listed item; a new
        ' column needs a parameter here and a larger bound, or the initializer will not compile.
        Dim prmArray() As SqlParameter = New SqlParameter(8) {prmSugarDistrictID, prmDistrictName, _
        prmYieldPotential, prmBaseline_N_AppRate, prmGrassCropCredit, prmLastUpdatedDate, prmUpdateVer, _
        prmMsg, prmReturnValue}

        ' Values are read by column name before the Try, so a missing column throws to the caller
        ' rather than setting m_lastError.
        prmSugarDistrictID.Value = dr("SugarDistrictID")
        prmDistrictName.Value = dr("DistrictName")
        prmYieldPotential.Value = dr("YieldPotential")
        prmBaseline_N_AppRate.Value = dr("Baseline_N_AppRate")
        prmGrassCropCredit.Value = dr("GrassCropCredit")
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        prmUpdateVer.Value = dr("UpdateVer")


        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            ' Any nonzero procedure return code is a failure, and @ErrorMsg, read from the same
            ' parameter object after the call, becomes m_lastError; a return of 0 gives True.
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
    ''' Only the key reaches RD_Ref_SugarDistrict, and success or failure is reported as in
    ''' updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmSugarDistrictID As New SqlParameter("@SugarDistrictID", SqlDbType.Int)
        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue

        Dim prmArray() As SqlParameter = New SqlParameter(2) {prmSugarDistrictID, _
        prmMsg, prmReturnValue}

        prmSugarDistrictID.Value = ID

        Dim SP_Name As String
        SP_Name = "RD_Ref_SugarDistrict"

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

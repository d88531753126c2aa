' Adds, updates and deletes rows of the Ref_Sugar_Potassium_AppRate reference table through stored
' procedures, as a subclass of ReferenceUpdateTable. The constructor stores the table and key
' column names in inherited fields. updateItem maps eleven DataRow columns onto typed parameters
' and calls the add or update procedure; deleteItem passes just the key to the delete procedure.
' Each method uses the inherited connection m_cnn and returns False with a message in m_lastError
' when the call fails.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class Ref_Sugar_Potassium_AppRate
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Sugar_Potassium_AppRate"
        m_IDColumn = "Sugar_Potassium_AppRateID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim SP_Name As String

        ' True selects RA_Ref_Sugar_Potassium_AppRate (add) and False selects
        ' RU_Ref_Sugar_Potassium_AppRate (update), with identical parameters either way.
        If isAdd Then
            SP_Name = "RA_Ref_Sugar_Potassium_AppRate"
        Else
            SP_Name = "RU_Ref_Sugar_Potassium_AppRate"
        End If

        Dim prmSugar_Potassium_AppRateID As New SqlParameter("@Sugar_Potassium_AppRateID", SqlDbType.Int)
        Dim prmSugarDistrictID As New SqlParameter("@SugarDistrictID", SqlDbType.Int)
        Dim prmSugar_CropClassID As New SqlParameter("@Sugar_CropClassID", SqlDbType.Int)
        ' The From and To values for NitricK and ExchK go in as separate decimals with 2 decimal
        ' places, and this code does not check that From is at most To.
        Dim prmNitricK_From As New SqlParameter("@NitricK_From", SqlDbType.Decimal, 18, 2)
        Dim prmNitrick_To As New SqlParameter("@Nitrick_To", SqlDbType.Decimal, 18, 2)
        Dim prmExchK_From As New SqlParameter("@ExchK_From", SqlDbType.Decimal, 18, 2)
        Dim prmExchK_To As New SqlParameter("@ExchK_To", SqlDbType.Decimal, 18, 2)
        Dim prmSoilTypeID As New SqlParameter("@SoilTypeID", SqlDbType.Int)
        Dim prmBase_Rate As New SqlParameter("@Base_Rate", SqlDbType.Decimal, 18, 2)
        Dim prmLastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim prmUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue


        ' The bound 12 gives 13 slots: eleven row values, then @ErrorMsg and the return value; the
        ' bound must change with the list.
        Dim prmArray() As SqlParameter = New SqlParameter(12) {prmSugar_Potassium_AppRateID, prmSugarDistrictID, _
        prmSugar_CropClassID, prmNitricK_From, prmNitrick_To, prmExchK_From, prmExchK_To, prmSoilTypeID, prmBase_Rate, prmLastUpdatedDate, prmUpdateVer, _
        prmMsg, prmReturnValue}

        ' The column reads happen before the Try, so a missing column in dr raises to the caller
        ' and never reaches m_lastError.
        prmSugar_Potassium_AppRateID.Value = dr("Sugar_Potassium_AppRateID")
        prmSugarDistrictID.Value = dr("SugarDistrictID")
        prmSugar_CropClassID.Value = dr("Sugar_CropClassID")
        prmNitricK_From.Value = dr("NitricK_From")
        prmNitrick_To.Value = dr("Nitrick_To")
        prmExchK_From.Value = dr("ExchK_From")
        prmExchK_To.Value = dr("ExchK_To")
        prmSoilTypeID.Value = dr("SoilTypeID")
        prmBase_Rate.Value = dr("Base_Rate")
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        prmUpdateVer.Value = dr("UpdateVer")


        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            ' A return code other than 0 marks a failure, and the procedure's @ErrorMsg output is
            ' kept in m_lastError.
            If prmReturnValue.Value <> 0 Then
                m_lastError = prmMsg.Value
                Return False
            End If
        Catch excep As Exception
            ' For example, an exception with message X during an update stores "Error executing
            ' Stored Procedure 'RU_Ref_Sugar_Potassium_AppRate' - X".
            m_lastError = "Error executing Stored Procedure '" & SP_Name & "' - " & excep.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmSugar_Potassium_AppRateID As New SqlParameter("@Sugar_Potassium_AppRateID", SqlDbType.Int)
        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue

        Dim prmArray() As SqlParameter = New SqlParameter(2) {prmSugar_Potassium_AppRateID, _
        prmMsg, prmReturnValue}

        prmSugar_Potassium_AppRateID.Value = ID

        Dim SP_Name As String
        SP_Name = "RD_Ref_Sugar_Potassium_AppRate"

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

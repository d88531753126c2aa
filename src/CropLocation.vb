' Saves and deletes CropLocation records through stored procedures on the inherited connection
' m_cnn. A record ties CropID, LocationID and EnterpriseID together with five decimal values:
' potential yield intercept and slope, protein-to-N conversion, default yield and default protein.
' updateItem copies all of them plus UpdateVer from one DataRow and uses isAdd to pick the add or
' update procedure. deleteItem sends only the key. Both methods return False on a nonzero
' procedure return value or a caught exception, leaving the reason in m_lastError.
Imports System.Data.SqlClient

Public Class CropLocation
    Inherits ReferenceUpdateTable

    Public Sub New()
        ' Table and key-column names for this table, stored in inherited fields.
        m_tableName = "CropLocation"
        m_IDColumn = "CropLocationID"
    End Sub

    ' Insert or update a record using the passed row
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        ' Each of the ten columns read below must exist in the row. The reads sit before the Try,
        ' so a missing column throws to the caller rather than setting m_lastError.
        Dim IDParam As New SqlParameter("@CropLocationID", SqlDbType.Int)
        Dim CropIDParam As New SqlParameter("@CropID", SqlDbType.Int)
        Dim LocationIDParam As New SqlParameter("@LocationID", SqlDbType.Int)
        Dim EnterpriseIDParam As New SqlParameter("@EnterpriseID", SqlDbType.Int)
        Dim PotentialYieldInterceptParam As New SqlParameter("@PotentialYieldIntercept", SqlDbType.Decimal, 18, 2)
        Dim PotentialYieldSlopeParam As New SqlParameter("@PotentialYieldSlope", SqlDbType.Decimal, 18, 2)
        Dim ProteinToNConversionParam As New SqlParameter("@ProteinToNConversion", SqlDbType.Decimal, 18, 2)
        Dim DefaultYieldParam As New SqlParameter("@DefaultYield", SqlDbType.Decimal, 18, 2)
        Dim DefaultProteinParam As New SqlParameter("@DefaultProtein", SqlDbType.Decimal, 18, 2)
        Dim updateVerParam As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' Both are set by the procedure and read only after ExecuteNonQuery returns.
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, CropIDParam, LocationIDParam, EnterpriseIDParam, PotentialYieldInterceptParam, PotentialYieldSlopeParam, ProteinToNConversionParam, DefaultYieldParam, DefaultProteinParam, updateVerParam, errorMsgParam, retValParam}

        IDParam.Value = dr("CropLocationID")
        CropIDParam.Value = dr("CropID")
        LocationIDParam.Value = dr("LocationID")
        EnterpriseIDParam.Value = dr("EnterpriseID")
        ' The five decimal values are copied from the row as they are, with no rounding or range
        ' check here. A DBNull in any of them is sent as SQL NULL.
        PotentialYieldInterceptParam.Value = dr("PotentialYieldIntercept")
        PotentialYieldSlopeParam.Value = dr("PotentialYieldSlope")
        ProteinToNConversionParam.Value = dr("ProteinToNConversion")
        DefaultYieldParam.Value = dr("DefaultYield")
        DefaultProteinParam.Value = dr("DefaultProtein")
        ' UpdateVer goes to both the add and the update procedure unchanged.
        updateVerParam.Value = dr("UpdateVer")

        Dim procName As String
        ' isAdd only selects the procedure name; all twelve parameters are sent in either case.
        If (isAdd) Then
            procName = "RA_CropLocation"
        Else
            procName = "RU_CropLocation"
        End If

        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                ' A nonzero return value means the procedure refused the change without an
                ' exception, and its @ErrorMsg text becomes the reported error.
                m_lastError = CType(errorMsgParam.Value, String)
                Return False
            End If
            ' Everything successful
            Return True
        Catch ex As Exception
            ' Exceptions from execution are caught and turned into False, with the procedure name
            ' put in front of the message.
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try
    End Function

    ' Delete a record
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Only the key is needed to delete; ID is an Object and is assigned exactly as given.
        Dim IDParam As New SqlParameter("@CropLocationID", SqlDbType.Int)

        Dim errorMsgParam As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retValParam As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        errorMsgParam.Direction = ParameterDirection.Output
        retValParam.Direction = ParameterDirection.ReturnValue
        Dim parameters() As SqlParameter = {IDParam, errorMsgParam, retValParam}

        IDParam.Value = ID

        Dim procName As String = "RD_CropLocation"
        Try
            ' Execute the stored procedure
            Dim n As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, parameters)

            ' Check the return value for an error
            If retValParam.Value <> 0 Then
                ' The delete procedure reports refusal the same way as add and update, through a
                ' nonzero return value and @ErrorMsg.
                m_lastError = CType(errorMsgParam.Value, String)
                Return False
            End If
            ' Everything successful
            Return True
        Catch ex As Exception
            ' The caller sees only False here and must read m_lastError for the cause.
            m_lastError = "Error executing Stored Procedure '" & procName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

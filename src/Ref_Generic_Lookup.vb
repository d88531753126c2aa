' Saves and deletes rows keyed by Generic_LookupID through stored procedures on the inherited
' connection m_cnn. updateItem sends three ID columns (EnterpriseID, CropID, AnalyteID), the three
' decimal values Desired, Low and High, the key and UpdateVer, choosing the add or the update
' procedure. deleteItem sends only the key. Each method returns True on success, or False with the
' reason stored in m_lastError when the procedure returns nonzero or an exception is thrown.
Imports System.Data.SqlClient

Public Class Ref_Generic_Lookup
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Generic_Lookup"
        ' The key column recorded here matches the @Generic_LookupID parameter used by both
        ' methods.
        m_IDColumn = "Generic_LookupID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String

        ' Add and update send the same ten parameters; isAdd changes nothing but the procedure
        ' called.
        If isAdd = True Then
            spName = "RA_Ref_Generic_Lookup"
        Else
            spName = "RU_Ref_Generic_Lookup"
        End If

        Dim pGeneric_LookupID As New SqlParameter("@Generic_LookupID", SqlDbType.Int)
		Dim pEnterpriseID As New SqlParameter("@EnterpriseID", SqlDbType.Int)
		Dim pCropID As New SqlParameter("@CropID", SqlDbType.Int)
		Dim pAnalyteID As New SqlParameter("@AnalyteID", SqlDbType.Int)
		' The three Decimal parameters get no precision or scale here, so the values pass through
		' as they are held in the row.
		Dim pDesired As New SqlParameter("@Desired", SqlDbType.Decimal)
		Dim pLow As New SqlParameter("@Low", SqlDbType.Decimal)
		Dim pHigh As New SqlParameter("@High", SqlDbType.Decimal)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue

        ' The array stores references to the parameter objects, so the assignments that follow are
        ' what the call sends.
        Dim p() As SqlParameter = {pGeneric_LookupID, pEnterpriseID, pCropID, pAnalyteID, pDesired, pLow, pHigh, pUpdateVer, pErrorMsg, pRV}
        ' All eight lookups run before the Try; a missing column throws out of updateItem instead
        ' of setting m_lastError.
        pGeneric_LookupID.Value = dr.Item("Generic_LookupID")
		pEnterpriseID.Value = dr.Item("EnterpriseID")
		pCropID.Value = dr.Item("CropID")
		pAnalyteID.Value = dr.Item("AnalyteID")
		pDesired.Value = dr.Item("Desired")
		pLow.Value = dr.Item("Low")
		pHigh.Value = dr.Item("High")
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            ' A procedure that returns nonzero supplies its own reason in @ErrorMsg, which becomes
            ' m_lastError, and the method returns False.
            If pRV.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch exp As Exception
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & exp.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pGeneric_LookupID As New SqlParameter("@Generic_LookupID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue
        Dim p() As SqlParameter = {pGeneric_LookupID, pErrorMsg, pRV}
        ' The Object ID is converted to Int at execution inside the Try, so a bad value is
        ' reported through m_lastError.
        pGeneric_LookupID.Value = ID

        Dim spName As String = "RD_Ref_Generic_Lookup"
        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            If pRV.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch exp As Exception
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & exp.Message
            Return False
        End Try
    End Function

End Class

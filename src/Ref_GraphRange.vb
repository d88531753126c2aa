' Writes rows keyed by GraphRangeID through stored procedures on the inherited connection m_cnn.
' updateItem sends the key, three VarChar(50) text columns (Description, SoilHealthDescription,
' NutrientDescription) and UpdateVer from a DataRow, calling the add procedure when isAdd is True
' and the update procedure otherwise. deleteItem sends only the key to the delete procedure.
' Failure in either method returns False and sets m_lastError from the procedure's @ErrorMsg or
' from a caught exception.
Imports System.Data.SqlClient

Public Class Ref_GraphRange
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_GraphRange"
        ' Inherited fields record the table name and the key column used for deletion.
        m_IDColumn = "GraphRangeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String

        ' The parameter set does not depend on isAdd, so an added row must also have GraphRangeID
        ' and UpdateVer columns.
        If isAdd = True Then
            spName = "RA_Ref_GraphRange"
        Else
            spName = "RU_Ref_GraphRange"
        End If

        Dim pGraphRangeID As New SqlParameter("@GraphRangeID", SqlDbType.Int)
		Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
		Dim pSoilHealthDescription As New SqlParameter("@SoilHealthDescription", SqlDbType.VarChar, 50)
		Dim pNutrientDescription As New SqlParameter("@NutrientDescription", SqlDbType.VarChar, 50)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue

        ' Because these parameter objects are referenced from the array, the values assigned below
        ' reach the command.
        Dim p() As SqlParameter = {pGraphRangeID, pDescription, pSoilHealthDescription, pNutrientDescription, pUpdateVer, pErrorMsg, pRV}
        ' These reads are outside the Try, so a row missing any of the five columns raises an
        ' exception to the caller.
        pGraphRangeID.Value = dr.Item("GraphRangeID")
		pDescription.Value = dr.Item("Description")
		pSoilHealthDescription.Value = dr.Item("SoilHealthDescription")
		pNutrientDescription.Value = dr.Item("NutrientDescription")
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            ' Success needs a zero return value; otherwise m_lastError holds the @ErrorMsg text
            ' and the result is False.
            If pRV.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch exp As Exception
            ' An exception, for example a lost connection during ExecuteNonQuery, is turned into a
            ' message naming the procedure.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & exp.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pGraphRangeID As New SqlParameter("@GraphRangeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue
        Dim p() As SqlParameter = {pGraphRangeID, pErrorMsg, pRV}
        ' ID is sent as given and converted to Int only when the command executes, inside the Try.
        pGraphRangeID.Value = ID

        Dim spName As String = "RD_Ref_GraphRange"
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

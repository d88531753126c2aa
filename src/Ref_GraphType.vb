' Adds, updates and removes rows of a table keyed by GraphTypeID by calling RA_, RU_ and RD_
' stored procedures on the inherited connection m_cnn. updateItem maps the key, Description and
' UpdateVer from a DataRow, and deleteItem sends the key only. Both methods return False on
' failure and leave the cause in m_lastError, taken from @ErrorMsg when the procedure returns
' nonzero or built from the message of a caught exception.
Imports System.Data.SqlClient

Public Class Ref_GraphType
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_GraphType"
        ' The key column set here is the one both methods send as @GraphTypeID.
        m_IDColumn = "GraphTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String

        ' isAdd only selects the procedure; add and update send the same parameters.
        If isAdd = True Then
            spName = "RA_Ref_GraphType"
        Else
            spName = "RU_Ref_GraphType"
        End If

        Dim pGraphTypeID As New SqlParameter("@GraphTypeID", SqlDbType.Int)
		Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue

        ' The array holds the parameter objects themselves, so setting their values after this
        ' line still counts.
        Dim p() As SqlParameter = {pGraphTypeID, pDescription, pUpdateVer, pErrorMsg, pRV}
        ' Missing row columns throw here, before the Try, and bypass m_lastError.
        pGraphTypeID.Value = dr.Item("GraphTypeID")
		pDescription.Value = dr.Item("Description")
        pUpdateVer.Value = dr.Item("UpdateVer")

        Dim rows As Integer

        Try
            rows = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, p)
            ' The return value is checked before success is reported; a nonzero value copies
            ' @ErrorMsg into m_lastError.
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
        Dim pGraphTypeID As New SqlParameter("@GraphTypeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRV As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRV.Direction = ParameterDirection.ReturnValue
        Dim p() As SqlParameter = {pGraphTypeID, pErrorMsg, pRV}
        ' An ID that cannot be converted to Int fails during execution and is caught into
        ' m_lastError.
        pGraphTypeID.Value = ID

        Dim spName As String = "RD_Ref_GraphType"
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

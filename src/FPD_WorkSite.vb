' Saves FPD_WorkSite rows through stored procedures: RA_FPD_WorkSite adds a row, RU_FPD_WorkSite
' updates one and RD_FPD_WorkSite deletes one. Each call builds new parameters and runs them on
' the inherited connection m_cnn. The result is returned as a Boolean, and on failure the reason
' is left in the inherited m_lastError.
Imports System
Imports System.Data
Imports System.Data.SqlClient


Public Class FPD_WorkSite
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "FPD_WorkSite"
        m_IDColumn = "FPDWorkSiteID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim spName As String
        ' Add and update take the same parameter list, so isAdd only picks which procedure name
        ' runs.
        If isAdd Then
            spName = "RA_FPD_WorkSite"
        Else
            spName = "RU_FPD_WorkSite"
        End If
        Dim pFPDWorkSiteID As SqlParameter = New SqlParameter("@FPDWorkSiteID", SqlDbType.Int)
        Dim pEnterpriseID As SqlParameter = New SqlParameter("@EnterpriseID", SqlDbType.Int)
        ' WorkSiteName is sent as VarChar(50), so values are sized to at most 50 characters.
        Dim pWorkSiteName As SqlParameter = New SqlParameter("@WorkSiteName", SqlDbType.VarChar, 50)
        Dim pActive As SqlParameter = New SqlParameter("@Active", SqlDbType.Bit)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        ' A VB array bound is the top index, so (6) means seven slots. The count in the braces
        ' must match the bound, or the initializer will not compile.
        Dim args As SqlParameter() = New SqlParameter(6) {pFPDWorkSiteID, pEnterpriseID, pWorkSiteName, pActive, pUpdateVer, pErrorMsg, pRet}

        ' The row is read before the Try, so a missing column in dr throws straight to the caller
        ' instead of setting m_lastError.
        pFPDWorkSiteID.Value = dr.Item("FPDWorkSiteID")
        pEnterpriseID.Value = dr.Item("EnterpriseID")
        pWorkSiteName.Value = dr.Item("WorkSiteName")
        pActive.Value = dr.Item("Active")
        pUpdateVer.Value = dr.Item("UpdateVer")


        Dim rowsAffected As Integer

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, args)
            ' A nonzero return value is the procedure's own failure signal. Its @ErrorMsg output
            ' then becomes m_lastError.
            If (pRet.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            ' For example: "Error executing Stored Procedure 'RU_FPD_WorkSite' - " followed by the
            ' exception text.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim pFPDWorkSiteID As SqlParameter = New SqlParameter("@FPDWorkSiteID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        Dim args As SqlParameter() = New SqlParameter(2) {pFPDWorkSiteID, pErrorMsg, pRet}

        pFPDWorkSiteID.Value = ID

        Dim spName As String = "RD_FPD_WorkSite"

        Dim rowsAffected As Integer

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, args)
            If (pRet.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

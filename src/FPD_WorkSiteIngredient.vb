' Saves FPD_WorkSiteIngredient rows, each of which pairs a work-site ID with an ingredient ID. The
' procedure prefixes pick the action: RA_ adds, RU_ updates and RD_ deletes. Each method builds
' its own parameters, runs them on the inherited connection m_cnn, and returns True only when no
' exception is thrown and the procedure returns zero. Otherwise it stores a message in the
' inherited m_lastError, which callers should read only after a False result.
Imports System
Imports System.Data
Imports System.Data.SqlClient


Public Class FPD_WorkSiteIngredient
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "FPD_WorkSiteIngredient"
        m_IDColumn = "FPDWorkSiteIngredientID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim spName As String
        ' Adding and updating send the same fields, so only the procedure name depends on isAdd.
        If isAdd Then
            spName = "RA_FPD_WorkSiteIngredient"
        Else
            spName = "RU_FPD_WorkSiteIngredient"
        End If
        Dim pFPDWorkSiteIngredientID As SqlParameter = New SqlParameter("@FPDWorkSiteIngredientID", SqlDbType.Int)
        Dim pFPDWorkSiteID As SqlParameter = New SqlParameter("@FPDWorkSiteID", SqlDbType.Int)
        Dim pFPDIngredientID As SqlParameter = New SqlParameter("@FPDIngredientID", SqlDbType.Int)
        ' UpdateVer is a Timestamp (rowversion) value, passed unchanged from the row.
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        ' Bound 5 holds six parameters. Changing the list means changing the bound as well.
        Dim args As SqlParameter() = New SqlParameter(5) {pFPDWorkSiteIngredientID, pFPDWorkSiteID, pFPDIngredientID, pUpdateVer, pErrorMsg, pRet}

        ' Column lookups run outside the Try, so a column missing from dr raises an exception to
        ' the caller. DBNull values are sent as SQL NULL.
        pFPDWorkSiteIngredientID.Value = dr.Item("FPDWorkSiteIngredientID")
        pFPDWorkSiteID.Value = dr.Item("FPDWorkSiteID")
        pFPDIngredientID.Value = dr.Item("FPDIngredientID")
        pUpdateVer.Value = dr.Item("UpdateVer")


        Dim rowsAffected As Integer

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, args)
            ' The procedure reports its own failures with a nonzero return code and text in
            ' @ErrorMsg. Zero counts as success.
            If (pRet.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Exceptions thrown during the call, such as connection or SQL errors, are recorded
            ' with the procedure name in front of the exception message.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim pFPDWorkSiteIngredientID As SqlParameter = New SqlParameter("@FPDWorkSiteIngredientID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        Dim args As SqlParameter() = New SqlParameter(2) {pFPDWorkSiteIngredientID, pErrorMsg, pRet}

        pFPDWorkSiteIngredientID.Value = ID

        Dim spName As String = "RD_FPD_WorkSiteIngredient"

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

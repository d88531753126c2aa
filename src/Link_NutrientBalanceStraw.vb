' Saves Link_NutrientBalanceStraw rows, which carry their own key plus a Link_NutrientBalanceID, a
' species name and fourteen Float nutrient columns. The procedure prefixes pick the action: RA_
' adds, RU_ updates and RD_ deletes. Each method fills newly built SqlParameters and runs the
' procedure on the inherited connection m_cnn. It returns True only when no exception is thrown
' and the return value is zero. On a False result, the inherited m_lastError holds either the
' procedure's @ErrorMsg or the exception text.
Imports System
Imports System.Data
Imports System.Data.SqlClient


Public Class Link_NutrientBalanceStraw
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Link_NutrientBalanceStraw"
        m_IDColumn = "Link_NutrientBalanceStrawID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim spName As String
        ' The add and update procedures share one parameter list, so isAdd only decides the
        ' procedure name.
        If isAdd Then
            spName = "RA_Link_NutrientBalanceStraw"
        Else
            spName = "RU_Link_NutrientBalanceStraw"
        End If
        Dim pLink_NutrientBalanceStrawID As SqlParameter = New SqlParameter("@Link_NutrientBalanceStrawID", SqlDbType.Int)
        ' The row's Link_NutrientBalanceID is sent alongside this table's own key. Unlike
        ' Link_NutrientBalance, no Active value is sent.
        Dim pLink_NutrientBalanceID As SqlParameter = New SqlParameter("@Link_NutrientBalanceID", SqlDbType.Int)
        Dim pSpecies As SqlParameter = New SqlParameter("@Species", SqlDbType.VarChar, 50)
        ' The fourteen nutrient values are SQL Floats (.NET Double), copied one by one from row
        ' columns with matching names.
        Dim pN As SqlParameter = New SqlParameter("@N", SqlDbType.Float)
        Dim pP As SqlParameter = New SqlParameter("@P", SqlDbType.Float)
        Dim pK As SqlParameter = New SqlParameter("@K", SqlDbType.Float)
        Dim pS As SqlParameter = New SqlParameter("@S", SqlDbType.Float)
        Dim pCa As SqlParameter = New SqlParameter("@Ca", SqlDbType.Float)
        Dim pMg As SqlParameter = New SqlParameter("@Mg", SqlDbType.Float)
        Dim pNa As SqlParameter = New SqlParameter("@Na", SqlDbType.Float)
        Dim pCu As SqlParameter = New SqlParameter("@Cu", SqlDbType.Float)
        Dim pZn As SqlParameter = New SqlParameter("@Zn", SqlDbType.Float)
        Dim pMn As SqlParameter = New SqlParameter("@Mn", SqlDbType.Float)
        Dim pFe As SqlParameter = New SqlParameter("@Fe", SqlDbType.Float)
        Dim pB As SqlParameter = New SqlParameter("@B", SqlDbType.Float)
        Dim pCl As SqlParameter = New SqlParameter("@Cl", SqlDbType.Float)
        Dim pMo As SqlParameter = New SqlParameter("@Mo", SqlDbType.Float)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        ' Bound 19 gives twenty slots: two IDs, Species, fourteen nutrients, UpdateVer, @ErrorMsg
        ' and the return value. The bound, this list and the declarations above must change
        ' together, or the initializer will not compile.
        Dim args As SqlParameter() = New SqlParameter(19) {pLink_NutrientBalanceStrawID, pLink_NutrientBalanceID, pSpecies, pN, pP, pK, pS, pCa, pMg, pNa, pCu, pZn, pMn, pFe, pB, pCl, pMo, pUpdateVer, pErrorMsg, pRet}

        ' Column reads happen outside the Try, so a missing column throws to the caller and leaves
        ' m_lastError unchanged. DBNull values become SQL NULL.
        pLink_NutrientBalanceStrawID.Value = dr.Item("Link_NutrientBalanceStrawID")
        pLink_NutrientBalanceID.Value = dr.Item("Link_NutrientBalanceID")
        pSpecies.Value = dr.Item("Species")
        pN.Value = dr.Item("N")
        pP.Value = dr.Item("P")
        pK.Value = dr.Item("K")
        pS.Value = dr.Item("S")
        pCa.Value = dr.Item("Ca")
        pMg.Value = dr.Item("Mg")
        pNa.Value = dr.Item("Na")
        pCu.Value = dr.Item("Cu")
        pZn.Value = dr.Item("Zn")
        pMn.Value = dr.Item("Mn")
        pFe.Value = dr.Item("Fe")
        pB.Value = dr.Item("B")
        pCl.Value = dr.Item("Cl")
        pMo.Value = dr.Item("Mo")
        ' UpdateVer is a Timestamp (rowversion) value, passed unchanged from the row.
        pUpdateVer.Value = dr.Item("UpdateVer")


        Dim rowsAffected As Integer

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, args)
            ' A nonzero return code means the procedure refused the change. Its @ErrorMsg output
            ' becomes m_lastError.
            If (pRet.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Connection or SQL exceptions are caught and recorded with the procedure name in
            ' front, so callers always get False rather than an exception from the call itself.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim pLink_NutrientBalanceStrawID As SqlParameter = New SqlParameter("@Link_NutrientBalanceStrawID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        Dim args As SqlParameter() = New SqlParameter(2) {pLink_NutrientBalanceStrawID, pErrorMsg, pRet}

        pLink_NutrientBalanceStrawID.Value = ID

        Dim spName As String = "RD_Link_NutrientBalanceStraw"

        Dim rowsAffected As Integer

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, args)
            ' Zero means success whatever the row count. Any other return value is treated as
            ' failure, with @ErrorMsg copied to m_lastError.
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

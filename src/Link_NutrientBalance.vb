' Saves Link_NutrientBalance rows, each holding a species name, fourteen Float nutrient columns
' and an Active flag. Adds go through RA_Link_NutrientBalance, updates through
' RU_Link_NutrientBalance and deletes through RD_Link_NutrientBalance. Each method copies the
' inputs into newly built SqlParameters and runs the procedure on the inherited connection m_cnn.
' It returns True only when the call succeeds and the return value is zero; in every other case it
' returns False and sets the inherited m_lastError.
Imports System
Imports System.Data
Imports System.Data.SqlClient


Public Class Link_NutrientBalance
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Link_NutrientBalance"
        m_IDColumn = "Link_NutrientBalanceID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim spName As String
        ' Add and update send an identical parameter list, so isAdd only chooses the procedure
        ' name.
        If isAdd Then
            spName = "RA_Link_NutrientBalance"
        Else
            spName = "RU_Link_NutrientBalance"
        End If
        Dim pLink_NutrientBalanceID As SqlParameter = New SqlParameter("@Link_NutrientBalanceID", SqlDbType.Int)
        ' Species is sent as VarChar(50), so values are sized to at most 50 characters.
        Dim pSpecies As SqlParameter = New SqlParameter("@Species", SqlDbType.VarChar, 50)
        ' The fourteen nutrient values (N through Mo) are each a SQL Float, which is a .NET
        ' Double. Each one is copied from the row column of the same name.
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
        Dim pActive As SqlParameter = New SqlParameter("@Active", SqlDbType.Bit)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        ' The bound 19 means twenty parameters: the ID, Species, fourteen nutrients, Active,
        ' UpdateVer, @ErrorMsg and the return value. Adding or removing a nutrient means changing
        ' the declaration, this list, the bound and the row copy below together.
        Dim args As SqlParameter() = New SqlParameter(19) {pLink_NutrientBalanceID, pSpecies, pN, pP, pK, pS, pCa, pMg, pNa, pCu, pZn, pMn, pFe, pB, pCl, pMo, pActive, pUpdateVer, pErrorMsg, pRet}

        ' These reads happen before the Try, so a misspelled or missing column throws to the
        ' caller rather than setting m_lastError. DBNull values pass through as SQL NULL.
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
        pActive.Value = dr.Item("Active")
        ' UpdateVer is a Timestamp (rowversion) value, passed unchanged from the row.
        pUpdateVer.Value = dr.Item("UpdateVer")


        Dim rowsAffected As Integer

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, args)
            ' A nonzero return code is how the procedure signals failure. Its @ErrorMsg text
            ' becomes m_lastError.
            If (pRet.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            ' For example: "Error executing Stored Procedure 'RA_Link_NutrientBalance' - "
            ' followed by the exception message.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim pLink_NutrientBalanceID As SqlParameter = New SqlParameter("@Link_NutrientBalanceID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRet As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRet.Direction = ParameterDirection.ReturnValue

        Dim args As SqlParameter() = New SqlParameter(2) {pLink_NutrientBalanceID, pErrorMsg, pRet}

        pLink_NutrientBalanceID.Value = ID

        Dim spName As String = "RD_Link_NutrientBalance"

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

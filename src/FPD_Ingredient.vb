Public Class FPD_Ingredient
    Inherits ReferenceUpdateTable

    Sub New()
        m_tableName = "FPD_Ingredient"
        m_IDColumn = "FPDIngredientID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        Dim o_fpdingredientid As New SqlClient.SqlParameter("@FPDIngredientID", SqlDbType.Int)
        Dim o_enterpriseid As New SqlClient.SqlParameter("@EnterpriseID", SqlDbType.Int)
        Dim o_ingredientname As New SqlClient.SqlParameter("@IngredientName", SqlDbType.VarChar, 50)
        ' IngredientInfo uses the Text type with no size, so long descriptions are not cut by the
        ' parameter, unlike the sized VarChar fields.
        Dim o_ingredientinfo As New SqlClient.SqlParameter("@IngredientInfo", SqlDbType.Text)
        ' ProductNumber allows 12 characters and FPDStatusID allows 5; longer input parameter
        ' values are truncated to those sizes rather than rejected.
        Dim o_productnumber As New SqlClient.SqlParameter("@ProductNumber", SqlDbType.VarChar, 12)
        Dim o_fpdstatusid As New SqlClient.SqlParameter("@FPDStatusID", SqlDbType.VarChar, 5)
        ' The two Bit parameters take the row's Boolean cells; DBNull in either one is sent as
        ' NULL, not False.
        Dim o_customingredient As New SqlClient.SqlParameter("@CustomIngredient", SqlDbType.Bit)
        Dim o_traceelement As New SqlClient.SqlParameter("@TraceElement", SqlDbType.Bit)
        Dim o_defaulttableid As New SqlClient.SqlParameter("@DefaultTableID", SqlDbType.Int)
        Dim o_updatever As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        ' The parameters are matched to the procedure by name, so inserting a new field means
        ' adding it here and giving it a value below, with a name that matches the procedure.
        Dim oParams() As SqlClient.SqlParameter = {o_fpdingredientid, o_enterpriseid, o_ingredientname, o_ingredientinfo, o_productnumber, o_fpdstatusid, o_customingredient, o_traceelement, o_defaulttableid, o_updatever, o_errormsg, o_returnvalue}

        Dim sp As String
        If isAdd Then
            sp = "RA_FPD_Ingredient"
        Else
            sp = "RU_FPD_Ingredient"
        End If

        ' All ten reads happen before the Try, so a row missing any of these columns throws out of
        ' updateItem instead of returning False.
        o_fpdingredientid.Value = dr.Item("FPDIngredientID")
        o_enterpriseid.Value = dr.Item("EnterpriseID")
        o_ingredientname.Value = dr.Item("IngredientName")
        o_ingredientinfo.Value = dr.Item("IngredientInfo")
        o_productnumber.Value = dr.Item("ProductNumber")
        o_fpdstatusid.Value = dr.Item("FPDStatusID")
        o_customingredient.Value = dr.Item("CustomIngredient")
        o_traceelement.Value = dr.Item("TraceElement")
        o_defaulttableid.Value = dr.Item("DefaultTableID")
        o_updatever.Value = dr.Item("UpdateVer")

        Try
            Dim iRec = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, oParams)

            ' A return code of 0 means success; any other value, positive or negative, returns
            ' False with the procedure's message.
            If o_returnvalue.Value <> 0 Then
                m_lastError = o_errormsg.Value
                Return False
            End If

            Return True

        Catch ex As Exception
            ' Example: if the connection is closed, the caller sees False, and m_lastError starts
            ' with "Error executing Stored Procedure 'RA_FPD_Ingredient' - " for an add.
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim o_fpdingredientid As New SqlClient.SqlParameter("@FPDIngredientID", SqlDbType.Int)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpdingredientid, o_errormsg, o_returnvalue}

        Dim sp As String

        sp = "RD_FPD_Ingredient"

        ' The key is passed through as an Object; it is converted to int only when the command
        ' executes, inside the Try.
        o_fpdingredientid.Value = ID


        Try
            Dim iRec = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, oParams)

            If o_returnvalue.Value <> 0 Then
                m_lastError = o_errormsg.Value
                Return False
            End If

            Return True

        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try

    End Function
End Class

''' <summary>
''' Stores links between an ingredient and an application type, each link with its own key, through
''' stored procedures. updateItem copies the link key, both foreign keys and UpdateVer from a
''' DataRow and runs the add or update procedure selected by isAdd. deleteItem removes a link by its
''' key. Both share the same outcome rule: False with a message in m_lastError when the procedure
''' returns nonzero or a call throws, and True otherwise.
''' </summary>
Public Class FPD_IngredientApplicationType
    Inherits ReferenceUpdateTable

    Sub New()
        m_tableName = "FPD_IngredientApplicationType"
        m_IDColumn = "FPDIngredientApplicationTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' The link has its own int key, separate from the two ids it joins, and deleteItem uses
        ' only that key.
        Dim o_fpdingredientapplicationtypeid As New SqlClient.SqlParameter("@FPDIngredientApplicationTypeID", SqlDbType.Int)
        Dim o_fpdingredientid As New SqlClient.SqlParameter("@FPDIngredientID", SqlDbType.Int)
        Dim o_fpdapplicationtypeid As New SqlClient.SqlParameter("@FPDApplicationTypeID", SqlDbType.Int)
        Dim o_updatever As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpdingredientapplicationtypeid, o_fpdingredientid, o_fpdapplicationtypeid, o_updatever, o_errormsg, o_returnvalue}

        Dim sp As String
        ' isAdd is the only switch between inserting and updating, and the parameter list is
        ' identical for both procedures.
        If isAdd Then
            sp = "RA_FPD_IngredientApplicationType"
        Else
            sp = "RU_FPD_IngredientApplicationType"
        End If

        ' The column names read here must exist in the row's table. The reads are outside the Try,
        ' so a mismatch throws instead of returning False.
        o_fpdingredientapplicationtypeid.Value = dr.Item("FPDIngredientApplicationTypeID")
        o_fpdingredientid.Value = dr.Item("FPDIngredientID")
        o_fpdapplicationtypeid.Value = dr.Item("FPDApplicationTypeID")
        o_updatever.Value = dr.Item("UpdateVer")

        Try
            ' ExecuteNonQuery fills the output and return-value parameters after the call
            ' completes, which is why they are read only after this line.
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

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim o_fpdingredientapplicationtypeid As New SqlClient.SqlParameter("@FPDIngredientApplicationTypeID", SqlDbType.Int)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpdingredientapplicationtypeid, o_errormsg, o_returnvalue}

        Dim sp As String

        sp = "RD_FPD_IngredientApplicationType"

        ' The delete sends just the link key, so which ingredient or application type the link
        ' joined does not affect which row is targeted.
        o_fpdingredientapplicationtypeid.Value = ID


        Try
            Dim iRec = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, oParams)

            If o_returnvalue.Value <> 0 Then
                m_lastError = o_errormsg.Value
                Return False
            End If

            Return True

        Catch ex As Exception
            ' The stored message names the procedure, for example "Error executing Stored
            ' Procedure 'RD_FPD_IngredientApplicationType' - " followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try

    End Function
End Class

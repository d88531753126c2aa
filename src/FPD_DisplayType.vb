''' <summary>
''' Maintains display-type rows whose key is a short text code rather than a number, by calling add,
''' update and delete stored procedures. updateItem reads the code, the name and UpdateVer from a
''' DataRow, and deleteItem takes the code alone. Both methods execute on m_cnn through SqlHelper
''' and report a nonzero procedure return code or an exception as False, with the text kept in
''' m_lastError.
''' </summary>
Public Class FPD_DisplayType
    Inherits ReferenceUpdateTable

    Sub New()
        m_tableName = "FPD_DisplayType"
        m_IDColumn = "FPDDisplayTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' The key is VarChar(5), and a sized input parameter truncates longer text, so a code such
        ' as "ABCDEF" would be sent as "ABCDE".
        Dim o_fpddisplaytypeid As New SqlClient.SqlParameter("@FPDDisplayTypeID", SqlDbType.VarChar, 5)
        ' DisplayTypeName is capped at 50 characters by the same sizing rule.
        Dim o_displaytypename As New SqlClient.SqlParameter("@DisplayTypeName", SqlDbType.VarChar, 50)
        Dim o_updatever As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpddisplaytypeid, o_displaytypename, o_updatever, o_errormsg, o_returnvalue}

        Dim sp As String
        If isAdd Then
            sp = "RA_FPD_DisplayType"
        Else
            sp = "RU_FPD_DisplayType"
        End If

        ' The values are read outside the Try, so an absent column throws to the caller rather
        ' than setting m_lastError.
        o_fpddisplaytypeid.Value = dr.Item("FPDDisplayTypeID")
        o_displaytypename.Value = dr.Item("DisplayTypeName")
        o_updatever.Value = dr.Item("UpdateVer")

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

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' The delete key uses the same VarChar(5) shape as in updateItem, so ID is expected to be
        ' the text code and not a number.
        Dim o_fpddisplaytypeid As New SqlClient.SqlParameter("@FPDDisplayTypeID", SqlDbType.VarChar, 5)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpddisplaytypeid, o_errormsg, o_returnvalue}

        Dim sp As String

        sp = "RD_FPD_DisplayType"

        o_fpddisplaytypeid.Value = ID


        Try
            Dim iRec = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, oParams)

            ' @ErrorMsg is declared with size 255, so the procedure's message arrives cut to at
            ' most 255 characters before it is stored.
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

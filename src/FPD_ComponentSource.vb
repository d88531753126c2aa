''' <summary>
''' Adds, updates and deletes rows that pair a component with a source and a list position, using
''' one stored procedure per operation. updateItem maps five DataRow columns onto parameters, picks
''' the add or update procedure from isAdd and runs it on m_cnn. deleteItem needs only the key
''' value. Each method turns a nonzero return code or a thrown exception into False plus a message
''' in m_lastError, and returns True otherwise.
''' </summary>
Public Class FPD_ComponentSource
    Inherits ReferenceUpdateTable

    Sub New()
        m_tableName = "FPD_ComponentSource"
        ' The key column set here, FPDComponentSourceID, is the same column that updateItem reads
        ' for @FPDComponentSourceID.
        m_IDColumn = "FPDComponentSourceID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        Dim o_fpdcomponentsourceid As New SqlClient.SqlParameter("@FPDComponentSourceID", SqlDbType.Int)
        Dim o_fpdcomponentid As New SqlClient.SqlParameter("@FPDComponentID", SqlDbType.Int)
        Dim o_fpdsourceid As New SqlClient.SqlParameter("@FPDSourceID", SqlDbType.Int)
        ' ListOrder travels as a plain int, so whatever position number the row holds is sent
        ' unchanged; no ordering is checked on this side.
        Dim o_listorder As New SqlClient.SqlParameter("@ListOrder", SqlDbType.Int)
        Dim o_updatever As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpdcomponentsourceid, o_fpdcomponentid, o_fpdsourceid, o_listorder, o_updatever, o_errormsg, o_returnvalue}

        Dim sp As String
        ' For example, isAdd = True runs RA_FPD_ComponentSource and isAdd = False runs
        ' RU_FPD_ComponentSource. Both receive the same seven parameters.
        If isAdd Then
            sp = "RA_FPD_ComponentSource"
        Else
            sp = "RU_FPD_ComponentSource"
        End If

        o_fpdcomponentsourceid.Value = dr.Item("FPDComponentSourceID")
        o_fpdcomponentid.Value = dr.Item("FPDComponentID")
        o_fpdsourceid.Value = dr.Item("FPDSourceID")
        o_listorder.Value = dr.Item("ListOrder")
        ' UpdateVer goes out as a Timestamp (rowversion) parameter for both add and update, so the
        ' row must carry that column even for a new row, or DataRow.Item throws before the Try.
        o_updatever.Value = dr.Item("UpdateVer")

        Try
            Dim iRec = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, oParams)

            If o_returnvalue.Value <> 0 Then
                m_lastError = o_errormsg.Value
                Return False
            End If

            Return True

        Catch ex As Exception
            ' Worked case: a timeout while running RU_FPD_ComponentSource leaves "Error executing
            ' Stored Procedure 'RU_FPD_ComponentSource' - " followed by the exception's own
            ' message.
            m_lastError = "Error executing Stored Procedure '" & sp & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim o_fpdcomponentsourceid As New SqlClient.SqlParameter("@FPDComponentSourceID", SqlDbType.Int)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpdcomponentsourceid, o_errormsg, o_returnvalue}

        Dim sp As String

        sp = "RD_FPD_ComponentSource"

        ' ID is typed Object and assigned as is, so it must be convertible to int when the command
        ' runs; a conversion failure surfaces inside the Try as False.
        o_fpdcomponentsourceid.Value = ID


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

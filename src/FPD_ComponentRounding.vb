''' <summary>
''' Saves and removes component-rounding rows by calling stored procedures, one row per call.
''' updateItem copies four columns of a DataRow into SqlClient parameters and runs either the add or
''' the update procedure, depending on isAdd. deleteItem sends only the key to the delete procedure.
''' Both methods run on the inherited connection m_cnn and return a Boolean. On failure they return
''' False and leave a message in the inherited m_lastError.
''' </summary>
Public Class FPD_ComponentRounding
    Inherits ReferenceUpdateTable

    Sub New()
        m_tableName = "FPD_ComponentRounding"
        m_IDColumn = "FPDComponentRoundingID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        Dim o_fpdcomponentroundingid As New SqlClient.SqlParameter("@FPDComponentRoundingID", SqlDbType.Int)
        Dim o_fpdcomponentid As New SqlClient.SqlParameter("@FPDComponentID", SqlDbType.Int)
        ' Real is a single-precision type, so a rounded value with more than about seven
        ' significant digits reaches the procedure with its low digits changed.
        Dim o_componentrounded As New SqlClient.SqlParameter("@ComponentRounded", SqlDbType.Real)
        Dim o_updatever As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        ' SqlClient binds stored-procedure parameters by name, so each name above must match the
        ' procedure's own parameter name; the array order only decides the order in which they are
        ' added.
        Dim oParams() As SqlClient.SqlParameter = {o_fpdcomponentroundingid, o_fpdcomponentid, o_componentrounded, o_updatever, o_errormsg, o_returnvalue}

        Dim sp As String
        If isAdd Then
            sp = "RA_FPD_ComponentRounding"
        Else
            sp = "RU_FPD_ComponentRounding"
        End If

        ' These reads sit outside the Try, so a missing column makes DataRow.Item throw to the
        ' caller instead of returning False. A DBNull cell is passed on as SQL NULL.
        o_fpdcomponentroundingid.Value = dr.Item("FPDComponentRoundingID")
        o_fpdcomponentid.Value = dr.Item("FPDComponentID")
        o_componentrounded.Value = dr.Item("ComponentRounded")
        o_updatever.Value = dr.Item("UpdateVer")

        Try
            Dim iRec = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sp, oParams)

            ' Any nonzero return code counts as failure, and the procedure's @ErrorMsg output
            ' becomes the stored message. m_lastError is written only on failure, so after True it
            ' may still hold an earlier message.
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

        Dim o_fpdcomponentroundingid As New SqlClient.SqlParameter("@FPDComponentRoundingID", SqlDbType.Int)
        Dim o_errormsg As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim o_returnvalue As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        o_errormsg.Direction = ParameterDirection.Output
        o_returnvalue.Direction = ParameterDirection.ReturnValue

        Dim oParams() As SqlClient.SqlParameter = {o_fpdcomponentroundingid, o_errormsg, o_returnvalue}

        Dim sp As String

        sp = "RD_FPD_ComponentRounding"

        o_fpdcomponentroundingid.Value = ID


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

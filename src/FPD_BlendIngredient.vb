' Writes FPD_BlendIngredient rows to the database through stored procedures, as a
' ReferenceUpdateTable subclass whose constructor fills in the inherited table and key-column
' names. updateItem maps one DataRow onto parameters and runs either the add or the update
' procedure, while deleteItem runs the delete procedure for a single key. Both go through the
' inherited connection m_cnn. Each returns True on success, or False with the reason left in the
' inherited m_lastError for the caller to read.
Imports System.Data
Imports System.Data.SqlClient

Public Class FPD_BlendIngredient
    Inherits ReferenceUpdateTable

    Public Sub New()

        m_tableName = "FPD_BlendIngredient"
        m_IDColumn = "FPDBlendIngredientID"

    End Sub

    ''' <summary>
    ''' Add and update send the same parameter set, row ID included, so the row must hold every
    ''' column read below even for a new item.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim FPDBlendIngredientIDParam As SqlParameter = New SqlParameter("@FPDBlendIngredientID", _
                SqlDbType.Int)
        Dim FPDBlendIDParam As SqlParameter = New SqlParameter("@FPDBlendID", _
                SqlDbType.Int)
        Dim FPDIngredientIDParam As SqlParameter = New SqlParameter("@FPDIngredientID", _
                SqlDbType.Int)
        Dim IngredientPercentParam As SqlParameter = New SqlParameter("@IngredientPercent", _
                SqlDbType.Float)
        Dim UpdateVerParam As SqlParameter = New SqlParameter("@UpdateVer", _
                SqlDbType.Timestamp)
        Dim ErrorMsgParam As SqlParameter = New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As SqlParameter = New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ' @ErrorMsg is given a size of 255 because a variable-length output parameter needs one;
        ' RETURN_VALUE receives the procedure's RETURN status.
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDBlendIngredientIDParam, FPDBlendIDParam, FPDIngredientIDParam, _
            IngredientPercentParam, UpdateVerParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        If isAdd Then
            sprocName = "RA_FPD_BlendIngredient"
        Else
            sprocName = "RU_FPD_BlendIngredient"
        End If

        ' These reads sit outside the Try, so a row missing a column throws straight to the caller
        ' rather than landing in m_lastError, and DBNull values reach the procedure as SQL NULL.
        ' IngredientPercent travels as an 8-byte Float, so a value such as 12.5 keeps its
        ' fraction.
        FPDBlendIngredientIDParam.Value = dr("FPDBlendIngredientID")
        FPDBlendIDParam.Value = dr("FPDBlendID")
        FPDIngredientIDParam.Value = dr("FPDIngredientID")
        IngredientPercentParam.Value = dr("IngredientPercent")
        UpdateVerParam.Value = dr("UpdateVer")

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            ' Status 0 means success; any other value is a failure reported by the procedure, and
            ' its text is read back from @ErrorMsg after the call.
            If ReturnParam.Value <> 0 Then
                m_lastError = CStr(ErrorMsgParam.Value)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception

            m_lastError = "Error executing Stored Procedure '" & sprocName _
                & "' - " & ex.Message
            Return False

        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim FPDBlendIngredientIDParam As New SqlParameter("@FPDBlendIngredientID", _
                SqlDbType.Int)
        Dim ErrorMsgParam As New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDBlendIngredientIDParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        FPDBlendIngredientIDParam.Value = ID
        sprocName = "RD_FPD_BlendIngredient"

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            If ReturnParam.Value <> 0 Then
                m_lastError = CType(ErrorMsgParam.Value, String)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception

            m_lastError = "Error executing Stored Procedure '" & sprocName _
                & "' - " & ex.Message
            Return False

        End Try

    End Function

End Class

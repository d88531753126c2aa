' Writes FPD_ComponentAccuracy rows, each tying a component ID and an application-type ID to a
' label accuracy figure, through add, update and delete stored procedures. The constructor sets
' the inherited table and key-column names. updateItem sends a row to the procedure that isAdd
' selects, and deleteItem sends just the key. Outcomes are Booleans, failure text is written to
' the inherited m_lastError, and all calls run on the inherited connection m_cnn.
Imports System.Data
Imports System.Data.SqlClient

Public Class FPD_ComponentAccuracy
    Inherits ReferenceUpdateTable

    Public Sub New()

        m_tableName = "FPD_ComponentAccuracy"
        m_IDColumn = "FPDComponentAccuracyID"

    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim FPDComponentAccuracyIDParam As SqlParameter = New SqlParameter("@FPDComponentAccuracyID", _
                SqlDbType.Int)
        Dim FPDComponentIDParam As SqlParameter = New SqlParameter("@FPDComponentID", _
                SqlDbType.Int)
        Dim FPDApplicationTypeIDParam As SqlParameter = New SqlParameter("@FPDApplicationTypeID", _
                SqlDbType.Int)
        ' LabelAccuracy is sent as SmallInt, a 16-bit integer, so the row value must lie between
        ' -32768 and 32767; a figure such as 40000 does not fit that range.
        Dim LabelAccuracyParam As SqlParameter = New SqlParameter("@LabelAccuracy", _
                SqlDbType.SmallInt)
        Dim UpdateVerParam As SqlParameter = New SqlParameter("@UpdateVer", _
                SqlDbType.Timestamp)
        Dim ErrorMsgParam As SqlParameter = New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As SqlParameter = New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDComponentAccuracyIDParam, FPDComponentIDParam, FPDApplicationTypeIDParam, _
            LabelAccuracyParam, UpdateVerParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        ' The name is chosen before the Try so that the Catch can quote which procedure failed.
        If isAdd Then
            sprocName = "RA_FPD_ComponentAccuracy"
        Else
            sprocName = "RU_FPD_ComponentAccuracy"
        End If

        ' Values are copied outside the Try, so a missing column throws to the caller, and DBNull
        ' values are sent as SQL NULL.
        FPDComponentAccuracyIDParam.Value = dr("FPDComponentAccuracyID")
        FPDComponentIDParam.Value = dr("FPDComponentID")
        FPDApplicationTypeIDParam.Value = dr("FPDApplicationTypeID")
        LabelAccuracyParam.Value = dr("LabelAccuracy")
        UpdateVerParam.Value = dr("UpdateVer")

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            ' Status 0 is success; any other value makes the method return False with the
            ' procedure's @ErrorMsg text.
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

    ''' <summary>
    ''' Removes one accuracy row by key, passing ID as given. A non-zero status or any exception
    ''' during the call returns False with m_lastError filled in.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim FPDComponentAccuracyIDParam As New SqlParameter("@FPDComponentAccuracyID", _
                SqlDbType.Int)
        Dim ErrorMsgParam As New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDComponentAccuracyIDParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        FPDComponentAccuracyIDParam.Value = ID
        sprocName = "RD_FPD_ComponentAccuracy"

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

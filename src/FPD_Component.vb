' Writes FPD_Component rows through add, update and delete stored procedures, as a
' ReferenceUpdateTable subclass whose constructor fills in the inherited table and key-column
' names. updateItem turns a row's twelve columns into parameters for the add or update procedure
' chosen by isAdd. Those columns run from the key, enterprise and names through label order,
' weighting, three flags and two further IDs to the version. deleteItem needs only the key. Both
' report True or False, leave failure text in the inherited m_lastError and use the inherited
' connection m_cnn.
Imports System.Data
Imports System.Data.SqlClient

Public Class FPD_Component
    Inherits ReferenceUpdateTable

    Public Sub New()

        m_tableName = "FPD_Component"
        m_IDColumn = "FPDComponentID"

    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim FPDComponentIDParam As SqlParameter = New SqlParameter("@FPDComponentID", _
                SqlDbType.Int)
        Dim EnterpriseIDParam As SqlParameter = New SqlParameter("@EnterpriseID", _
                SqlDbType.Int)
        ' Both names are VarChar(50), and SqlClient cuts longer input to that size, so a
        ' 60-character name reaches the procedure as its first 50 characters.
        Dim ComponentNameParam As SqlParameter = New SqlParameter("@ComponentName", _
                SqlDbType.VarChar, 50)
        Dim ComponentShortNameParam As SqlParameter = New SqlParameter("@ComponentShortName", _
                SqlDbType.VarChar, 50)
        Dim LabelOutputOrderParam As SqlParameter = New SqlParameter("@LabelOutputOrder", _
                SqlDbType.Int)
        Dim WeightingParam As SqlParameter = New SqlParameter("@Weighting", _
                SqlDbType.Int)
        ' The three flags are Bit parameters: a Boolean True in the row goes out as 1, False as 0,
        ' and DBNull as NULL.
        Dim IgnoreCompoundAnalysisParam As SqlParameter = New SqlParameter("@IgnoreCompoundAnalysis", _
                SqlDbType.Bit)
        Dim IsPhosphorusParam As SqlParameter = New SqlParameter("@IsPhosphorus", _
                SqlDbType.Bit)
        Dim IsCadmiumParam As SqlParameter = New SqlParameter("@IsCadmium", _
                SqlDbType.Bit)
        Dim ComponentIDParam As SqlParameter = New SqlParameter("@ComponentID", _
                SqlDbType.Int)
        Dim DefaultTableIDParam As SqlParameter = New SqlParameter("@DefaultTableID", _
                SqlDbType.Int)
        Dim UpdateVerParam As SqlParameter = New SqlParameter("@UpdateVer", _
                SqlDbType.Timestamp)
        Dim ErrorMsgParam As SqlParameter = New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As SqlParameter = New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        ' Add and update share this whole list; only @ErrorMsg and RETURN_VALUE are read after the
        ' call, and the rest are inputs.
        Dim sqlParams() As SqlParameter = _
            {FPDComponentIDParam, EnterpriseIDParam, ComponentNameParam, _
            ComponentShortNameParam, LabelOutputOrderParam, WeightingParam, _
            IgnoreCompoundAnalysisParam, IsPhosphorusParam, IsCadmiumParam, _
            ComponentIDParam, DefaultTableIDParam, UpdateVerParam, _
            ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        If isAdd Then
            sprocName = "RA_FPD_Component"
        Else
            sprocName = "RU_FPD_Component"
        End If

        ' Each column is read before the Try, so a row lacking any of these twelve columns throws
        ' to the caller and this method leaves m_lastError unchanged.
        FPDComponentIDParam.Value = dr("FPDComponentID")
        EnterpriseIDParam.Value = dr("EnterpriseID")
        ComponentNameParam.Value = dr("ComponentName")
        ComponentShortNameParam.Value = dr("ComponentShortName")
        LabelOutputOrderParam.Value = dr("LabelOutputOrder")
        WeightingParam.Value = dr("Weighting")
        IgnoreCompoundAnalysisParam.Value = dr("IgnoreCompoundAnalysis")
        IsPhosphorusParam.Value = dr("IsPhosphorus")
        IsCadmiumParam.Value = dr("IsCadmium")
        ComponentIDParam.Value = dr("ComponentID")
        DefaultTableIDParam.Value = dr("DefaultTableID")
        UpdateVerParam.Value = dr("UpdateVer")

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            ' A non-zero RETURN status is the procedure's own failure signal; its message is taken
            ' from @ErrorMsg and the method returns False.
            If ReturnParam.Value <> 0 Then
                m_lastError = CStr(ErrorMsgParam.Value)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception

            ' An exception from the call is reported with the procedure name chosen above, so the
            ' text shows whether the add or the update path failed.
            m_lastError = "Error executing Stored Procedure '" & sprocName _
                & "' - " & ex.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes one component by key. ID goes unchanged into the Int parameter, and success again
    ''' means a RETURN status of 0.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim FPDComponentIDParam As New SqlParameter("@FPDComponentID", _
                SqlDbType.Int)
        Dim ErrorMsgParam As New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDComponentIDParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        FPDComponentIDParam.Value = ID
        sprocName = "RD_FPD_Component"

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

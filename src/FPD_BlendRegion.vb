' Writes FPD_BlendRegion rows, each holding a blend ID and a region ID, through add, update and
' delete stored procedures. The constructor sets the inherited table and key-column names.
' updateItem uses isAdd to choose the add or update procedure and sends the row's values, while
' deleteItem sends only the key. Results come back as a Boolean, failure text is stored in the
' inherited m_lastError, and the work runs over the inherited connection m_cnn.
Imports System.Data
Imports System.Data.SqlClient

Public Class FPD_BlendRegion
    Inherits ReferenceUpdateTable

    Public Sub New()

        m_tableName = "FPD_BlendRegion"
        m_IDColumn = "FPDBlendRegionID"

    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim FPDBlendRegionIDParam As SqlParameter = New SqlParameter("@FPDBlendRegionID", _
                SqlDbType.Int)
        Dim FPDBlendIDParam As SqlParameter = New SqlParameter("@FPDBlendID", _
                SqlDbType.Int)
        Dim RegionIDParam As SqlParameter = New SqlParameter("@RegionID", _
                SqlDbType.Int)
        Dim UpdateVerParam As SqlParameter = New SqlParameter("@UpdateVer", _
                SqlDbType.Timestamp)
        Dim ErrorMsgParam As SqlParameter = New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As SqlParameter = New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ' Only these two parameters carry results back: the fixed 255-character @ErrorMsg output
        ' and the procedure's integer RETURN status.
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDBlendRegionIDParam, FPDBlendIDParam, RegionIDParam, _
            UpdateVerParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        ' The procedure name is set before the Try so that the Catch below can quote it in its
        ' message.
        If isAdd Then
            sprocName = "RA_FPD_BlendRegion"
        Else
            sprocName = "RU_FPD_BlendRegion"
        End If

        ' UpdateVer is sent as a timestamp (rowversion) value taken from the row as it stands;
        ' these reads happen outside the Try, so a missing column raises to the caller.
        FPDBlendRegionIDParam.Value = dr("FPDBlendRegionID")
        FPDBlendIDParam.Value = dr("FPDBlendID")
        RegionIDParam.Value = dr("RegionID")
        UpdateVerParam.Value = dr("UpdateVer")

        Try

            RowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, _
                    CommandType.StoredProcedure, sprocName, sqlParams)

            ' A non-zero status returns False with the procedure's own @ErrorMsg text, and zero
            ' returns True.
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
    ''' Removes one row by key. ID is passed as given into the Int parameter, and a non-zero status
    ''' or an exception during the call yields False with m_lastError set.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim FPDBlendRegionIDParam As New SqlParameter("@FPDBlendRegionID", _
                SqlDbType.Int)
        Dim ErrorMsgParam As New SqlParameter("@ErrorMsg", _
                SqlDbType.VarChar, 255)
        Dim ReturnParam As New SqlParameter("RETURN_VALUE", _
                SqlDbType.Int)
        ErrorMsgParam.Direction = ParameterDirection.Output
        ReturnParam.Direction = ParameterDirection.ReturnValue

        Dim sqlParams() As SqlParameter = _
            {FPDBlendRegionIDParam, ErrorMsgParam, ReturnParam}

        Dim RowsAffected As Integer
        Dim sprocName As String

        FPDBlendRegionIDParam.Value = ID
        sprocName = "RD_FPD_BlendRegion"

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

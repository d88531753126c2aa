' Connects the timing-comment reference table to its add, update and delete stored procedures for
' the ReferenceUpdateTable base class. The constructor stores the table and key-column names in
' base fields. Each override builds a new parameter set, runs one procedure through
' SqlHelper.ExecuteNonQuery on the base connection m_cnn, and reports the outcome as a Boolean. A
' nonzero procedure return value or an exception during execution yields False, and the reason is
' left in m_lastError for the caller to read.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports C1.C1Zip
Public Class Ref_TimingComment
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_TimingComment"
        m_IDColumn = "TimingCommentID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmTimingCommentID As SqlParameter
        Dim prmAbbreviation As SqlParameter
        Dim prmTimingCommentName As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmMessage As SqlParameter
        Dim prmReturn As SqlParameter
        Dim sqlParams() As SqlParameter
        Dim intRowsAffected As Integer
        Dim strSPName As String
        Dim ex As Exception

        ' isAdd chooses the add (RA_) or update (RU_) procedure; both receive the same six
        ' parameters, including the ID and UpdateVer taken from the row.
        If isAdd Then
            strSPName = "RA_Ref_TimingComment"
        Else
            strSPName = "RU_Ref_TimingComment"
        End If

        prmTimingCommentID = New SqlParameter("@TimingCommentID", SqlDbType.Int)
        prmAbbreviation = New SqlParameter("@Abbreviation", SqlDbType.VarChar, 10)
        prmTimingCommentName = New SqlParameter("@TimingCommentName", SqlDbType.VarChar, 100)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmMessage = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmReturn = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue

        ' An upper bound of 5 gives six slots, indices 0 to 5; adding a parameter means raising
        ' this bound too.
        ReDim sqlParams(5)
        sqlParams(0) = prmTimingCommentID
        sqlParams(1) = prmAbbreviation
        sqlParams(2) = prmTimingCommentName
        sqlParams(3) = prmUpdateVer
        sqlParams(4) = prmMessage
        sqlParams(5) = prmReturn

        ' These reads sit outside the Try, so a column missing from dr throws to the caller rather
        ' than setting m_lastError.
        prmTimingCommentID.Value = dr("TimingCommentID")
        prmAbbreviation.Value = dr("Abbreviation")
        prmTimingCommentName.Value = dr("TimingCommentName")
        prmUpdateVer.Value = dr("UpdateVer")

        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            ' 0 means success; any other code, e.g. 1, copies the procedure's @ErrorMsg text into
            ' m_lastError and returns False.
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            End If
            Return True
        Catch ex
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes the row keyed by ID through RD_Ref_TimingComment, with the same return-code and
    ''' m_lastError handling as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim prmID As New SqlParameter("@TimingCommentID", SqlDbType.Int)
        Dim prmMessage As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue
        Dim sqlParams() As SqlParameter = {prmID, prmMessage, prmReturn}
        Dim strSPName As String
        Dim intRowsAffected As Integer
        Dim ex As Exception

        prmID.Value = ID
        strSPName = "RD_Ref_TimingComment"
        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            Else
                Return True
            End If

        Catch ex
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try
    End Function

End Class

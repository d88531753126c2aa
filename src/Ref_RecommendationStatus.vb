' Adds, updates and deletes Ref_RecommendationStatus rows by calling stored procedures on the
' inherited m_cnn. updateItem takes RecommendationStatusID, Description and UpdateVer from a
' DataRow and runs RA_ or RU_ depending on isAdd. deleteItem runs RD_ with only a key. Each method
' reports success as True and otherwise stores a reason in m_lastError.
Option Explicit On

Public Class Ref_RecommendationStatus
    Inherits ReferenceUpdateTable


    Public Sub New()
        m_tableName = "Ref_RecommendationStatus"
        m_IDColumn = "RecommendationStatusID"
    End Sub

    ''' <summary>
    ''' The key is sent as an input on both add and update, so the row must already carry a
    ''' RecommendationStatusID value.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Five slots, one for each parameter built below.
        Dim param(4) As SqlClient.SqlParameter
        Dim descriptionParam As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim recommendationStatusIDParam As New SqlClient.SqlParameter("@RecommendationStatusID", SqlDbType.Int)
        Dim updateVerParam As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' @ErrorMsg and the return code are the only values read back once the procedure finishes.
        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        param(0) = recommendationStatusIDParam
        param(1) = descriptionParam
        param(2) = updateVerParam
        param(3) = errParam
        param(4) = retvalParam

        ' Each read is by column name and precedes the Try, so a wrong name escapes as an
        ' exception.
        recommendationStatusIDParam.Value = dr("RecommendationStatusID")
        descriptionParam.Value = dr("Description")
        updateVerParam.Value = dr("UpdateVer")

        Dim cmdText As String
        If isAdd Then
            cmdText = "RA_Ref_RecommendationStatus"
        Else
            cmdText = "RU_Ref_RecommendationStatus"
        End If

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            ' A nonzero return code is the procedure's way of refusing the call. For example, a
            ' return of 3 makes the method return False with @ErrorMsg in m_lastError; only 0
            ' returns True.
            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Exceptions from the call become False, with the procedure name and the message in
            ' m_lastError.
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes one status by key through RD_Ref_RecommendationStatus, sharing updateItem's success
    ''' rule.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' delete item from db

        Dim recommendationStatusIDParam As New SqlClient.SqlParameter("@RecommendationStatusID", SqlDbType.Int)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        Dim param(2) As SqlClient.SqlParameter

        param(0) = recommendationStatusIDParam
        param(1) = errParam
        param(2) = retvalParam

        ' ID goes in unchanged and must convert to the Int parameter type.
        recommendationStatusIDParam.Value = ID

        Dim cmdText As String
        cmdText = "RD_Ref_RecommendationStatus"

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

' Keeps the Ref_PastPaddockCrop table in step with the database by calling its stored procedures.
' updateItem sends the key, Description and UpdateVer from a DataRow to the add or update
' procedure. deleteItem sends only a key to the delete procedure. Both use the inherited m_cnn and
' m_lastError and signal failure by returning False instead of throwing from the call.
Option Explicit On

Public Class Ref_PastPaddockCrop
    Inherits ReferenceUpdateTable


    Public Sub New()
        m_tableName = "Ref_PastPaddockCrop"
        m_IDColumn = "PastPaddockCropID"
    End Sub

    ''' <summary>
    ''' The row must hold PastPaddockCropID, Description and UpdateVer columns. isAdd selects the
    ''' RA_ or the RU_ procedure, and both receive the same five parameters.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Five slots, indexes 0 to 4: three inputs, the error output and the return value.
        Dim param(4) As SqlClient.SqlParameter
        Dim descriptionParam As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pastPaddockCropIDParam As New SqlClient.SqlParameter("@PastPaddockCropID", SqlDbType.Int)
        Dim updateVerParam As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' The direction marks which values the procedure writes back; the other parameters stay
        ' input only.
        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        param(0) = pastPaddockCropIDParam
        param(1) = descriptionParam
        param(2) = updateVerParam
        param(3) = errParam
        param(4) = retvalParam

        ' These reads come before the Try, so a missing column throws to the caller instead of
        ' setting m_lastError.
        pastPaddockCropIDParam.Value = dr("PastPaddockCropID")
        descriptionParam.Value = dr("Description")
        updateVerParam.Value = dr("UpdateVer")

        Dim cmdText As String
        If isAdd Then
            cmdText = "RA_Ref_PastPaddockCrop"
        Else
            cmdText = "RU_Ref_PastPaddockCrop"
        End If

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            ' The return code decides the outcome: 0 returns True, and any other value returns
            ' False with @ErrorMsg copied into m_lastError.
            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Exceptions are caught and reported as text rather than rethrown.
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes by key through RD_Ref_PastPaddockCrop, with the same success rule as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' delete item from db

        Dim pastPaddockCropIDParam As New SqlClient.SqlParameter("@PastPaddockCropID", SqlDbType.Int)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        Dim param(2) As SqlClient.SqlParameter

        param(0) = pastPaddockCropIDParam
        param(1) = errParam
        param(2) = retvalParam

        ' ID is passed unchanged to the Int parameter.
        pastPaddockCropIDParam.Value = ID

        Dim cmdText As String
        cmdText = "RD_Ref_PastPaddockCrop"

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

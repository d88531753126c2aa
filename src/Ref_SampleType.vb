' Maintains the Ref_SampleType table through stored procedures run on the inherited m_cnn.
' updateItem reads SampleTypeID, Description, UpdateVer and Active from a DataRow and calls RA_
' when isAdd is True, otherwise RU_. deleteItem calls RD_ with a key. A zero return code means
' success; any other code, or an exception, gives False and text in m_lastError.
Option Explicit On

Public Class Ref_SampleType
    Inherits ReferenceUpdateTable


    Public Sub New()
        m_tableName = "Ref_SampleType"
        m_IDColumn = "SampleTypeID"
    End Sub

    ''' <summary>
    ''' The same six parameters go to both the add and the update procedure, so the row must carry
    ''' all four columns either way.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Six slots, indexes 0 to 5, filled in the order below.
        Dim param(5) As SqlClient.SqlParameter
        Dim sampleTypeIDParam As New SqlClient.SqlParameter("@SampleTypeID", SqlDbType.Int)
        Dim descriptionParam As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim updateVerParam As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim activeParam As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only @ErrorMsg and the return value come back from the procedure; the rest are inputs.
        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        param(0) = sampleTypeIDParam
        param(1) = descriptionParam
        param(2) = updateVerParam
        param(3) = activeParam
        param(4) = errParam
        param(5) = retvalParam

        ' These reads sit outside the Try, so a missing column is not turned into a False result.
        sampleTypeIDParam.Value = dr("SampleTypeID")
        descriptionParam.Value = dr("Description")
        updateVerParam.Value = dr("UpdateVer")
        activeParam.Value = dr("Active")

        Dim cmdText As String
        If isAdd Then
            cmdText = "RA_Ref_SampleType"
        Else
            cmdText = "RU_Ref_SampleType"
        End If

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            ' A nonzero code means the procedure refused. For example, a return of 4 gives False
            ' with @ErrorMsg in m_lastError, while 0 gives True.
            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Exceptions during the call are caught and described in m_lastError, including the
            ' procedure name.
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes one sample type by key through RD_Ref_SampleType, returning True only on a zero
    ''' return code.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' delete item from db

        Dim sampleTypeIDParam As New SqlClient.SqlParameter("@SampleTypeID", SqlDbType.Int)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        Dim param(2) As SqlClient.SqlParameter

        param(0) = sampleTypeIDParam
        param(1) = errParam
        param(2) = retvalParam

        ' ID is passed as given and must convert to the Int parameter.
        sampleTypeIDParam.Value = ID

        Dim cmdText As String
        cmdText = "RD_Ref_SampleType"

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

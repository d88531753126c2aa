' Writes rows of the Ref_ManureType table back to the database through stored procedures, one call
' per row. updateItem copies the row's key, Description, the three DMAnalysisPercent values, the
' four decay values and UpdateVer into parameters, then calls the add or the update procedure.
' deleteItem sends only a key to the delete procedure. Both methods run on the inherited m_cnn
' connection, answer with a Boolean, and leave any failure text in the inherited m_lastError.
Option Explicit On

Public Class Ref_ManureType
    Inherits ReferenceUpdateTable


    ''' <summary>
    ''' Stores the table name and key column name in inherited fields; they are plain strings, so a
    ''' spelling difference from the database names is not caught here.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_ManureType"
        m_IDColumn = "ManureTypeID"
    End Sub

    ''' <summary>
    ''' Returns True only when the chosen procedure ran and returned 0. Returns False, with
    ''' m_lastError set, when the procedure returns any other value or the call throws.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Twelve slots, indexes 0 to 11, one for each parameter built below, including the error
        ' output and the return value.
        Dim param(11) As SqlClient.SqlParameter
        Dim descriptionParam As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim dMAnalysisPercentKParam As New SqlClient.SqlParameter("@DMAnalysisPercentK", SqlDbType.Decimal, 18, 2)
        Dim dMAnalysisPercentNParam As New SqlClient.SqlParameter("@DMAnalysisPercentN", SqlDbType.Decimal, 18, 2)
        Dim dMAnalysisPercentPParam As New SqlClient.SqlParameter("@DMAnalysisPercentP", SqlDbType.Decimal, 18, 2)
        Dim m1DecayParam As New SqlClient.SqlParameter("@M1Decay", SqlDbType.Decimal, 18, 2)
        Dim m2DecayParam As New SqlClient.SqlParameter("@M2Decay", SqlDbType.Decimal, 18, 2)
        Dim m3DecayParam As New SqlClient.SqlParameter("@M3Decay", SqlDbType.Decimal, 18, 2)
        Dim manureTypeIDParam As New SqlClient.SqlParameter("@ManureTypeID", SqlDbType.Int)
        Dim m4DecayParam As New SqlClient.SqlParameter("@M4Decay", SqlDbType.Decimal, 18, 2)
        Dim updateVerParam As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' The procedure writes @ErrorMsg and its return code, and these two are read back after
        ' the call; every other parameter stays an input.
        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        param(0) = manureTypeIDParam
        param(1) = descriptionParam
        param(2) = dMAnalysisPercentNParam
        param(3) = dMAnalysisPercentPParam
        param(4) = dMAnalysisPercentKParam
        param(5) = m1DecayParam
        param(6) = m2DecayParam
        param(7) = m3DecayParam
        param(8) = m4DecayParam
        param(9) = updateVerParam
        param(10) = errParam
        param(11) = retvalParam

        ' Each column is read by name before the Try, so a row lacking any of these columns throws
        ' out of updateItem instead of returning False.
        manureTypeIDParam.Value = dr("ManureTypeID")
        descriptionParam.Value = dr("Description")
        dMAnalysisPercentNParam.Value = dr("DMAnalysisPercentN")
        dMAnalysisPercentPParam.Value = dr("DMAnalysisPercentP")
        dMAnalysisPercentKParam.Value = dr("DMAnalysisPercentK")
        m1DecayParam.Value = dr("M1Decay")
        m2DecayParam.Value = dr("M2Decay")
        m3DecayParam.Value = dr("M3Decay")
        m4DecayParam.Value = dr("M4Decay")
        ' UpdateVer is passed as a Timestamp; the same parameter list serves both the add and the
        ' update procedure.
        updateVerParam.Value = dr("UpdateVer")

        Dim cmdText As String
        ' isAdd alone picks the procedure: True calls RA_Ref_ManureType and False calls
        ' RU_Ref_ManureType, with identical parameters.
        If isAdd Then
            cmdText = "RA_Ref_ManureType"
        Else
            cmdText = "RU_Ref_ManureType"
        End If

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            ' A nonzero return code counts as failure. For example, a return of 1 yields False,
            ' with m_lastError holding whatever @ErrorMsg came back. A return of 0 means success
            ' even if @ErrorMsg holds text.
            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Any exception from the call is turned into a False result, with the procedure name
            ' and the exception message placed in m_lastError.
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes one manure type by key through RD_Ref_ManureType, using the same return-code and
    ''' error-message handling as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' delete item from db

        Dim manureTypeIDParam As New SqlClient.SqlParameter("@ManureTypeID", SqlDbType.Int)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        Dim param(2) As SqlClient.SqlParameter

        param(0) = manureTypeIDParam
        param(1) = errParam
        param(2) = retvalParam

        ' ID arrives as an Object and goes in unchanged; because the parameter is typed Int, the
        ' value must convert to an integer.
        manureTypeIDParam.Value = ID

        Dim cmdText As String
        cmdText = "RD_Ref_ManureType"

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

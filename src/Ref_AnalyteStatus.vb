' Maps the Ref_AnalyteStatus reference table onto three stored procedures, one each for adding,
' updating and deleting a row. updateItem copies six columns of a DataRow into typed SqlParameters
' and calls the add or update procedure. deleteItem sends only the key to the delete procedure.
' Both methods run through SqlHelper.ExecuteNonQuery on the inherited m_cnn, treat a nonzero
' procedure return value as failure, and set m_lastError before returning False.
Imports System.Data.SqlClient

Public Class Ref_AnalyteStatus
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_AnalyteStatus"
        m_IDColumn = "AnalyteStatusID"
    End Sub

    ''' <summary>
    ''' isAdd picks the procedure: True calls RA_Ref_AnalyteStatus and False calls
    ''' RU_Ref_AnalyteStatus, and both are given the same eight parameters.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmAnalyteStatusID As SqlParameter
        Dim prmDescription As SqlParameter
        Dim prmRating As SqlParameter
        Dim prmAbbreviation As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmActive As SqlParameter
        Dim prmError As SqlParameter
        Dim prmRetVal As SqlParameter
        Dim prmArr() As SqlParameter
        Dim spName As String

        If isAdd = True Then
            spName = "RA_Ref_AnalyteStatus"
        Else
            spName = "RU_Ref_AnalyteStatus"
        End If

        prmAnalyteStatusID = New SqlParameter("@AnalyteStatusID", SqlDbType.Int)
        ' The sizes cap the strings sent: a Description longer than 30 characters, or an
        ' Abbreviation longer than 4, is cut to that length.
        prmDescription = New SqlParameter("@Description", SqlDbType.VarChar, 30)
        prmRating = New SqlParameter("@Rating", SqlDbType.Int)
        prmAbbreviation = New SqlParameter("@Abbreviation", SqlDbType.VarChar, 4)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmActive = New SqlParameter("@Active", SqlDbType.Bit)
        prmError = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only these two parameters carry data back, and both are read after the call to decide
        ' the result.
        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        ReDim prmArr(7)
        prmArr(0) = prmAnalyteStatusID
        prmArr(1) = prmDescription
        prmArr(2) = prmRating
        prmArr(3) = prmAbbreviation
        prmArr(4) = prmUpdateVer
        prmArr(5) = prmActive
        prmArr(6) = prmError
        prmArr(7) = prmRetVal

        ' Columns are read by name before the Try, so a row missing any of them throws out of
        ' updateItem instead of returning False; DBNull values are sent as SQL NULL.
        prmAnalyteStatusID.Value = dr.Item("AnalyteStatusID")
        prmDescription.Value = dr.Item("Description")
        prmRating.Value = dr.Item("Rating")
        prmAbbreviation.Value = dr.Item("Abbreviation")
        prmUpdateVer.Value = dr.Item("UpdateVer")
        prmActive.Value = dr.Item("Active")

        Try
            Dim retVal As Integer
            retVal = SqlHelper.ExecuteNonQuery(m_cnn, _
                            CommandType.StoredProcedure, _
                            spName, _
                            prmArr)

            ' Zero means success; any other code stores the procedure's @ErrorMsg text.
            If prmRetVal.Value <> 0 Then
                m_lastError = prmError.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' A failed call, such as a connection or SQL error, records a message naming the
            ' procedure, e.g. "Error executing Stored Procedure 'RU_Ref_AnalyteStatus' - "
            ' followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & _
                        spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends ID unchanged as an Int key to RD_Ref_AnalyteStatus and judges the result the same way
    ''' updateItem does.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmAnalyteStatusID As SqlParameter = _
                        New SqlParameter("@AnalyteStatusID", SqlDbType.Int)

        Dim prmError As SqlParameter = _
                        New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmRetVal As SqlParameter = _
                        New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        Dim prmArr(2) As SqlParameter
        prmArr(0) = prmAnalyteStatusID
        prmArr(1) = prmError
        prmArr(2) = prmRetVal

        prmAnalyteStatusID.Value = ID
        Dim spName As String
        spName = "RD_Ref_AnalyteStatus"

        Try
            Dim retVal As Integer
            retVal = SqlHelper.ExecuteNonQuery(m_cnn, _
                            CommandType.StoredProcedure, _
                            spName, _
                            prmArr)

            If prmRetVal.Value <> 0 Then
                m_lastError = prmError.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & _
                        spName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

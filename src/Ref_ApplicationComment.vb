' Writes Ref_ApplicationComment rows through stored procedures: RA_ or RU_ for a DataRow, chosen
' by isAdd, and RD_ for a key. updateItem copies the ID, Abbreviation, ApplicationCommentName and
' UpdateVer columns into parameters. deleteItem sends only the ID. Both methods call
' SqlHelper.ExecuteNonQuery on the inherited m_cnn and report failure as False, with the cause
' left in m_lastError.
Imports System.Data.SqlClient

Public Class Ref_ApplicationComment
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_ApplicationComment"
        m_IDColumn = "ApplicationCommentID"
    End Sub

    ''' <summary>
    ''' With isAdd True the row goes to RA_Ref_ApplicationComment; otherwise it goes to
    ''' RU_Ref_ApplicationComment with the same six parameters.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmID As SqlParameter
        Dim prmAbbreviation As SqlParameter
        Dim prmName As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmError As SqlParameter
        Dim prmRetVal As SqlParameter
        Dim prmArr() As SqlParameter
        Dim spName As String

        If isAdd = True Then
            spName = "RA_Ref_ApplicationComment"
        Else
            spName = "RU_Ref_ApplicationComment"
        End If

        prmID = New SqlParameter("@ApplicationCommentID", SqlDbType.Int)
        ' Lengths bound the text sent: an Abbreviation is cut to 10 characters and a name to 100.
        prmAbbreviation = New SqlParameter("@Abbreviation", SqlDbType.VarChar, 10)
        prmName = New SqlParameter("@ApplicationCommentName", SqlDbType.VarChar, 100)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        prmError = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' The procedure reports back through these two: an error text and an integer RETURN code.
        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        ReDim prmArr(5)
        prmArr(0) = prmID
        prmArr(1) = prmAbbreviation
        prmArr(2) = prmName
        prmArr(3) = prmUpdateVer
        prmArr(4) = prmError
        prmArr(5) = prmRetVal

        ' Each value is read by column name before the Try, so an absent column throws rather than
        ' returning False; DBNull is passed as SQL NULL.
        prmID.Value = dr.Item("ApplicationCommentID")
        prmAbbreviation.Value = dr.Item("Abbreviation")
        prmName.Value = dr.Item("ApplicationCommentName")
        prmUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim retVal As Integer
            retVal = SqlHelper.ExecuteNonQuery(m_cnn, _
                            CommandType.StoredProcedure, _
                            spName, _
                            prmArr)

            ' A nonzero code, e.g. 1, makes the method return False with @ErrorMsg as the stored
            ' reason; 0 returns True.
            If prmRetVal.Value <> 0 Then
                m_lastError = prmError.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Exceptions during the call are turned into a message that names the procedure,
            ' followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & _
                        spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes one comment by key via RD_Ref_ApplicationComment; ID is sent as given as an Int.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmID As SqlParameter = _
                        New SqlParameter("@ApplicationCommentID", SqlDbType.Int)

        Dim prmError As SqlParameter = _
                        New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmRetVal As SqlParameter = _
                        New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        Dim prmArr(2) As SqlParameter
        prmArr(0) = prmID
        prmArr(1) = prmError
        prmArr(2) = prmRetVal

        prmID.Value = ID
        Dim spName As String
        spName = "RD_Ref_ApplicationComment"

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

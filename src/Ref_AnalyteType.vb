' Sends Ref_AnalyteType rows to add, update and delete stored procedures. updateItem passes the
' ID, Description and UpdateVer columns of a DataRow. deleteItem passes only the key. Each method
' runs its procedure through SqlHelper.ExecuteNonQuery on the inherited m_cnn, reports success as
' True, and on failure returns False with the reason left in m_lastError.
Imports System.Data.SqlClient

Public Class Ref_AnalyteType
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_AnalyteType"
        m_IDColumn = "AnalyteTypeID"
    End Sub

    ''' <summary>
    ''' True selects RA_Ref_AnalyteType and False selects RU_Ref_AnalyteType; the parameter set is
    ''' the same either way.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmAnalyteTypeID As SqlParameter
        Dim prmDescription As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmError As SqlParameter
        Dim prmRetVal As SqlParameter
        Dim prmArr() As SqlParameter
        Dim spName As String

        If isAdd = True Then
            spName = "RA_Ref_AnalyteType"
        Else
            spName = "RU_Ref_AnalyteType"
        End If


        prmAnalyteTypeID = New SqlParameter("@AnalyteTypeID", SqlDbType.Int)
        ' A Description longer than 50 characters is cut to 50 when sent.
        prmDescription = New SqlParameter("@Description", SqlDbType.VarChar, 50)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmError = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' @ErrorMsg returns the procedure's own message, and RETURN_VALUE captures its RETURN
        ' code, which decides success.
        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        ReDim prmArr(4)
        prmArr(0) = prmAnalyteTypeID
        prmArr(1) = prmDescription
        prmArr(2) = prmUpdateVer
        prmArr(3) = prmError
        prmArr(4) = prmRetVal

        ' These reads happen outside the Try, so a missing column raises an exception to the
        ' caller instead of setting m_lastError.
        prmAnalyteTypeID.Value = dr.Item("AnalyteTypeID")
        prmDescription.Value = dr.Item("Description")
        prmUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim retVal As Integer
            retVal = SqlHelper.ExecuteNonQuery(m_cnn, _
                            CommandType.StoredProcedure, _
                            spName, _
                            prmArr)

            ' A return code of 0 is success; for example, a return of 1 copies @ErrorMsg into
            ' m_lastError and yields False.
            If prmRetVal.Value <> 0 Then
                m_lastError = prmError.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' The message names the procedure that failed, so add and update errors can be told
            ' apart.
            m_lastError = "Error executing Stored Procedure '" & _
                        spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes one row by key through RD_Ref_AnalyteType, using the same return-code and exception
    ''' handling as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmAnalyteTypeID As SqlParameter = _
                        New SqlParameter("@AnalyteTypeID", SqlDbType.Int)
        Dim prmError As SqlParameter = _
                        New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmRetVal As SqlParameter = _
                        New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        Dim prmArr(2) As SqlParameter
        prmArr(0) = prmAnalyteTypeID
        prmArr(1) = prmError
        prmArr(2) = prmRetVal

        prmAnalyteTypeID.Value = ID
        Dim spName As String
        spName = "RD_Ref_AnalyteType"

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

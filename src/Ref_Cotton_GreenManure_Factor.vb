' Passes Ref_Cotton_GreenManure_Factor rows to add, update and delete stored procedures.
' updateItem sends the ID, Description, Factor and UpdateVer columns of a DataRow to RA_ or RU_,
' as chosen by isAdd. deleteItem sends only the key to RD_. Both methods use
' SqlHelper.ExecuteNonQuery on the inherited m_cnn and report a nonzero RETURN code or an
' exception as False, with the cause in m_lastError.
Imports System.Data.SqlClient

Public Class Ref_Cotton_GreenManure_Factor
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Cotton_GreenManure_Factor"
        m_IDColumn = "Cotton_GreenManure_FactorID"
    End Sub
    ''' <summary>
    ''' isAdd True calls RA_Ref_Cotton_GreenManure_Factor and False calls
    ''' RU_Ref_Cotton_GreenManure_Factor; both get six parameters.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmID As SqlParameter
        Dim prmDesc As SqlParameter
        Dim prmFactor As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmError As SqlParameter
        Dim prmRetVal As SqlParameter
        Dim prmArr() As SqlParameter
        Dim spName As String

        If isAdd = True Then
            spName = "RA_Ref_Cotton_GreenManure_Factor"
        Else
            spName = "RU_Ref_Cotton_GreenManure_Factor"
        End If

        prmID = New SqlParameter("@Cotton_GreenManure_FactorID", SqlDbType.Int)
        ' Description is cut to 50 characters if longer, and Factor is sent as a Decimal.
        prmDesc = New SqlParameter("@Description", SqlDbType.VarChar, 50)
        prmFactor = New SqlParameter("@Factor", SqlDbType.Decimal)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        prmError = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' These two let the procedure hand back an error text and an integer status after it runs.
        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        ReDim prmArr(5)
        prmArr(0) = prmID
        prmArr(1) = prmDesc
        prmArr(2) = prmFactor
        prmArr(3) = prmUpdateVer
        prmArr(4) = prmError
        prmArr(5) = prmRetVal

        ' Read outside the Try, so a missing column throws to the caller rather than setting
        ' m_lastError; DBNull passes through as SQL NULL.
        prmID.Value = dr.Item("Cotton_GreenManure_FactorID")
        prmDesc.Value = dr.Item("Description")
        prmFactor.Value = dr.Item("Factor")
        prmUpdateVer.Value = dr.Item("UpdateVer")

        Try
            Dim retVal As Integer
            retVal = SqlHelper.ExecuteNonQuery(m_cnn, _
                            CommandType.StoredProcedure, _
                            spName, _
                            prmArr)

            ' Any nonzero status, e.g. -1, makes the method return False with @ErrorMsg kept as
            ' the reason.
            If prmRetVal.Value <> 0 Then
                m_lastError = prmError.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' An exception during execution yields False and a message naming the procedure plus
            ' the exception text.
            m_lastError = "Error executing Stored Procedure '" & _
                        spName & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes by key through RD_Ref_Cotton_GreenManure_Factor and checks the status exactly as
    ''' updateItem does.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmID As SqlParameter = _
                        New SqlParameter("@Cotton_GreenManure_FactorID", SqlDbType.Int)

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
        spName = "RD_Ref_Cotton_GreenManure_Factor"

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

' Saves Ref_Component rows through stored procedures, RA_ or RU_ for a full row and RD_ for a key.
' updateItem fills eleven parameters: nine input values from the DataRow's columns, plus an output
' error text and a RETURN code. deleteItem sends only ComponentID. Both methods call
' SqlHelper.ExecuteNonQuery on the inherited m_cnn, return True only for a zero RETURN code, and
' otherwise leave the reason in m_lastError.
Imports System.Data.SqlClient

Public Class Ref_Component
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Component"
        m_IDColumn = "ComponentID"
    End Sub

    ''' <summary>
    ''' True sends the row to RA_Ref_Component and False sends it to RU_Ref_Component, with the same
    ''' parameter set either way.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmID As SqlParameter
        Dim prmNutrientID As SqlParameter
        Dim prmDescription As SqlParameter
        Dim prmActive As SqlParameter
        Dim prmFPDComponentYN As SqlParameter
        Dim prmUnit As SqlParameter
        Dim prmSeqNo As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmWeighting As SqlParameter
        Dim prmError As SqlParameter
        Dim prmRetVal As SqlParameter
        Dim prmArr() As SqlParameter
        Dim spName As String

        If isAdd = True Then
            spName = "RA_Ref_Component"
        Else
            spName = "RU_Ref_Component"
        End If

        ' Types fix how values are sent: IDs and SeqNo as Int, Weighting as Float, FPDComponentYN
        ' and Active as Bit. Description and Unit are each cut to 50 characters.
        prmID = New SqlParameter("@ComponentID", SqlDbType.Int)
        prmNutrientID = New SqlParameter("@NutrientID", SqlDbType.Int)
        prmDescription = New SqlParameter("@Description", SqlDbType.VarChar, 50)
        prmSeqNo = New SqlParameter("@SeqNo", SqlDbType.Int)
        prmUnit = New SqlParameter("@Unit", SqlDbType.VarChar, 50)
        prmWeighting = New SqlParameter("@Weighting", SqlDbType.Float)
        prmFPDComponentYN = New SqlParameter("@FPDComponentYN", SqlDbType.Bit)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmActive = New SqlParameter("@Active", SqlDbType.Bit)
        prmError = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only @ErrorMsg and the RETURN code come back from the procedure, and both are read after
        ' it runs.
        prmError.Direction = ParameterDirection.Output
        prmRetVal.Direction = ParameterDirection.ReturnValue

        ' The array order differs from the declaration order; with a stored procedure command,
        ' SqlClient matches parameters by name, so the order here does not bind values.
        ReDim prmArr(10)
        prmArr(0) = prmID
        prmArr(1) = prmNutrientID
        prmArr(2) = prmDescription
        prmArr(3) = prmSeqNo
        prmArr(4) = prmUnit
        prmArr(5) = prmWeighting
        prmArr(6) = prmFPDComponentYN
        prmArr(7) = prmUpdateVer
        prmArr(8) = prmActive
        prmArr(9) = prmError
        prmArr(10) = prmRetVal

        ' All nine columns are read before the Try, so a row lacking any of them throws an
        ' exception out of updateItem instead of returning False; DBNull values are sent as SQL
        ' NULL.
        prmID.Value = dr.Item("ComponentID")
        prmNutrientID.Value = dr.Item("NutrientID")
        prmDescription.Value = dr.Item("Description")
        prmSeqNo.Value = dr.Item("SeqNo")
        prmUnit.Value = dr.Item("Unit")
        prmWeighting.Value = dr.Item("Weighting")
        prmFPDComponentYN.Value = dr.Item("FPDComponentYN")
        prmUpdateVer.Value = dr.Item("UpdateVer")
        prmActive.Value = dr.Item("Active")

        Try
            Dim retVal As Integer
            retVal = SqlHelper.ExecuteNonQuery(m_cnn, _
                            CommandType.StoredProcedure, _
                            spName, _
                            prmArr)

            ' A RETURN of 0 is success; any other value, e.g. 2, copies @ErrorMsg into
            ' m_lastError.
            If prmRetVal.Value <> 0 Then
                m_lastError = prmError.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Call failures become a message naming the procedure, followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & _
                        spName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes one component by key through RD_Ref_Component, with the same result checks as
    ''' updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmID As SqlParameter = _
                        New SqlParameter("@ComponentID", SqlDbType.Int)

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
        spName = "RD_Ref_Component"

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

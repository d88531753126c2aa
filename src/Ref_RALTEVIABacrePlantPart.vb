''' <summary>
''' Sends one Ref_RALTEVIABacrePlantPart row at a time to its add, update or delete stored procedure,
''' and keeps the database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_RALTEVIABacrePlantPart : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_RALTEVIABacrePlantPart"
        m_IDColumn = "RALTEVIABacrePlantPartID"
    End Sub
    ''' <summary>
    ''' Returns True only when the procedure returns 0. dr.Item runs outside the Try, so a missing
    ''' column throws to the caller instead of setting m_lastError.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim p1 As New SqlClient.SqlParameter("@RALTEVIABacrePlantPartID", SqlDbType.Int)
        ' Description is sized at 50; SqlClient cuts longer input to that size.
        Dim p2 As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        ' UpdateVer goes to the procedure as a rowversion value read from the row.
        Dim p3 As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p4 As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p5 As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p4.Direction = ParameterDirection.Output
        p5.Direction = ParameterDirection.ReturnValue


        Dim params() As SqlClient.SqlParameter = _
         {p1, p2, p3, p4, p5}
        Dim sql As String

        If isAdd Then
            sql = "RA_Ref_RALTEVIABacrePlantPart"
        Else
            sql = "RU_Ref_RALTEVIABacrePlantPart"
        End If

        'load the values into the parameter objects
        p1.Value = dr.Item("RALTEVIABacrePlantPartID")
        p2.Value = dr.Item("Description")
        p3.Value = dr.Item("UpdateVer")

        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' A nonzero return value means the procedure refused the row; its reason comes back in
            ' @ErrorMsg, at most 255 characters.
            If p5.Value <> 0 Then
                m_lastError = p4.Value
                result = False
            Else
                result = True
            End If
            Return result

        Catch ex As Exception
            ' Any exception becomes False with the procedure name in the message.
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the key is sent. A Nothing ID leaves the parameter without a value, so the procedure
    ''' uses its default or reports it missing.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim p1 As New SqlClient.SqlParameter("@RALTEVIABacrePlantPartID", SqlDbType.Int)
        Dim p2 As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p3 As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p2.Direction = ParameterDirection.Output
        p3.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = _
            {p1, p2, p3}


        'load the values into the parameter objects
        p1.Value = ID
        Dim rowsaffected As Integer
        Dim sql As String
        Dim result As Boolean
        sql = "RD_Ref_RALTEVIABacrePlantPart"
        Try
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            If p3.Value <> 0 Then
                m_lastError = p2.Value
                result = False
            Else
                result = True
            End If
            Return result


        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Sends one Ref_Crop row at a time to its add, update or delete stored procedure, and keeps the
''' database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_Crop : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_Crop"
        m_IDColumn = "CropID"
    End Sub
    ''' <summary>
    ''' Returns True only when the procedure returns 0. dr.Item runs outside the Try, so a missing
    ''' column throws to the caller.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim p1 As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim p2 As New SqlClient.SqlParameter("@CropID", SqlDbType.Int)
        Dim p3 As New SqlClient.SqlParameter("@CropTypeID", SqlDbType.Int)
        Dim p4 As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 255)
        Dim p5 As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p6 As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p7 As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p6.Direction = ParameterDirection.Output
        p7.Direction = ParameterDirection.ReturnValue


        ' The array order does not follow the p1..p7 numbering: Active is p1 but comes fifth. Each
        ' value must go into the variable whose parameter name matches its column.
        Dim params() As SqlClient.SqlParameter = _
         {p2, p3, p4, p5, p1, p6, p7}
        Dim sql As String

        If isAdd Then
            sql = "RA_Ref_Crop"
        Else
            sql = "RU_Ref_Crop"
        End If

        'load the values into the parameter objects
        p2.Value = dr.Item("CropID")
        p3.Value = dr.Item("CropTypeID")
        p4.Value = dr.Item("Description")
        p5.Value = dr.Item("UpdateVer")
        ' A DBNull in the row is sent as SQL NULL and left to the procedure to accept or reject.
        p1.Value = dr.Item("Active")
        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' A nonzero return value means the procedure refused the row; its reason comes back in
            ' @ErrorMsg, at most 255 characters.
            If p7.Value <> 0 Then
                m_lastError = p6.Value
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

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim p1 As New SqlClient.SqlParameter("@CropID", SqlDbType.Int)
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
        sql = "RD_Ref_Crop"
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

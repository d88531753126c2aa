''' <summary>
''' Sends one Ref_RALTEVIABacreCrop row at a time to its add, update or delete stored procedure, and
''' keeps the database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_RALTEVIABacreCrop : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_RALTEVIABacreCrop"
        m_IDColumn = "RALTEVIABacreCropID"
    End Sub
    ''' <summary>
    ''' Returns True only when the procedure returns 0. dr.Item runs outside the Try, so a missing
    ''' column throws to the caller.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim p2 As New SqlClient.SqlParameter("@RALTEVIABacreCropID", SqlDbType.Int)
        ' Description is sized at 50 here, not 255 as in Ref_Crop; SqlClient cuts longer input to
        ' that size.
        Dim p3 As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim p4 As New SqlClient.SqlParameter("@CropID", SqlDbType.Int)
        Dim p5 As New SqlClient.SqlParameter("@EvaluationID", SqlDbType.Int)
        Dim p6 As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p7 As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p8 As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p7.Direction = ParameterDirection.Output
        p8.Direction = ParameterDirection.ReturnValue


        ' The numbering starts at p2, and the array follows that order.
        Dim params() As SqlClient.SqlParameter = _
         {p2, p3, p4, p5, p6, p7, p8}
        Dim sql As String

        If isAdd Then
            sql = "RA_Ref_RALTEVIABacreCrop"
        Else
            sql = "RU_Ref_RALTEVIABacreCrop"
        End If

        'load the values into the parameter objects
        p2.Value = dr.Item("RALTEVIABacreCropID")
        p3.Value = dr.Item("Description")
        p4.Value = dr.Item("CropID")
        p5.Value = dr.Item("EvaluationID")
        p6.Value = dr.Item("UpdateVer")

        Dim rowsaffected As Integer
        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' A nonzero return value means the procedure refused the row and left its reason in
            ' @ErrorMsg, at most 255 characters.
            If p8.Value <> 0 Then
                m_lastError = p7.Value
                result = False
            Else
                result = True
            End If
            Return result

        Catch ex As Exception
            ' Any exception, including a failed conversion of CropID or EvaluationID to an
            ' integer, becomes False with the procedure name in the message.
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
        Dim p1 As New SqlClient.SqlParameter("@RALTEVIABacreCropID", SqlDbType.Int)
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
        sql = "RD_Ref_RALTEVIABacreCrop"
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

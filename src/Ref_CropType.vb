''' <summary>
''' Sends one Ref_CropType row at a time to its add, update or delete stored procedure, and keeps
''' the database's reason in m_lastError when the call fails.
''' </summary>
Public Class Ref_CropType : Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_CropType"
        m_IDColumn = "CropTypeID"
    End Sub
    ''' <summary>
    ''' Returns True only when the procedure returns 0. A missing column makes dr.Item throw before
    ''' the Try, so that error bypasses m_lastError.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        'Define parameters for query
        Dim p1 As New SqlClient.SqlParameter("@AgeUnit", SqlDbType.VarChar, 50)
        Dim p2 As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 255)
        Dim p3 As New SqlClient.SqlParameter("@CropTypeID", SqlDbType.Int)
        Dim p4 As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim p5 As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p6 As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' YieldUnit is sent as an integer while AgeUnit is text. A YieldUnit value that cannot
        ' convert fails during execution and is caught below.
        Dim p7 As New SqlClient.SqlParameter("@YieldUnit", SqlDbType.Int)
        Dim p8 As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p5.Direction = ParameterDirection.Output
        p8.Direction = ParameterDirection.ReturnValue


        ' The array order differs from the p1..p8 numbering. Each value must be loaded into the
        ' variable whose parameter name matches its column, not by position.
        Dim params() As SqlClient.SqlParameter = _
         {p3, p2, p1, p7, p6, p4, p5, p8}
        Dim sql As String

        If isAdd Then
            sql = "RA_Ref_CropType"
        Else
            sql = "RU_Ref_CropType"
        End If

        'load the values into the parameter objects
        p3.Value = dr.Item("CropTypeID")
        p2.Value = dr.Item("Description")
        p1.Value = dr.Item("AgeUnit")
        p7.Value = dr.Item("YieldUnit")
        p6.Value = dr.Item("UpdateVer")
        p4.Value = dr.Item("Active")

        Dim rowsaffected As Integer

        Dim result As Boolean

        Try
            'execute the insert
            rowsaffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, _
                sql, params)

            ' Success depends only on the return value; a nonzero value puts the procedure's
            ' @ErrorMsg into m_lastError.
            If p8.Value <> 0 Then
                m_lastError = p5.Value
                result = False
            Else
                result = True
            End If
            Return result

        Catch ex As Exception
            ' Exceptions never reach the caller from here; they become False with the procedure
            ' name in the message.
            m_lastError = "Error executing Stored Procedure '" & sql & "' - " & ex.Message
            Return False
        End Try
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean


        'Define parameters for query
        Dim p1 As New SqlClient.SqlParameter("@CropTypeID", SqlDbType.Int)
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
        sql = "RD_Ref_CropType"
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

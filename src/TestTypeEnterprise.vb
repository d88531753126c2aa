''' <summary>
''' Sends add, update and delete requests for TestTypeEnterprise rows to stored procedures, with the
''' same shape as TestType. Each row links a TestTypeID to an EnterpriseID under its own
''' TestTypeEnterpriseID key. A non-zero return code or an exception gives False, with the reason
''' left in m_lastError.
''' </summary>
Public Class TestTypeEnterprise
	Inherits ReferenceUpdateTable
	Public Sub New()
		m_tableName = "TestTypeEnterprise"
		m_IDColumn = "TestTypeEnterpriseID"
	End Sub

    ''' <summary>
    ''' isAdd chooses RA_TestTypeEnterprise or RU_TestTypeEnterprise. Both receive the key, the two
    ''' linked IDs and UpdateVer from the row.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim cmdName As String
        Dim params() As SqlClient.SqlParameter

        If isAdd Then
            cmdName = "RA_TestTypeEnterprise"
        Else
            cmdName = "RU_TestTypeEnterprise"
        End If

        Dim paramTestTypeEnterpriseID As New System.Data.SqlClient.SqlParameter("@TestTypeEnterpriseID", SqlDbType.Int)
        Dim paramTestTypeID As New System.Data.SqlClient.SqlParameter("@TestTypeID", SqlDbType.Int)
        Dim paramEnterpriseID As New System.Data.SqlClient.SqlParameter("@EnterpriseID", SqlDbType.Int)
        Dim paramUpdateVer As New System.Data.SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim paramErrorMsg As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim paramReturnVal As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)


        paramErrorMsg.Direction = ParameterDirection.Output
        paramReturnVal.Direction = ParameterDirection.ReturnValue

        params = New System.Data.SqlClient.SqlParameter() _
      {paramTestTypeEnterpriseID, paramTestTypeID, paramEnterpriseID, paramUpdateVer, paramErrorMsg, paramReturnVal}


        ' These column reads happen before the Try, so a row lacking any of the four columns
        ' raises an exception rather than returning False.
        paramTestTypeEnterpriseID.Value = dr("TestTypeEnterpriseID")
        paramTestTypeID.Value = dr("TestTypeID")
        paramEnterpriseID.Value = dr("EnterpriseID")
        paramUpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer

        Try

            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdName, params)

            ' A non-zero return code copies @ErrorMsg into m_lastError. If the procedure left it
            ' null, CStr throws, and the Catch below replaces the message.
            If paramReturnVal.Value <> 0 Then
                m_lastError = CStr(paramErrorMsg.Value)
                Return False
            End If

            Return True

        Catch exp As Exception
            ' Any failure while executing reports the procedure name, and no partial result is
            ' returned.
            m_lastError = "Error executing Stored Procedure '" & cmdName & "' - " & exp.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletion needs only the TestTypeEnterpriseID key. Success again means a zero return code
    ''' from RD_TestTypeEnterprise.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim ParamID As New System.Data.SqlClient.SqlParameter("@TestTypeEnterpriseID", SqlDbType.Int)
        Dim paramErrorMsg As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim paramReturnVal As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        paramErrorMsg.Direction = ParameterDirection.Output
        paramReturnVal.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = {ParamID, paramErrorMsg, paramReturnVal}
        ParamID.Value = ID
        Dim cmdName As String = "RD_TestTypeEnterprise"
        Dim rowsAffected As Integer

        Try

            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdName, params)

            If paramReturnVal.Value <> 0 Then
                m_lastError = CStr(paramErrorMsg.Value)
                Return False
            End If

            Return True

        Catch exp As Exception
            m_lastError = "Error executing Stored Procedure '" & cmdName & "' - " & exp.Message
            Return False
        End Try

    End Function
End Class

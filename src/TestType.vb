''' <summary>
''' Sends add, update and delete requests for TestType rows to SQL Server stored procedures and
''' reports the outcome as a Boolean, with failure text left in m_lastError. The constructor sets
''' the table name and ID column used by the inherited ReferenceUpdateTable. updateItem copies one
''' DataRow's columns into procedure parameters. deleteItem sends only the key. Both treat a
''' non-zero procedure return value, or any exception during execution, as failure.
''' </summary>
Public Class TestType
	Inherits ReferenceUpdateTable
	Public Sub New()
		m_tableName = "TestType"
		m_IDColumn = "TestTypeID"
	End Sub

    ''' <summary>
    ''' isAdd picks RA_TestType over RU_TestType; both procedures get the same ten parameters, so
    ''' the row must hold all eight columns read below, even when adding.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        Dim cmdName As String
        Dim params() As SqlClient.SqlParameter

        If isAdd Then
            cmdName = "RA_TestType"
        Else
            cmdName = "RU_TestType"
        End If

        Dim paramTestTypeID As New System.Data.SqlClient.SqlParameter("@TestTypeID", SqlDbType.Int)
        Dim paramCode As New System.Data.SqlClient.SqlParameter("@Code", SqlDbType.VarChar, 10)
        Dim paramName As New System.Data.SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 50)
        Dim paramLabID As New System.Data.SqlClient.SqlParameter("@LabID", SqlDbType.Int)
        Dim paramSampleTypeID As New System.Data.SqlClient.SqlParameter("@SampleTypeID", SqlDbType.Int)
        Dim paramTestTypeTypeID As New System.Data.SqlClient.SqlParameter("@TestTypeTypeID", SqlDbType.Int)
        Dim paramActive As New System.Data.SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        ' The row's UpdateVer value is passed in as an input parameter and is never read back from
        ' the procedure.
        Dim paramUpdateVer As New System.Data.SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim paramErrorMsg As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        ' The ReturnValue direction, not the name, is what makes this parameter receive the
        ' procedure's return code.
        Dim paramReturnVal As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)


        paramErrorMsg.Direction = ParameterDirection.Output
        paramReturnVal.Direction = ParameterDirection.ReturnValue

        params = New System.Data.SqlClient.SqlParameter() _
      {paramTestTypeID, paramCode, paramName, paramLabID, paramSampleTypeID, paramTestTypeTypeID, paramActive, paramUpdateVer, paramErrorMsg, paramReturnVal}


        ' These reads sit outside the Try, so a missing column throws to the caller instead of
        ' returning False with m_lastError set.
        paramTestTypeID.Value = dr("TestTypeID")
        paramCode.Value = dr("Code")
        paramName.Value = dr("Name")
        paramLabID.Value = dr("LabID")
        paramSampleTypeID.Value = dr("SampleTypeID")
        paramTestTypeTypeID.Value = dr("TestTypeTypeID")
        paramActive.Value = dr("Active")
        paramUpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer

        Try

            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdName, params)

            ' rowsAffected is ignored; only the return code decides success. For example, a return
            ' of 1 gives False with @ErrorMsg as the error, and 0 gives True.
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

    ''' <summary>
    ''' ID is passed unchanged into an Int parameter for RD_TestType, and the result is judged by
    ''' the same return-code rule as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim ParamID As New System.Data.SqlClient.SqlParameter("@TestTypeID", SqlDbType.Int)
        Dim paramErrorMsg As New System.Data.SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim paramReturnVal As New System.Data.SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)
        paramErrorMsg.Direction = ParameterDirection.Output
        paramReturnVal.Direction = ParameterDirection.ReturnValue
        Dim params() As SqlClient.SqlParameter = {ParamID, paramErrorMsg, paramReturnVal}
        ParamID.Value = ID
        Dim cmdName As String = "RD_TestType"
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

' Wraps the add, update and delete stored procedures for three reference tables, each class a
' subclass of ReferenceUpdateTable. Each class's constructor sets the table name and key column in
' inherited fields. updateItem copies the named columns of a DataRow into typed SqlParameters and
' picks the RA_ (add) or RU_ (update) procedure from its flag. deleteItem sends only the key to
' the RD_ procedure. Both methods run the procedure on the inherited m_cnn through
' SqlHelper.ExecuteNonQuery. They report success as True; on failure they return False and leave
' the reason in m_lastError.
Imports System
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Reference table keyed by a string NAS_AnalyteID (VarChar 50), which also carries an integer
''' AnalyteID among its fields.
''' </summary>
Public Class NAS_Analyte
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        ' Table and key-column names for the inherited base; the key column matches the
        ' @NAS_AnalyteID parameter that deleteItem sends.
        m_tableName = "NAS_Analyte"
        m_IDColumn = "NAS_AnalyteID"
    End Sub

    ''' <summary>
    ''' Builds 11 parameters: nine inputs filled from the row, one output error message and the
    ''' procedure's return value. It runs the add or update procedure and turns a non-zero return
    ''' code or an exception into False with m_lastError set. m_lastError is only written on
    ''' failure, so a caller should read it only after a False result.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Add/Remove Reference Data, return true on success, false otherwise
        Dim paramNASAnalyteID As SqlParameter
        Dim paramName As SqlParameter
        Dim paramType As SqlParameter
        Dim paramUnit As SqlParameter
        Dim paramNASNutrientID As SqlParameter
        Dim paramAbbrName As SqlParameter
        Dim paramOrder As SqlParameter
        Dim paramAnalyteID As SqlParameter
        Dim paramErrorMsg As SqlParameter
        Dim paramRetVal As SqlParameter
        Dim paramUpdateVer As SqlParameter

        Dim params() As SqlParameter
        Dim procName As String
        ' Only the procedure name depends on isAdd; both paths send the same parameter set. For
        ' example, isAdd = True calls "RA_NAS_Analyte" and False calls "RU_NAS_Analyte".
        If (isAdd = True) Then
            procName = "RA_NAS_Analyte"
        Else
            procName = "RU_NAS_Analyte"
        End If

        ' Make up Sql Parameters
        paramNASAnalyteID = New SqlParameter("@NAS_AnalyteID", SqlDbType.VarChar, 50)
        paramName = New SqlParameter("@Name", SqlDbType.VarChar, 255)
        paramType = New SqlParameter("@Type", SqlDbType.VarChar, 50)
        paramUnit = New SqlParameter("@Unit", SqlDbType.VarChar, 50)
        paramNASNutrientID = New SqlParameter("@NAS_NutrientID", SqlDbType.VarChar, 50)
        paramAbbrName = New SqlParameter("@AbbrName", SqlDbType.VarChar, 50)
        paramOrder = New SqlParameter("@AnalyteOrder", SqlDbType.Int)
        paramAnalyteID = New SqlParameter("@AnalyteID", SqlDbType.Int)
        ' UpdateVer is sent as a SQL timestamp (rowversion) value read from the row, so the
        ' procedure receives the row version the caller holds.
        paramUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)


        ' The output message is sized 255 characters and is read only when the return code is
        ' non-zero.
        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        ' The ReturnValue direction makes this parameter receive the procedure's RETURN code
        ' rather than send a value.
        paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue

        ' ReDim takes the upper bound, so 10 gives 11 slots (indices 0 to 10). Adding a parameter
        ' needs this bound raised, or the extra assignment throws IndexOutOfRangeException.
        ReDim params(10)
        params(0) = paramNASAnalyteID
        params(1) = paramName
        params(2) = paramType
        params(3) = paramUnit
        params(4) = paramNASNutrientID
        params(5) = paramAbbrName
        params(6) = paramOrder
        params(7) = paramAnalyteID
        params(8) = paramUpdateVer
        params(9) = paramErrorMsg
        params(10) = paramRetVal

        ' Set parameter values from datarow that represents values to add
        paramNASAnalyteID.Value = dr("NAS_AnalyteID")
        paramName.Value = dr("Name")
        paramType.Value = dr("Type")
        paramUnit.Value = dr("Unit")
        paramNASNutrientID.Value = dr("NAS_NutrientID")
        paramAbbrName.Value = dr("AbbrName")
        paramOrder.Value = dr("AnalyteOrder")
        paramAnalyteID.Value = dr("AnalyteID")
        paramUpdateVer.Value = dr("UpdateVer")
        Try
            ' The affected-row count is not used; success is judged only by the return code below.
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
            ' Zero means success. Any other code takes the procedure's own @ErrorMsg text as the
            ' failure reason.
            If (paramRetVal.Value <> 0) Then
                ' An error occurred, get DB error message from parameter value
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch e As Exception
            ' Exceptions from the call, such as connection or parameter errors, are caught and
            ' reported with the procedure name. For example: "Error executing Stored Procedure
            ' 'RU_NAS_Analyte' - " followed by the exception message.
            m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends only the key plus the error and return parameters to RD_NAS_Analyte. It follows the
    ''' same success and failure rules as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramIDVal As SqlParameter
        Dim paramErrorMsg As SqlParameter
        Dim paramRetVal As SqlParameter

        Dim params() As SqlParameter
        ' The key goes out as VarChar(50), matching this table's string key; ID is sent unchanged
        ' as an Object.
        paramIDVal = New SqlParameter("@NAS_AnalyteID", SqlDbType.VarChar, 50)
        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue

        ReDim params(2)
        params(0) = paramIDVal
        params(1) = paramErrorMsg
        params(2) = paramRetVal
        paramIDVal.Value = ID
        Dim procName As String = "RD_NAS_Analyte"
        Try
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
            If (paramRetVal.Value <> 0) Then
                ' An error occurred, get DB error message from parameter value
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch e As Exception
            m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Reference table keyed by a string NAS_TestTypeID, with LabID, integer SampleTypeID and
''' TestTypeID, and an Active flag.
''' </summary>
Public Class NAS_TestType
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "NAS_TestType"
        m_IDColumn = "NAS_TestTypeID"
    End Sub

    ''' <summary>
    ''' Same flow as NAS_Analyte.updateItem, with seven row-backed inputs plus the error and return
    ''' parameters.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Add/Remove Reference Data, return true on success, false otherwise
        Dim paramNASTestTypeID As SqlParameter
        Dim paramName As SqlParameter
        Dim paramLabID As SqlParameter
        Dim paramSampleTypeID As SqlParameter
        Dim paramActive As SqlParameter
        Dim paramTestTypeID As SqlParameter
        Dim paramErrorMsg As SqlParameter
        Dim paramRetVal As SqlParameter
        Dim paramUpdateVer As SqlParameter

        Dim params() As SqlParameter
        Dim procName As String
        If (isAdd = True) Then
            procName = "RA_NAS_TestType"
        Else
            procName = "RU_NAS_TestType"
        End If

        ' Make up Sql Parameters
        paramNASTestTypeID = New SqlParameter("@NAS_TestTypeID", SqlDbType.VarChar, 50)
        paramName = New SqlParameter("@Name", SqlDbType.VarChar, 50)
        paramLabID = New SqlParameter("@LabID", SqlDbType.VarChar, 50)
        paramSampleTypeID = New SqlParameter("@SampleTypeID", SqlDbType.Int)
        ' Active is sent as a SQL bit, so the row's Active column should hold a Boolean or 0/1
        ' value.
        paramActive = New SqlParameter("@Active", SqlDbType.Bit)
        paramTestTypeID = New SqlParameter("@TestTypeID", SqlDbType.Int)
        paramUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue

        ' An upper bound of 8 gives 9 slots, one for each parameter created above.
        ReDim params(8)
        params(0) = paramNASTestTypeID
        params(1) = paramName
        params(2) = paramLabID
        params(3) = paramSampleTypeID
        params(4) = paramActive
        params(5) = paramTestTypeID
        params(6) = paramUpdateVer
        params(7) = paramErrorMsg
        params(8) = paramRetVal

        ' Set parameter values from datarow that represents values to add
        paramNASTestTypeID.Value = dr("NAS_TestTypeID")
        paramName.Value = dr("Name")
        paramLabID.Value = dr("LabID")
        paramSampleTypeID.Value = dr("SampleTypeID")
        paramActive.Value = dr("Active")
        paramTestTypeID.Value = dr("TestTypeID")
        paramUpdateVer.Value = dr("UpdateVer")

        Try
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
            If (paramRetVal.Value <> 0) Then
                ' An error occurred, get DB error message from parameter value
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch e As Exception
            m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the string key through RD_NAS_TestType. A non-zero return code yields False with
    ''' the procedure's message.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramIDVal As SqlParameter
        Dim paramErrorMsg As SqlParameter
        Dim paramRetVal As SqlParameter

        Dim params() As SqlParameter
        paramIDVal = New SqlParameter("@NAS_TestTypeID", SqlDbType.VarChar, 50)
        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue

        ReDim params(2)
        params(0) = paramIDVal
        params(1) = paramErrorMsg
        params(2) = paramRetVal
        paramIDVal.Value = ID
        Dim procName As String = "RD_NAS_TestType"
        Try
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
            If (paramRetVal.Value <> 0) Then
                ' An error occurred, get DB error message from parameter value
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch e As Exception
            m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Reference table keyed by an integer AnalyteID; it carries type, nutrient, display order, report
''' decimal places and an Active flag.
''' </summary>
Public Class Ref_Analyte
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Analyte"
        ' Unlike the NAS_ tables, the key here is the integer AnalyteID.
        m_IDColumn = "AnalyteID"
    End Sub
    ''' <summary>
    ''' Same add/update flow as the other classes, with ten row-backed inputs plus the error and
    ''' return parameters.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Add/Remove Reference Data, return true on success, false otherwise
        Dim paramActive As SqlParameter
        Dim paramAbbrName As SqlParameter
        Dim paramAnalyteID As SqlParameter
        Dim paramDesc As SqlParameter
        Dim paramAnalyteTypeID As SqlParameter
        Dim paramUnit As SqlParameter
        Dim paramNutrientID As SqlParameter
        Dim paramOrder As SqlParameter
        Dim paramErrorMsg As SqlParameter
        Dim paramRetVal As SqlParameter
        Dim paramUpdateVer As SqlParameter
        Dim paramReportDecimalPlaces As SqlParameter

        Dim params() As SqlParameter
        Dim procName As String
        If (isAdd = True) Then
            procName = "RA_Ref_Analyte"
        Else
            procName = "RU_Ref_Analyte"
        End If

        ' Make up Sql Parameters
        paramAnalyteID = New SqlParameter("@AnalyteID", SqlDbType.Int)
        paramDesc = New SqlParameter("@Description", SqlDbType.VarChar, 255)
        paramAnalyteTypeID = New SqlParameter("@AnalyteTypeID", SqlDbType.Int)
        paramUnit = New SqlParameter("@Unit", SqlDbType.VarChar, 50)
        paramNutrientID = New SqlParameter("@NutrientID", SqlDbType.Int)
        ' AbbrName is declared with length 10 here, compared with 50 in NAS_Analyte.
        paramAbbrName = New SqlParameter("@AbbrName", SqlDbType.VarChar, 10)
        paramOrder = New SqlParameter("@AnalyteOrder", SqlDbType.Int)
        paramReportDecimalPlaces = New SqlParameter("@ReportDecimalPlaces", SqlDbType.Int)
        paramUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        paramActive = New SqlParameter("@Active", SqlDbType.Bit)

        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue

        ' An upper bound of 11 gives 12 slots: ten inputs, the error message and the return value.
        ReDim params(11)
        params(0) = paramAnalyteID
        params(1) = paramDesc
        params(2) = paramAnalyteTypeID
        params(3) = paramUnit
        params(4) = paramNutrientID
        params(5) = paramAbbrName
        params(6) = paramOrder
        params(7) = paramReportDecimalPlaces
        params(8) = paramUpdateVer
        params(9) = paramActive
        params(10) = paramErrorMsg
        params(11) = paramRetVal

        ' Set parameter values from datarow that represents values to add
        paramAnalyteID.Value = dr("AnalyteID")
        paramDesc.Value = dr("Description")
        paramAnalyteTypeID.Value = dr("AnalyteTypeID")
        paramUnit.Value = dr("Unit")
        paramNutrientID.Value = dr("NutrientID")
        paramAbbrName.Value = dr("AbbrName")
        paramOrder.Value = dr("AnalyteOrder")
        paramReportDecimalPlaces.Value = dr("ReportDecimalPlaces")
        paramUpdateVer.Value = dr("UpdateVer")
        paramActive.Value = dr("Active")
        Try
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
            If (paramRetVal.Value <> 0) Then
                ' An error occurred, get DB error message from parameter value
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch e As Exception
            m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes by AnalyteID through RD_Ref_Analyte.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim paramIDVal As SqlParameter
        Dim paramErrorMsg As SqlParameter
        Dim paramRetVal As SqlParameter

        Dim params() As SqlParameter
        ' Integer key parameter, so ID should convert to an Int.
        paramIDVal = New SqlParameter("@AnalyteID", SqlDbType.Int)
        paramErrorMsg = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        paramRetVal = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        paramErrorMsg.Direction = ParameterDirection.Output
        paramRetVal.Direction = ParameterDirection.ReturnValue

        ReDim params(2)
        params(0) = paramIDVal
        params(1) = paramErrorMsg
        params(2) = paramRetVal
        paramIDVal.Value = ID
        Dim procName As String = "RD_Ref_Analyte"
        Try
            Dim RowCount As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, procName, params)
            If (paramRetVal.Value <> 0) Then
                ' An error occurred, get DB error message from parameter value
                m_lastError = paramErrorMsg.Value
                Return False
            End If
            Return True
        Catch e As Exception
            m_lastError = "Error executing Stored Procedure '" + procName + "' - " + e.Message
            Return False
        End Try
    End Function
End Class

' Maps rows of five reference tables onto stored procedures. Each class inherits
' ReferenceUpdateTable, records its table and key column names in its constructor, and overrides
' updateItem and deleteItem. updateItem copies named columns from a DataRow into typed
' SqlParameters and calls the add procedure (RA_ prefix) when isAdd is True, otherwise the update
' procedure (RU_ prefix). deleteItem passes only the key to the RD_ procedure. Every call goes
' through SqlHelper.ExecuteNonQuery on the inherited m_cnn, and a nonzero return value or a caught
' exception yields False, with the reason left in the inherited m_lastError for the caller to
' read.
Imports System.Data.SqlClient
''' <summary>
''' Binding is by name on both sides. The DataRow must have columns named exactly as read below, and
''' the stored procedures must declare parameters with the same names, or the call fails.
''' </summary>
Public Class Ref_GrowthStage
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_GrowthStage"
        m_IDColumn = "GrowthStageID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim sqlParamID As New SqlParameter("@GrowthStageID", SqlDbType.Int)
        Dim sqlParamDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim sqlParamActive As New SqlParameter("@Active", SqlDbType.Bit)
        ' The row's UpdateVer value is sent back unchanged as a timestamp parameter, so the
        ' procedure receives the version value the caller's row holds.
        Dim sqlParamUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' An output varchar parameter needs an explicit size for SqlClient to accept it. At 255,
        ' any longer message from the procedure arrives cut to 255 characters.
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        ' For a ReturnValue parameter the name plays no part in matching. SqlClient fills it from
        ' the procedure's RETURN statement.
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' The directions must be set before execution. Otherwise both parameters are treated as
        ' inputs and their values are never read back after the call.
        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        ' Each parameter must appear in this array to be attached to the command. A parameter that
        ' is declared and filled but left out here is never sent.
        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamDescription, sqlParamActive, sqlParamUpdateVer, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        ' Only the procedure name depends on isAdd. The same parameter set, including
        ' @GrowthStageID and @UpdateVer, is sent for both add and update.
        If isAdd Then
            sProc = "RA_Ref_GrowthStage"
        Else
            sProc = "RU_Ref_GrowthStage"
        End If

        ' These row lookups run before the Try. A missing column therefore throws out of
        ' updateItem instead of producing False. A DBNull in the row is sent to the procedure as
        ' SQL NULL.
        sqlParamID.Value = dr("GrowthStageID")
        sqlParamDescription.Value = dr("Description")
        sqlParamActive.Value = dr("Active")
        sqlParamUpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            ' The output and return-value parameters hold the procedure's results only after this
            ' call completes, which is why they are read after it and not before.
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)

            ' Zero is the only success value. Any other integer, positive or negative, is treated
            ' as failure, and whatever the procedure wrote to @ErrorMsg becomes m_lastError.
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            ' Connection failures, SQL errors and failed parameter conversions all land here. The
            ' procedure name is added so the message shows which of the RA, RU or RD procedures
            ' failed.
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes by key alone. ID is an Object, so it is converted to Int only when the command
    ''' executes. A value that cannot be converted raises an exception inside the Try, and the
    ''' method returns False.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim sqlParamID As New SqlParameter("@GrowthStageID", SqlDbType.Int)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamError, sqlParamReturnValue}
        sqlParamID.Value = ID

        ' Delete has a single fixed procedure and uses the same return-value and @ErrorMsg
        ' convention as updateItem.
        Dim sProc As String = "RD_Ref_GrowthStage"

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Has the widest column set in this file. The column list below must stay in step with both the
''' Ref_Lab DataRow schema and the RA_ and RU_ procedure signatures.
''' </summary>
Public Class Ref_Lab
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' The key column name LabID is also the parameter name that deleteItem sends.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_Lab"
        m_IDColumn = "LabID"
    End Sub

    ''' <summary>
    ''' Sends 21 row columns plus the error and return-value parameters, and uses the same success
    ''' rule as the other updateItem overrides: return value 0 gives True, anything else or an
    ''' exception gives False.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim sqlParamID As New SqlParameter("@LabID", SqlDbType.Int)
        Dim sqlParamCode As New SqlParameter("@Code", SqlDbType.VarChar, 10)
        Dim sqlParamLabName As New SqlParameter("@LabName", SqlDbType.VarChar, 50)
        Dim sqlParamContactOrganisation As New SqlParameter("@ContactOrganisation", SqlDbType.VarChar, 50)
        Dim sqlParamContactPerson As New SqlParameter("@ContactPerson", SqlDbType.VarChar, 50)
        Dim sqlParamAddress As New SqlParameter("@Address", SqlDbType.VarChar, 255)
        Dim sqlParamCity As New SqlParameter("@City", SqlDbType.VarChar, 50)
        Dim sqlParamPostCode As New SqlParameter("@PostCode", SqlDbType.VarChar, 20)
        Dim sqlParamState As New SqlParameter("@State", SqlDbType.VarChar, 20)
        Dim sqlParamCountry As New SqlParameter("@Country", SqlDbType.VarChar, 50)
        Dim sqlParamPhone As New SqlParameter("@Phone", SqlDbType.VarChar, 30)
        Dim sqlParamFax As New SqlParameter("@Fax", SqlDbType.VarChar, 30)
        Dim sqlParamEmail As New SqlParameter("@Email", SqlDbType.VarChar, 50)
        ' Notes uses the Text type with no size, so its length is not capped on the client side,
        ' unlike the VarChar fields above.
        Dim sqlParamNotes As New SqlParameter("@Notes", SqlDbType.Text)
        Dim sqlParamUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim sqlParamActive As New SqlParameter("@Active", SqlDbType.Bit)

        ' These five columns are bound exactly like the rest. A row that lacks any of them throws
        ' when its value is read below, before the procedure is called.
        Dim sqlParamImportAliasRegEx As New SqlParameter("@ImportAliasRegEx", SqlDbType.VarChar, 50)
        Dim sqlParamAnalyteID_SoilTextureIn As New SqlParameter("@AnalyteID_SoilTextureIn", SqlDbType.Int)
        Dim sqlParamAnalyteID_SoilTextureOut As New SqlParameter("@AnalyteID_SoilTextureOut", SqlDbType.Int)
        Dim sqlParamAnalyteID_SoilColourIn As New SqlParameter("@AnalyteID_SoilColourIn", SqlDbType.Int)
        Dim sqlParamAnalyteID_SoilColourOut As New SqlParameter("@AnalyteID_SoilColourOut", SqlDbType.Int)

        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        ' All 23 parameters must be listed here. Adding a column means declaring its parameter,
        ' adding it to this array and filling it from the row; skipping any of these steps leaves
        ' it unsent or unset.
        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamCode, sqlParamLabName, sqlParamContactOrganisation, sqlParamContactPerson, _
        sqlParamAddress, sqlParamCity, sqlParamPostCode, sqlParamState, sqlParamCountry, sqlParamPhone, _
        sqlParamFax, sqlParamEmail, sqlParamNotes, sqlParamUpdateVer, sqlParamActive, sqlParamImportAliasRegEx, _
        sqlParamAnalyteID_SoilTextureIn, sqlParamAnalyteID_SoilTextureOut, sqlParamAnalyteID_SoilColourIn, sqlParamAnalyteID_SoilColourOut, _
        sqlParamError, sqlParamReturnValue}

        Dim sProc As String

        If isAdd Then
            sProc = "RA_Ref_Lab"
        Else
            sProc = "RU_Ref_Lab"
        End If

        ' Values are copied from the row as they are, with no checks. Empty, null or too-long
        ' values are left for SqlClient and the procedure to handle.
        sqlParamID.Value = dr("LabID")
        sqlParamCode.Value = dr("Code")
        sqlParamLabName.Value = dr("LabName")
        sqlParamContactOrganisation.Value = dr("ContactOrganisation")
        sqlParamContactPerson.Value = dr("ContactPerson")
        sqlParamAddress.Value = dr("Address")
        sqlParamCity.Value = dr("City")
        sqlParamPostCode.Value = dr("PostCode")
        sqlParamState.Value = dr("State")
        sqlParamCountry.Value = dr("Country")
        sqlParamPhone.Value = dr("Phone")
        sqlParamFax.Value = dr("Fax")
        sqlParamEmail.Value = dr("Email")
        sqlParamNotes.Value = dr("Notes")
        sqlParamUpdateVer.Value = dr("UpdateVer")
        sqlParamActive.Value = dr("Active")

        sqlParamImportAliasRegEx.Value = dr("ImportAliasRegEx")
        sqlParamAnalyteID_SoilTextureIn.Value = dr("AnalyteID_SoilTextureIn")
        sqlParamAnalyteID_SoilTextureOut.Value = dr("AnalyteID_SoilTextureOut")
        sqlParamAnalyteID_SoilColourIn.Value = dr("AnalyteID_SoilColourIn")
        sqlParamAnalyteID_SoilColourOut.Value = dr("AnalyteID_SoilColourOut")


        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)

            ' On failure, m_lastError takes the procedure's own message rather than one built
            ' here.
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim sqlParamID As New SqlParameter("@LabID", SqlDbType.Int)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        sqlParamID.Value = ID
        ' The procedure name is fixed before the Try so the catch block can include it in
        ' m_lastError.
        sProc = "RD_Ref_Lab"

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Each row holds a key, an Enum string, a description, an active flag, a version value and a
''' DecimalPlaces integer. All of them except the key are read from the row by name.
''' </summary>
Public Class Ref_LabCalc
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_LabCalc"
        m_IDColumn = "LabCalcID"
    End Sub

    ''' <summary>
    ''' Works like the other updateItem overrides. isAdd picks RA_Ref_LabCalc or RU_Ref_LabCalc, and
    ''' the result is True only for return value 0.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim sqlParamID As New SqlParameter("@LabCalcID", SqlDbType.Int)
        Dim sqlParamEnum As New SqlParameter("@Enum", SqlDbType.VarChar, 50)
        Dim sqlParamDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim sqlParamActive As New SqlParameter("@Active", SqlDbType.Bit)
        Dim sqlParamUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' DecimalPlaces is passed as Int. The row value must be convertible to an integer when the
        ' command executes, or the exception is caught and False is returned.
        Dim sqlParamDecimalPlaces As New SqlParameter("@DecimalPlaces", SqlDbType.Int)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        ' The last two entries are the output message and the return value, which are read back
        ' after execution.
        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamEnum, sqlParamDescription, sqlParamActive, sqlParamUpdateVer, _
                                                            sqlParamDecimalPlaces, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        If isAdd Then
            sProc = "RA_Ref_LabCalc"
        Else
            sProc = "RU_Ref_LabCalc"
        End If

        ' The Enum column maps to an @Enum parameter of up to 50 characters. A longer value is
        ' sent cut to that size by SqlClient.
        sqlParamID.Value = dr("LabCalcID")
        sqlParamEnum.Value = dr("Enum")
        sqlParamDescription.Value = dr("Description")
        sqlParamActive.Value = dr("Active")
        sqlParamUpdateVer.Value = dr("UpdateVer")
        sqlParamDecimalPlaces.Value = dr("DecimalPlaces")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)

            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes one LabCalc row by key through RD_Ref_LabCalc. Any checks on rows that refer to it
    ''' are up to the procedure, and its verdict is reported through the return value.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim sqlParamID As New SqlParameter("@LabCalcID", SqlDbType.Int)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        sqlParamID.Value = ID
        ' Zero from the procedure gives True. Anything else copies @ErrorMsg into m_lastError.
        sProc = "RD_Ref_LabCalc"

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Each row holds its own key plus a LabID, a LabCalcID and an AnalyteID, all integers read from
''' the row, together with a version value.
''' </summary>
Public Class Ref_LabCalcAnalyte
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_LabCalcAnalyte"
        m_IDColumn = "LabCalcAnalyteID"
    End Sub

    ''' <summary>
    ''' Sends the three related IDs with the row's key and UpdateVer. For example, a row with LabID
    ''' 2, LabCalcID 5 and AnalyteID 9 sends those three integers unchanged to the RA_ or RU_
    ''' procedure.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim sqlParamID As New SqlParameter("@LabCalcAnalyteID", SqlDbType.Int)
        Dim sqlParamLabID As New SqlParameter("@LabID", SqlDbType.Int)
        Dim sqlParamLabCalcID As New SqlParameter("@LabCalcID", SqlDbType.Int)
        Dim sqlParamAnalyteID As New SqlParameter("@AnalyteID", SqlDbType.Int)
        Dim sqlParamUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamLabID, sqlParamLabCalcID, sqlParamAnalyteID, sqlParamUpdateVer, _
                                                                sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        If isAdd Then
            sProc = "RA_Ref_LabCalcAnalyte"
        Else
            sProc = "RU_Ref_LabCalcAnalyte"
        End If

        sqlParamID.Value = dr("LabCalcAnalyteID")
        ' A DBNull in any of these ID columns is sent as SQL NULL. Whether that is allowed is
        ' decided by the procedure, which reports it through its return value.
        sqlParamLabID.Value = dr("LabID")
        sqlParamLabCalcID.Value = dr("LabCalcID")
        sqlParamAnalyteID.Value = dr("AnalyteID")
        sqlParamUpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)

            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by LabCalcAnalyteID only. The LabID, LabCalcID and AnalyteID values are not sent.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim sqlParamID As New SqlParameter("@LabCalcAnalyteID", SqlDbType.Int)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        sqlParamID.Value = ID
        sProc = "RD_Ref_LabCalcAnalyte"

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Each row holds a description, three application index values labelled N, P and K, and a version
''' value. Unlike the other tables in this file, it has no Active column.
''' </summary>
Public Class Ref_ManureApplication
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_ManureApplication"
        m_IDColumn = "ManureApplicationID"
    End Sub

    ''' <summary>
    ''' Sends the key, description, the three index values and UpdateVer to RA_Ref_ManureApplication
    ''' or RU_Ref_ManureApplication. Success and failure follow the same return-value rule as the
    ''' other classes.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim sqlParamID As New SqlParameter("@ManureApplicationID", SqlDbType.Int)
        Dim sqlParamDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim sqlParamApplicationIndexN As New SqlParameter("@ApplicationIndexN", SqlDbType.Decimal, 18, 2)
        Dim sqlParamApplicationIndexP As New SqlParameter("@ApplicationIndexP", SqlDbType.Decimal, 18, 2)
        Dim sqlparamApplicationIndexK As New SqlParameter("@ApplicationIndexK", SqlDbType.Decimal, 18, 2)
        Dim sqlParamUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamDescription, sqlParamApplicationIndexN, sqlParamApplicationIndexP, _
        sqlparamApplicationIndexK, sqlParamUpdateVer, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        If isAdd Then
            sProc = "RA_Ref_ManureApplication"
        Else
            sProc = "RU_Ref_ManureApplication"
        End If

        ' The index values are copied from the row as they are. Their types are set by the DataRow
        ' columns, not converted here.
        sqlParamID.Value = dr("ManureApplicationID")
        sqlParamDescription.Value = dr("Description")
        sqlParamApplicationIndexN.Value = dr("ApplicationIndexN")
        sqlParamApplicationIndexP.Value = dr("ApplicationIndexP")
        sqlparamApplicationIndexK.Value = dr("ApplicationIndexK")
        sqlParamUpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)

            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim sqlParamID As New SqlParameter("@ManureApplicationID", SqlDbType.Int)
        Dim sqlParamError As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim sqlParamReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        sqlParamError.Direction = ParameterDirection.Output
        sqlParamReturnValue.Direction = ParameterDirection.ReturnValue

        Dim sqlParam() As SqlParameter = New SqlParameter() {sqlParamID, sqlParamError, sqlParamReturnValue}
        Dim sProc As String

        sqlParamID.Value = ID
        sProc = "RD_Ref_ManureApplication"

        Dim rowsAffected As Integer
        Try
            ' The output message is read only when the return value is nonzero. On success,
            ' m_lastError keeps whatever it held before.
            rowsAffected = SqlHelper.ExecuteNonQuery(Me.m_cnn, CommandType.StoredProcedure, sProc, sqlParam)
            If sqlParamReturnValue.Value <> 0 Then
                Me.m_lastError = sqlParamError.Value
                Return False
            Else
                Return True
            End If
        Catch e As Exception
            ' Exceptions are caught and turned into a False result with a message, so a caller of
            ' deleteItem sees a Boolean rather than an exception.
            Me.m_lastError = "Error executing Stored Procedure '" & sProc & "' - " & e.Message
            Return False
        End Try
    End Function
End Class

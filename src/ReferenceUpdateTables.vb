' Six lookup tables are each mapped onto three stored procedures: an RA_ procedure that adds a
' row, an RU_ procedure that updates one, and an RD_ procedure that deletes one by key. Each
' updateItem copies named columns from a DataRow into typed SqlParameters and picks the add or
' update procedure from isAdd. It then runs that procedure through SqlHelper on the inherited
' connection m_cnn. The procedure's integer return status decides the outcome. Zero is success;
' anything else copies the @ErrorMsg output into the inherited m_lastError and returns False.
' Exceptions raised during execution also become False, with a message naming the procedure, so
' callers check the Boolean first and read m_lastError only after a False.
Imports System.Data.SqlClient

''' <summary>
''' Handles the Ref_Season table, whose rows carry only a key, a description and a row version.
''' </summary>
Public Class Ref_Season
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Records the table name and key column in inherited fields; the key name matches both the
    ''' DataRow column and the procedure parameter used below.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_Season"
        m_IDColumn = "SeasonID"
    End Sub


    ''' <summary>
    ''' Serves both inserts and updates with the same parameter set, so the row must hold SeasonID,
    ''' Description and UpdateVer even when adding.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Update values for the Ref_Season item
        Dim pSeasonID As SqlParameter = New SqlParameter("@SeasonID", SqlDbType.Int)
        ' An explicit Size of 20 caps what is transmitted: a 25-character description reaches the
        ' procedure as its first 20 characters.
        Dim pDescription As SqlParameter = New SqlParameter("@Description", SqlDbType.VarChar, 20)
        ' Timestamp is SQL Server's rowversion type; the procedure receives whatever version value
        ' the DataRow currently holds.
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' Output only: the procedure fills it with error text, and it is read only when the return
        ' status is non-zero.
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        ' Its Direction is ReturnValue, so it is not sent as an argument and only receives the
        ' procedure's RETURN status.
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        ' SqlClient binds stored-procedure parameters by name, so this array order need not match
        ' the procedure's declaration order.
        Dim cmdParms() As SqlParameter = {pSeasonID, pDescription, pUpdateVer, pErrorMsg, pRetVal}
        Dim sSQL As String

        If (isAdd) Then
            sSQL = "RA_Ref_Season"
        Else
            sSQL = "RU_Ref_Season"
        End If

        ' These reads happen before the Try, so a row lacking one of these columns raises its
        ' exception to the caller instead of setting m_lastError; a DBNull value is sent as SQL
        ' NULL.
        pSeasonID.Value = dr("SeasonID")
        pDescription.Value = dr("Description")
        pUpdateVer.Value = dr("UpdateVer")

        Try
            ' retVal receives the affected-row count, but success is judged by the return status
            ' parameter below, not by that count.
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' A status of 0 returns True; any other value, for example 1, returns False with the
            ' procedure's own @ErrorMsg text as the message.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            ' m_lastError is written only on failure, so a successful call leaves whatever text an
            ' earlier failure stored there.
            Return True
        Catch ex As Exception
            ' Connection, timeout and SQL errors land here and produce text such as Error
            ' executing Stored Procedure 'RU_Ref_Season' - followed by the exception message.
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key alone; ID is passed through unchanged to an Int parameter, so it must be
    ''' convertible to an integer when the command runs.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pSeasonId As SqlParameter = New SqlParameter("@SeasonID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSeasonId, pErrorMsg, pRetVal}
        pSeasonId.Value = ID
        Dim sSQL As String

        sSQL = "RD_Ref_Season"

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' Same return-status contract as updateItem: a non-zero status returns False with the
            ' procedure's @ErrorMsg text.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Follows the Ref_Season pattern, with an extra Active flag carried on every add and update.
''' </summary>
Public Class Ref_SoilColour
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Sets the table and key names this subclass works with, in the same inherited fields as the
    ''' other classes.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_SoilColour"
        m_IDColumn = "SoilColourID"
    End Sub


    ''' <summary>
    ''' Sends the key, Description, Active and the row version to either RA_Ref_SoilColour or
    ''' RU_Ref_SoilColour.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Update values for the Ref_SoilColour item
        Dim pSoilColourID As SqlParameter = New SqlParameter("@SoilColourID", SqlDbType.Int)
        Dim pDescription As SqlParameter = New SqlParameter("@Description", SqlDbType.VarChar, 20)
        Dim pActive As SqlParameter = New SqlParameter("@Active", SqlDbType.Bit)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSoilColourID, pDescription, pActive, pUpdateVer, pErrorMsg, pRetVal}
        Dim sSQL As String

        If (isAdd) Then
            sSQL = "RA_Ref_SoilColour"
        Else
            sSQL = "RU_Ref_SoilColour"
        End If

        pSoilColourID.Value = dr("SoilColourID")
        pDescription.Value = dr("Description")
        ' Active must exist as a column in the row for both add and update; a DBNull there is sent
        ' as NULL.
        pActive.Value = dr("Active")
        pUpdateVer.Value = dr("UpdateVer")

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' A non-zero return status means the procedure reported failure, and its message
            ' becomes m_lastError.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only SoilColourID is sent; Active and the row version take no part in deleting.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pSoilColourId As SqlParameter = New SqlParameter("@SoilColourID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSoilColourId, pErrorMsg, pRetVal}
        pSoilColourId.Value = ID
        Dim sSQL As String

        sSQL = "RD_Ref_SoilColour"

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Any exception, including a failed conversion of ID to Int, is reported here with
            ' RD_Ref_SoilColour named in the message.
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Extends the pattern with three decimal measures, ClayPercent, ADMCPercent and ECseConvFactor,
''' which are sent with every add and update.
''' </summary>
Public Class Ref_SoilTexture
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Records Ref_SoilTexture and its SoilTextureID key column in the inherited fields.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_SoilTexture"
        m_IDColumn = "SoilTextureID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Update values for the Ref_SoilTexture item
        Dim pSoilTextureID As SqlParameter = New SqlParameter("@SoilTextureID", SqlDbType.Int)
        Dim pDescription As SqlParameter = New SqlParameter("@Description", SqlDbType.VarChar, 20)
        Dim pActive As SqlParameter = New SqlParameter("@Active", SqlDbType.Bit)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pClayPercent As SqlParameter = New SqlParameter("@ClayPercent", SqlDbType.Decimal, 18, 2)
        Dim pADMCPercent As SqlParameter = New SqlParameter("@ADMCPercent", SqlDbType.Decimal, 18, 2)
        Dim pECseConvFactor As SqlParameter = New SqlParameter("@ECseConvFactor", SqlDbType.Decimal, 18, 2)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        ' Nine parameters: seven filled from the row, plus the error-message output and the return
        ' status.
        Dim cmdParms() As SqlParameter = {pSoilTextureID, pDescription, pActive, pUpdateVer, pClayPercent, pADMCPercent, pECseConvFactor, pErrorMsg, pRetVal}
        Dim sSQL As String

        If (isAdd) Then
            sSQL = "RA_Ref_SoilTexture"
        Else
            sSQL = "RU_Ref_SoilTexture"
        End If

        pSoilTextureID.Value = dr("SoilTextureID")
        pDescription.Value = dr("Description")
        pActive.Value = dr("Active")
        pUpdateVer.Value = dr("UpdateVer")
        ' The three decimal values come straight from the row; a missing column throws before the
        ' procedure runs, and a DBNull goes through as NULL.
        pClayPercent.Value = dr("ClayPercent")
        pADMCPercent.Value = dr("ADMCPercent")
        pECseConvFactor.Value = dr("ECseConvFactor")

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' Success requires a zero status; otherwise the procedure's @ErrorMsg text is kept for
            ' the caller.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a texture by SoilTextureID only; the decimal measures play no part.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pSoilTextureId As SqlParameter = New SqlParameter("@SoilTextureID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSoilTextureId, pErrorMsg, pRetVal}
        pSoilTextureId.Value = ID
        Dim sSQL As String

        sSQL = "RD_Ref_SoilTexture"

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' The procedure name RD_Ref_SoilTexture is included so the caller can tell which
            ' delete failed.
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Carries the same columns as Ref_SoilColour; UpdateVer is listed before Active here, which
''' binding by name makes harmless.
''' </summary>
Public Class Ref_SoilType
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Records Ref_SoilType and its SoilTypeID key column in the inherited fields.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_SoilType"
        m_IDColumn = "SoilTypeID"
    End Sub


    ''' <summary>
    ''' Chooses RA_Ref_SoilType when isAdd is True and RU_Ref_SoilType otherwise; the parameters are
    ''' identical for both.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Update values for the Ref_SoilType item
        Dim pSoilTypeID As SqlParameter = New SqlParameter("@SoilTypeID", SqlDbType.Int)
        Dim pDescription As SqlParameter = New SqlParameter("@Description", SqlDbType.VarChar, 20)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pActive As SqlParameter = New SqlParameter("@Active", SqlDbType.Bit)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSoilTypeID, pDescription, pUpdateVer, pActive, pErrorMsg, pRetVal}
        Dim sSQL As String

        If (isAdd) Then
            sSQL = "RA_Ref_SoilType"
        Else
            sSQL = "RU_Ref_SoilType"
        End If

        pSoilTypeID.Value = dr("SoilTypeID")
        pDescription.Value = dr("Description")
        pUpdateVer.Value = dr("UpdateVer")
        ' Active is read last here, but every column read still happens before the Try, so a
        ' missing column escapes to the caller.
        pActive.Value = dr("Active")

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' A zero status is the only success case; any other status turns the @ErrorMsg output
            ' into m_lastError.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a soil type by SoilTypeID alone, with the same status and exception handling as the
    ''' other deletes.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pSoilTypeId As SqlParameter = New SqlParameter("@SoilTypeID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSoilTypeId, pErrorMsg, pRetVal}
        pSoilTypeId.Value = ID
        Dim sSQL As String

        sSQL = "RD_Ref_SoilType"

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Rows hold a Sugar_NMineralisationIndexID, a YieldPotential, an AdjustedRate and a
''' LastUpdatedDate besides the key and row version, and have no Description column.
''' </summary>
Public Class Ref_Sugar_AdjustedNRate
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Records Ref_Sugar_AdjustedNRate and its Sugar_AdjustedNRateID key column in the inherited
    ''' fields.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_Sugar_AdjustedNRate"
        m_IDColumn = "Sugar_AdjustedNRateID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Update values for the Ref_Sugar_AdjustedNRate item
        Dim pSugar_AdjustedNRateID As SqlParameter = New SqlParameter("@Sugar_AdjustedNRateID", SqlDbType.Int)
        ' An Int parameter, so the row's Sugar_NMineralisationIndexID value must convert to an
        ' integer when the command runs.
        Dim pSugar_NMineralisationIndexID As SqlParameter = New SqlParameter("@Sugar_NMineralisationIndexID", SqlDbType.Int)
        Dim pYieldPotential As SqlParameter = New SqlParameter("@YieldPotential", SqlDbType.Decimal, 18, 2)
        Dim pAdjustedRate As SqlParameter = New SqlParameter("@AdjustedRate", SqlDbType.Decimal, 18, 2)
        ' LastUpdatedDate is taken from the row, not generated here, so whatever the DataRow
        ' holds, including DBNull, is what the procedure receives.
        Dim pLastUpdatedDate As SqlParameter = New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        ' Eight parameters: six filled from the row, plus the error-message output and the return
        ' status.
        Dim cmdParms() As SqlParameter = {pSugar_AdjustedNRateID, pSugar_NMineralisationIndexID, pYieldPotential, pAdjustedRate, pLastUpdatedDate, pUpdateVer, pErrorMsg, pRetVal}
        Dim sSQL As String

        If (isAdd) Then
            sSQL = "RA_Ref_Sugar_AdjustedNRate"
        Else
            sSQL = "RU_Ref_Sugar_AdjustedNRate"
        End If

        pSugar_AdjustedNRateID.Value = dr("Sugar_AdjustedNRateID")
        pSugar_NMineralisationIndexID.Value = dr("Sugar_NMineralisationIndexID")
        pYieldPotential.Value = dr("YieldPotential")
        pAdjustedRate.Value = dr("AdjustedRate")
        pLastUpdatedDate.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' On a non-zero status, the @ErrorMsg output becomes the failure text returned to the
            ' caller through m_lastError.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by Sugar_AdjustedNRateID only; the linked index ID and the rates are not sent.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pSugar_AdjustedNRateId As SqlParameter = New SqlParameter("@Sugar_AdjustedNRateID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSugar_AdjustedNRateId, pErrorMsg, pRetVal}
        pSugar_AdjustedNRateId.Value = ID
        Dim sSQL As String

        sSQL = "RD_Ref_Sugar_AdjustedNRate"

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' The exception message is prefixed with RD_Ref_Sugar_AdjustedNRate so the failing
            ' procedure is identifiable.
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Its Description allows 50 characters rather than 20, and its rows carry a LastUpdatedDate but no
''' Active flag.
''' </summary>
Public Class Ref_Sugar_CropClass
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Records Ref_Sugar_CropClass and its Sugar_CropClassID key column in the inherited fields.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_Sugar_CropClass"
        m_IDColumn = "Sugar_CropClassID"
    End Sub


    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
        'Update values for the Ref_Sugar_CropClass item
        Dim pSugar_CropClassID As SqlParameter = New SqlParameter("@Sugar_CropClassID", SqlDbType.Int)
        ' With Size 50, a 60-character description is cut to its first 50 characters before
        ' sending.
        Dim pDescription As SqlParameter = New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pLastUpdatedDate As SqlParameter = New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        Dim pUpdateVer As SqlParameter = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSugar_CropClassID, pDescription, pLastUpdatedDate, pUpdateVer, pErrorMsg, pRetVal}
        Dim sSQL As String

        If (isAdd) Then
            sSQL = "RA_Ref_Sugar_CropClass"
        Else
            sSQL = "RU_Ref_Sugar_CropClass"
        End If

        pSugar_CropClassID.Value = dr("Sugar_CropClassID")
        pDescription.Value = dr("Description")
        ' LastUpdatedDate is passed through from the row exactly as the caller left it.
        pLastUpdatedDate.Value = dr("LastUpdatedDate")
        pUpdateVer.Value = dr("UpdateVer")

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            ' A non-zero status marks failure, and the procedure's own error text is kept in
            ' m_lastError.
            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a crop class by its key alone, returning False and setting m_lastError on a non-zero
    ''' status or an exception.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim pSugar_CropClassId As SqlParameter = New SqlParameter("@Sugar_CropClassID", SqlDbType.Int)
        Dim pErrorMsg As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pRetVal As SqlParameter = New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        pErrorMsg.Direction = ParameterDirection.Output
        pRetVal.Direction = ParameterDirection.ReturnValue

        Dim cmdParms() As SqlParameter = {pSugar_CropClassId, pErrorMsg, pRetVal}
        pSugar_CropClassId.Value = ID
        Dim sSQL As String

        sSQL = "RD_Ref_Sugar_CropClass"

        Try
            Dim retVal As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sSQL, cmdParms)

            If (pRetVal.Value <> 0) Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' This last catch mirrors every other method: no exception escapes once execution
            ' starts, and only the Boolean and m_lastError report the outcome.
            m_lastError = "Error executing Stored Procedure '" & sSQL & "' - " & ex.Message
            Return False
        End Try
    End Function
End Class

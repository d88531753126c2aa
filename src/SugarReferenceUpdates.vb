' Maps rows of five sugar reference tables onto stored procedure calls. Each class sets the
' inherited table and key column names in its constructor. It then overrides updateItem, which
' copies a DataRow's columns into SqlParameters and runs an add or update procedure chosen by
' isAdd, and deleteItem, which passes only the key to a delete procedure. Every call goes through
' SqlHelper.ExecuteNonQuery on the inherited m_cnn connection. A nonzero procedure return value or
' a thrown exception becomes a False result, with the reason left in the inherited m_lastError.
' Option Strict Off lets the Object-typed parameter values be compared with 0 and assigned to
' m_lastError without explicit casts.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports C1.C1Zip
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Reference rows for mill by-product credits, each tying a crop cycle and nutrient to an
''' AppRate_From to AppRate_To range, a credit rate and the ApplyNoNutrient bit.
''' </summary>
Public Class Ref_Sugar_MillByProduct_Credit
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        ' m_IDColumn names the same column that updateItem reads for its key parameter, so the two
        ' must stay in step if either is renamed.
        m_tableName = "Ref_Sugar_MillByProduct_Credit"
        m_IDColumn = "Sugar_MillByProduct_CreditID"
    End Sub

    ''' <summary>
    ''' Runs one add or update for dr and returns True only when the procedure runs without an
    ''' exception and returns 0. The column reads below sit outside the Try, so a DataRow that lacks
    ''' one of these column names, or a dr of Nothing, throws to the caller instead of being
    ''' recorded in m_lastError.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        ' VB array bounds are upper indexes, so (11) holds 12 slots: eight data columns, the two
        ' versioning values, the error message and the return value. Adding a column means raising
        ' this bound and filling one more index below.
        Dim sqlArguments(11) As SqlParameter
        Dim sprocName As String
        ' True selects the RA_ insert procedure and False the RU_ update procedure; both receive
        ' the same parameter list.
        If (isAdd = True) Then
            sprocName = "RA_Ref_Sugar_MillByProduct_Credit"
        Else
            sprocName = "RU_Ref_Sugar_MillByProduct_Credit"
        End If
        ' Values are copied from dr as stored, and a DBNull column reaches the procedure as SQL
        ' NULL.
        Dim Sugar_MillByProduct_Credit_ID As New SqlParameter("@Sugar_MillByProduct_CreditID", SqlDbType.Int) : Sugar_MillByProduct_Credit_ID.Value = dr("Sugar_MillByProduct_CreditID")
        Dim Sugar_MillByProduct_ID As New SqlParameter("@Sugar_MillByProductID", SqlDbType.Int) : Sugar_MillByProduct_ID.Value = dr("Sugar_MillByProductID")
        Dim Sugar_CropCycleID As New SqlParameter("@Sugar_CropCycleID", SqlDbType.Int) : Sugar_CropCycleID.Value = dr("Sugar_CropCycleID")
        Dim AppRate_From As New SqlParameter("@AppRate_From", SqlDbType.Decimal, 18, 2) : AppRate_From.Value = dr("AppRate_From")
        Dim AppRate_To As New SqlParameter("@AppRate_To", SqlDbType.Decimal, 18, 2) : AppRate_To.Value = dr("AppRate_To")
        Dim Nutrient_ID As New SqlParameter("@NutrientID", SqlDbType.Int) : Nutrient_ID.Value = dr("NutrientID")
        Dim Credit_Rate As New SqlParameter("@Credit_Rate", SqlDbType.Decimal, 18, 2) : Credit_Rate.Value = dr("Credit_Rate")
        Dim ApplyNoNutrient As New SqlParameter("@ApplyNoNutrient", SqlDbType.Bit) : ApplyNoNutrient.Value = dr("ApplyNoNutrient")

        ' LastUpdatedDate and UpdateVer are sent exactly as read from the row. Nothing here
        ' generates or refreshes them, so whatever the DataRow holds is what the procedure
        ' receives.
        Dim lastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime) : lastUpdatedDate.Value = dr("LastUpdatedDate")
        ' Timestamp is SQL Server's eight-byte rowversion type, so the column value is expected to
        ' be a Byte array.
        Dim updateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp) : updateVer.Value = dr("UpdateVer")
        ' Output parameter of up to 255 characters that the procedure fills with its failure text;
        ' it is read only when ret is nonzero.
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        ' The ReturnValue direction captures the procedure's RETURN status: 0 counts as success
        ' and any other value as failure.
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_MillByProduct_Credit_ID
        sqlArguments(1) = Sugar_MillByProduct_ID
        sqlArguments(2) = Sugar_CropCycleID
        sqlArguments(3) = AppRate_From
        sqlArguments(4) = AppRate_To
        sqlArguments(5) = Nutrient_ID
        sqlArguments(6) = Credit_Rate
        sqlArguments(7) = ApplyNoNutrient
        sqlArguments(8) = lastUpdatedDate
        sqlArguments(9) = updateVer
        sqlArguments(10) = msg
        sqlArguments(11) = ret


        Try
            ' rowsAffected is never consulted. Success rests on the return value alone, so an
            ' update that touches no rows still returns True if the procedure returns 0.
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            ' ret.Value is an Object, and the comparison with 0 is late bound under Option Strict
            ' Off. For example, a procedure returning 1 yields False, with m_lastError set to its
            ' @ErrorMsg text.
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            ' m_lastError is not cleared on success, so after a True result it may still hold an
            ' earlier failure's message.
            Return True
        Catch ex As Exception
            ' Connection, timeout and SQL errors land here. The message names the procedure, so a
            ' caller can tell RA_, RU_ and RD_ failures apart.
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes one row by key through the RD_ procedure, with the same return-value and exception
    ''' handling as updateItem. ID is typed Object and assigned straight to an Int parameter, so a
    ''' value that cannot convert to int fails when the command runs, inside the Try, and the method
    ''' returns False.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' Three slots: key, error message and return value.
        Dim sqlArguments(2) As SqlParameter
        Dim sprocName As String
        ' Stored procedure parameters bind by name, so this name must match the one
        ' RD_Ref_Sugar_MillByProduct_Credit declares for its key.
        Dim Ref_Sugar_MillByProduct_Credit_ID As New SqlParameter("@Ref_Sugar_MillByProduct_CreditID", SqlDbType.Int) : Ref_Sugar_MillByProduct_Credit_ID.Value = ID
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Ref_Sugar_MillByProduct_Credit_ID
        sqlArguments(1) = msg
        sqlArguments(2) = ret

        sprocName = "RD_Ref_Sugar_MillByProduct_Credit"

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

''' <summary>
''' Reference rows for N mineralisation indexes: a short IndexCode, a description, an OC_From to
''' OC_To range and a NormalMineralN value.
''' </summary>
Public Class Ref_Sugar_NMineralisationIndex
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Sugar_NMineralisationIndex"
        m_IDColumn = "Sugar_NMineralisationIndexID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        ' Ten slots: six data columns plus LastUpdatedDate, UpdateVer, the error message and the
        ' return value.
        Dim sqlArguments(9) As SqlParameter
        Dim sprocName As String
        If (isAdd = True) Then
            sprocName = "RA_Ref_Sugar_NMineralisationIndex"
        Else
            sprocName = "RU_Ref_Sugar_NMineralisationIndex"
        End If
        Dim Sugar_NMineralisationIndexID As New SqlParameter("@Sugar_NMineralisationIndexID", SqlDbType.Int) : Sugar_NMineralisationIndexID.Value = dr("Sugar_NMineralisationIndexID")
        ' The VarChar sizes of 5 and 50 cap what is sent, so a longer IndexCode or Description is
        ' cut to the declared size before it reaches the procedure.
        Dim IndexCode As New SqlParameter("@IndexCode", SqlDbType.VarChar, 5) : IndexCode.Value = dr("IndexCode")
        Dim Description As New SqlParameter("@Description", SqlDbType.VarChar, 50) : Description.Value = dr("Description")

        Dim OC_From As New SqlParameter("@OC_From", SqlDbType.Decimal, 18, 2) : OC_From.Value = dr("OC_From")
        Dim OC_To As New SqlParameter("@OC_To", SqlDbType.Decimal, 18, 2) : OC_To.Value = dr("OC_To")
        Dim NormalMineralN As New SqlParameter("@NormalMineralN", SqlDbType.Decimal, 18, 2) : NormalMineralN.Value = dr("NormalMineralN")

        Dim lastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime) : lastUpdatedDate.Value = dr("LastUpdatedDate")
        Dim updateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp) : updateVer.Value = dr("UpdateVer")
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_NMineralisationIndexID
        sqlArguments(1) = IndexCode
        sqlArguments(2) = Description
        sqlArguments(3) = OC_From
        sqlArguments(4) = OC_To
        sqlArguments(5) = NormalMineralN
        sqlArguments(6) = lastUpdatedDate
        sqlArguments(7) = updateVer
        sqlArguments(8) = msg
        sqlArguments(9) = ret


        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            ' A nonzero return leaves the procedure's own text in m_lastError, while an exception
            ' leaves the wrapped message from the Catch below.
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim sqlArguments(2) As SqlParameter
        Dim sprocName As String
        Dim Ref_Sugar_NMineralisationIndex_ID As New SqlParameter("@Sugar_NMineralisationIndexID", SqlDbType.Int) : Ref_Sugar_NMineralisationIndex_ID.Value = ID
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Ref_Sugar_NMineralisationIndex_ID
        sqlArguments(1) = msg
        sqlArguments(2) = ret

        sprocName = "RD_Ref_Sugar_NMineralisationIndex"

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

''' <summary>
''' Reference rows that map a BSES_From to BSES_To range and a P_Sorption_Class to separate plant
''' and ratoon application rates.
''' </summary>
Public Class Ref_Sugar_Phosphorus_AppRate
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Sugar_Phosphorus_AppRate"
        m_IDColumn = "Sugar_Phosphorus_AppRateID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        ' Ten slots: six data columns and the four trailing parameters shared with the other
        ' classes.
        Dim sqlArguments(9) As SqlParameter
        Dim sprocName As String
        If (isAdd = True) Then
            sprocName = "RA_Ref_Sugar_Phosphorus_AppRate"
        Else
            sprocName = "RU_Ref_Sugar_Phosphorus_AppRate"
        End If

        Dim Sugar_Phosphorus_AppRateID As New SqlParameter("@Sugar_Phosphorus_AppRateID", SqlDbType.Int) : Sugar_Phosphorus_AppRateID.Value = dr("Sugar_Phosphorus_AppRateID")
        Dim BSES_From As New SqlParameter("@BSES_From", SqlDbType.Decimal, 18, 2) : BSES_From.Value = dr("BSES_From")
        Dim BSES_To As New SqlParameter("@BSES_To", SqlDbType.Decimal, 18, 2) : BSES_To.Value = dr("BSES_To")
        ' Sized to 5 characters, the same as the P_Sorption_Class parameter of
        ' Ref_Sugar_Phosphorus_SorptionClass below.
        Dim P_Sorption_Class As New SqlParameter("@P_Sorption_Class", SqlDbType.VarChar, 5) : P_Sorption_Class.Value = dr("P_Sorption_Class")
        Dim Plant_App_Rate As New SqlParameter("@Plant_App_Rate", SqlDbType.Decimal, 18, 2) : Plant_App_Rate.Value = dr("Plant_App_Rate")
        Dim Ratoon_App_Rate As New SqlParameter("@Ratoon_App_Rate", SqlDbType.Decimal, 18, 2) : Ratoon_App_Rate.Value = dr("Ratoon_App_Rate")

        Dim lastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime) : lastUpdatedDate.Value = dr("LastUpdatedDate")
        Dim updateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp) : updateVer.Value = dr("UpdateVer")
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_Phosphorus_AppRateID
        sqlArguments(1) = BSES_From
        sqlArguments(2) = BSES_To
        sqlArguments(3) = P_Sorption_Class
        sqlArguments(4) = Plant_App_Rate
        sqlArguments(5) = Ratoon_App_Rate
        sqlArguments(6) = lastUpdatedDate
        sqlArguments(7) = updateVer
        sqlArguments(8) = msg
        sqlArguments(9) = ret


        Try
            ' The success rule matches the other classes: only a zero return value counts,
            ' whatever rowsAffected reports.
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes through RD_Ref_Sugar_Phosphorus_AppRate. ID reaches the Int key parameter
    ''' unconverted, so conversion happens only when the command executes.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim sqlArguments(2) As SqlParameter
        Dim sprocName As String
        Dim Sugar_Phosphorus_AppRateID As New SqlParameter("@Sugar_Phosphorus_AppRateID", SqlDbType.Int) : Sugar_Phosphorus_AppRateID.Value = ID
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_Phosphorus_AppRateID
        sqlArguments(1) = msg
        sqlArguments(2) = ret

        sprocName = "RD_Ref_Sugar_Phosphorus_AppRate"

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

''' <summary>
''' Reference rows that give each P_Sorption_Class code its PBI_From to PBI_To range.
''' </summary>
Public Class Ref_Sugar_Phosphorus_SorptionClass
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Sugar_Phosphorus_SorptionClass"
        m_IDColumn = "Sugar_Phosphorus_SorptionClassID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        ' Eight slots: four data columns and the four trailing parameters.
        Dim sqlArguments(7) As SqlParameter
        Dim sprocName As String
        If (isAdd = True) Then
            sprocName = "RA_Ref_Sugar_Phosphorus_SorptionClass"
        Else
            sprocName = "RU_Ref_Sugar_Phosphorus_SorptionClass"
        End If
        Dim Sugar_Phosphorus_SorptionClassID As New SqlParameter("@Sugar_Phosphorus_SorptionClassID", SqlDbType.Int) : Sugar_Phosphorus_SorptionClassID.Value = dr("Sugar_Phosphorus_SorptionClassID")
        Dim P_Sorption_Class As New SqlParameter("@P_Sorption_Class", SqlDbType.VarChar, 5) : P_Sorption_Class.Value = dr("P_Sorption_Class")
        Dim PBI_From As New SqlParameter("@PBI_From", SqlDbType.Decimal, 18, 2) : PBI_From.Value = dr("PBI_From")
        Dim PBI_To As New SqlParameter("@PBI_To", SqlDbType.Decimal, 18, 2) : PBI_To.Value = dr("PBI_To")

        Dim lastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime) : lastUpdatedDate.Value = dr("LastUpdatedDate")
        Dim updateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp) : updateVer.Value = dr("UpdateVer")
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_Phosphorus_SorptionClassID
        sqlArguments(1) = P_Sorption_Class
        sqlArguments(2) = PBI_From
        sqlArguments(3) = PBI_To
        sqlArguments(4) = lastUpdatedDate
        sqlArguments(5) = updateVer
        sqlArguments(6) = msg
        sqlArguments(7) = ret


        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes by key only; the class code and PBI range play no part in choosing the row.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim sqlArguments(2) As SqlParameter
        Dim sprocName As String
        Dim Sugar_Phosphorus_SorptionClassID As New SqlParameter("@Sugar_Phosphorus_SorptionClassID", SqlDbType.Int) : Sugar_Phosphorus_SorptionClassID.Value = ID
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_Phosphorus_SorptionClassID
        sqlArguments(1) = msg
        sqlArguments(2) = ret

        sprocName = "RD_Ref_Sugar_Phosphorus_SorptionClass"

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

''' <summary>
''' Plant type reference rows, holding only an ID and a 50-character description alongside the
''' shared version columns.
''' </summary>
Public Class Ref_Sugar_PlantType
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_Sugar_PlantType"
        m_IDColumn = "Sugar_PlantTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean

        ' Six slots, the shortest list here: two data columns plus the four trailing parameters.
        Dim sqlArguments(5) As SqlParameter
        Dim sprocName As String
        If (isAdd = True) Then
            sprocName = "RA_Ref_Sugar_PlantType"
        Else
            sprocName = "RU_Ref_Sugar_PlantType"
        End If
        Dim Sugar_PlantTypeID As New SqlParameter("@Sugar_PlantTypeID", SqlDbType.Int) : Sugar_PlantTypeID.Value = dr("Sugar_PlantTypeID")
        Dim Description As New SqlParameter("@Description", SqlDbType.VarChar, 50) : Description.Value = dr("Description")

        Dim lastUpdatedDate As New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime) : lastUpdatedDate.Value = dr("LastUpdatedDate")
        Dim updateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp) : updateVer.Value = dr("UpdateVer")
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Sugar_PlantTypeID
        sqlArguments(1) = Description
        sqlArguments(2) = lastUpdatedDate
        sqlArguments(3) = updateVer
        sqlArguments(4) = msg
        sqlArguments(5) = ret


        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim sqlArguments(2) As SqlParameter
        Dim sprocName As String
        Dim Ref_Sugar_PlantType_ID As New SqlParameter("@Sugar_PlantTypeID", SqlDbType.Int) : Ref_Sugar_PlantType_ID.Value = ID
        Dim msg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255) : msg.Direction = ParameterDirection.Output
        Dim ret As New SqlParameter("RETURN_VALUE", SqlDbType.Int) : ret.Direction = ParameterDirection.ReturnValue
        Dim rowsAffected As Integer

        sqlArguments(0) = Ref_Sugar_PlantType_ID
        sqlArguments(1) = msg
        sqlArguments(2) = ret

        sprocName = "RD_Ref_Sugar_PlantType"

        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, sprocName, sqlArguments)
            If (ret.Value <> 0) Then
                m_lastError = msg.Value
                Return False
            End If
            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & sprocName & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

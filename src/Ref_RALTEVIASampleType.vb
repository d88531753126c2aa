' Saves, changes or deletes one row of Ref_RALTEVIASampleType through stored procedures on m_cnn,
' returning True on success and keeping the reason for any failure in m_lastError. The constructor
' names the table and key column in base-class fields. updateItem fills parameters from a DataRow,
' including a type code and an active flag, and runs the add or update procedure chosen by isAdd;
' deleteItem passes only the key.
Imports System.Data.SqlClient

''' <summary>
''' Adds, updates or deletes one row of Ref_RALTEVIASampleType through its RA_, RU_ and RD_ stored
''' procedures.
''' </summary>
Public Class Ref_RALTEVIASampleType
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Base-class fields; they are plain strings, so renaming the table or key column means
    ''' updating them here by hand.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_RALTEVIASampleType"
        m_IDColumn = "RALTEVIASampleTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim pRALTEVIASampleTypeID As New SqlParameter("@RALTEVIASampleTypeID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        ' SampleType goes as Char with no size given, and Active goes as Bit; both are copied
        ' straight from the row's columns of the same names.
        Dim pSampleType As New SqlParameter("@SampleType", SqlDbType.Char)
        Dim pActive As New SqlParameter("@Active", SqlDbType.Bit)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        ' This table has the longest list, so @UpdateVer is at index 4 (0 key, 1 Description, 2
        ' SampleType, 3 Active, 4 UpdateVer), hence params(4); inserting a parameter earlier
        ' shifts it.
        Dim params() As SqlParameter = {pRALTEVIASampleTypeID, pDescription, pSampleType, pActive, _
                                        New SqlParameter("@UpdateVer", SqlDbType.Timestamp), _
                                        pErrorMsg, pReturn_Value}
        Dim proc As String

        If isAdd Then
            proc = "RA_Ref_RALTEVIASampleType"
        Else
            proc = "RU_Ref_RALTEVIASampleType"
        End If

        'populate parameter values
        pRALTEVIASampleTypeID.Value = dr("RALTEVIASampleTypeID")
        ' All four column reads are outside the Try, so a row lacking any of them throws to the
        ' caller instead of returning False.
        pDescription.Value = dr("Description")
        pSampleType.Value = dr("SampleType")
        pActive.Value = dr("Active")
        params(4).Value = dr("UpdateVer")

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            ' Only a zero return value counts as success, whatever the row count; otherwise
            ' @ErrorMsg from the procedure becomes m_lastError.
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            ' Connection and SQL errors end here, e.g. "Error executing Stored Procedure
            ' 'RU_Ref_RALTEVIASampleType' - " followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for stored procedure
        Dim pKey As New SqlParameter("@RALTEVIASampleTypeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        'build up parameter array
        Dim params() As SqlParameter = {pKey, pErrorMsg, pReturn_Value}

        'populate parameter values
        pKey.Value = ID
        Dim proc As String = "RD_Ref_RALTEVIASampleType"

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function
End Class

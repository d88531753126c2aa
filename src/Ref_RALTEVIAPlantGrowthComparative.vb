' Adds, changes or deletes one row of Ref_RALTEVIAPlantGrowthComparative by calling stored
' procedures on m_cnn, returning True on success and leaving the reason for any failure in
' m_lastError. updateItem turns a DataRow into parameters and picks the add or update procedure
' from isAdd; deleteItem needs only the key. A nonzero procedure return value and a thrown
' exception both end as False.
Imports System.Data.SqlClient

''' <summary>
''' Adds, updates or deletes one row of Ref_RALTEVIAPlantGrowthComparative through its RA_, RU_ and
''' RD_ stored procedures.
''' </summary>
Public Class Ref_RALTEVIAPlantGrowthComparative
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' The base class keeps these names; they are plain strings, so they are not checked against
    ''' the database when compiled.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_RALTEVIAPlantGrowthComparative"
        m_IDColumn = "RALTEVIAPlantGrowthComparativeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim pRALTEVIAPlantGrowthComparativeID As New SqlParameter("@RALTEVIAPlantGrowthComparativeID", SqlDbType.Int)
        ' Sized 20, where the crop and plant-part classes use 50; code copied between these
        ' classes has to keep each table's own size.
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 20)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        ' @UpdateVer is reached only by position: 0 key, 1 Description, 2 UpdateVer, hence
        ' params(2) below. Inserting a parameter before it means changing that index too.
        Dim params() As SqlParameter = {pRALTEVIAPlantGrowthComparativeID, pDescription, _
                                        New SqlParameter("@UpdateVer", SqlDbType.Timestamp), _
                                        pErrorMsg, pReturn_Value}
        Dim proc As String

        If isAdd Then
            proc = "RA_Ref_RALTEVIAPlantGrowthComparative"
        Else
            proc = "RU_Ref_RALTEVIAPlantGrowthComparative"
        End If

        'populate parameter values
        pRALTEVIAPlantGrowthComparativeID.Value = dr("RALTEVIAPlantGrowthComparativeID")
        ' These column reads are outside the Try, so a row without one of them throws to the
        ' caller instead of returning False.
        pDescription.Value = dr("Description")
        params(2).Value = dr("UpdateVer")

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            ' Success means a return value of 0, whatever the row count; otherwise the procedure's
            ' @ErrorMsg text becomes m_lastError.
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            ' Catches connection and SQL failures and names the procedure, e.g. "Error executing
            ' Stored Procedure 'RA_Ref_RALTEVIAPlantGrowthComparative' - " and the exception
            ' message.
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for stored procedure
        Dim pKey As New SqlParameter("@RALTEVIAPlantGrowthComparativeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        'build up parameter array
        Dim params() As SqlParameter = {pKey, pErrorMsg, pReturn_Value}

        'populate parameter values
        pKey.Value = ID
        Dim proc As String = "RD_Ref_RALTEVIAPlantGrowthComparative"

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

' Saves or removes single rows of Ref_RALTEVIAHortiPlantPart through stored procedures, returning
' False and filling m_lastError when the procedure refuses or the call throws. The constructor
' stores the table and key column names in base-class fields. updateItem copies a DataRow into
' parameters for the add or update procedure, and deleteItem passes just the key, both over m_cnn.
Imports System.Data.SqlClient

''' <summary>
''' Adds, updates or deletes one row of Ref_RALTEVIAHortiPlantPart through its RA_, RU_ and RD_
''' stored procedures.
''' </summary>
Public Class Ref_RALTEVIAHortiPlantPart
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Plain strings held by the base class; nothing here checks them against the database, so a
    ''' renamed table or key column has to be changed here by hand.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_RALTEVIAHortiPlantPart"
        m_IDColumn = "RALTEVIAHortiPlantPartID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim pRALTEVIAHortiPlantPartID As New SqlParameter("@RALTEVIAHortiPlantPartID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        ' With no second ID column, @UpdateVer sits at index 2 (0 key, 1 Description, 2 UpdateVer)
        ' and is set as params(2); that index must follow any change to this array.
        Dim params() As SqlParameter = {pRALTEVIAHortiPlantPartID, pDescription, _
                                        New SqlParameter("@UpdateVer", SqlDbType.Timestamp), _
                                        pErrorMsg, pReturn_Value}
        Dim proc As String

        If isAdd Then
            proc = "RA_Ref_RALTEVIAHortiPlantPart"
        Else
            proc = "RU_Ref_RALTEVIAHortiPlantPart"
        End If

        'populate parameter values
        pRALTEVIAHortiPlantPartID.Value = dr("RALTEVIAHortiPlantPartID")
        ' Read before the Try, so a missing column throws to the caller rather than being reported
        ' through m_lastError.
        pDescription.Value = dr("Description")
        params(2).Value = dr("UpdateVer")

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            ' Only the return value decides the result: 0 gives True, anything else copies the
            ' procedure's @ErrorMsg into m_lastError.
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            ' The message names the procedure that failed, e.g. "Error executing Stored Procedure
            ' 'RU_Ref_RALTEVIAHortiPlantPart' - " plus the exception text.
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for stored procedure
        Dim pKey As New SqlParameter("@RALTEVIAHortiPlantPartID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        'build up parameter array
        Dim params() As SqlParameter = {pKey, pErrorMsg, pReturn_Value}

        'populate parameter values
        pKey.Value = ID
        Dim proc As String = "RD_Ref_RALTEVIAHortiPlantPart"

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

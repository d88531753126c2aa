' Sends one row of Ref_RALTEVIAPlantGrowthStage to stored procedures that add, update or delete
' it, giving True on success and putting failure text in m_lastError. The constructor records the
' table and key column in base-class fields. updateItem maps a DataRow onto parameters for the add
' or update procedure, selected by isAdd; deleteItem passes the key alone. Both use m_cnn and rely
' on the procedure's return value.
Imports System.Data.SqlClient

''' <summary>
''' Adds, updates or deletes one row of Ref_RALTEVIAPlantGrowthStage through its RA_, RU_ and RD_
''' stored procedures.
''' </summary>
Public Class Ref_RALTEVIAPlantGrowthStage
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Base-class fields; as plain strings they are not checked against the database, so renaming
    ''' the table or key column means editing them here.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_RALTEVIAPlantGrowthStage"
        m_IDColumn = "RALTEVIAPlantGrowthStageID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim pRALTEVIAPlantGrowthStageID As New SqlParameter("@RALTEVIAPlantGrowthStageID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        ' A second integer ID taken from the row's GrowthStageID column and sent to both the add
        ' and update procedures.
        Dim pGrowthStageID As New SqlParameter("@GrowthStageID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        ' @UpdateVer is set later as params(3), its place in this array (0 key, 1 Description, 2
        ' GrowthStageID, 3 UpdateVer); any parameter inserted before it shifts that index.
        Dim params() As SqlParameter = {pRALTEVIAPlantGrowthStageID, pDescription, pGrowthStageID, _
                                        New SqlParameter("@UpdateVer", SqlDbType.Timestamp), _
                                        pErrorMsg, pReturn_Value}
        Dim proc As String

        If isAdd Then
            proc = "RA_Ref_RALTEVIAPlantGrowthStage"
        Else
            proc = "RU_Ref_RALTEVIAPlantGrowthStage"
        End If

        'populate parameter values
        pRALTEVIAPlantGrowthStageID.Value = dr("RALTEVIAPlantGrowthStageID")
        ' Read before the Try, so a row without Description or GrowthStageID throws to the caller
        ' instead of setting m_lastError.
        pDescription.Value = dr("Description")
        pGrowthStageID.Value = dr("GrowthStageID")
        params(3).Value = dr("UpdateVer")

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            ' A return value of 0 means success even if nothing changed; any other value means the
            ' procedure refused and explained why in @ErrorMsg.
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            ' Covers connection and SQL errors, e.g. "Error executing Stored Procedure
            ' 'RU_Ref_RALTEVIAPlantGrowthStage' - " followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for stored procedure
        Dim pKey As New SqlParameter("@RALTEVIAPlantGrowthStageID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        'build up parameter array
        Dim params() As SqlParameter = {pKey, pErrorMsg, pReturn_Value}

        'populate parameter values
        pKey.Value = ID
        Dim proc As String = "RD_Ref_RALTEVIAPlantGrowthStage"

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

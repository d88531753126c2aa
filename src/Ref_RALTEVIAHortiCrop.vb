' Writes single rows of Ref_RALTEVIAHortiCrop to the database through stored procedures and
' reports the outcome as True or False, leaving any failure text in m_lastError. updateItem fills
' parameters from a DataRow and runs the add or update procedure chosen by isAdd, while deleteItem
' sends only the key. Both run on the shared m_cnn connection and go by the procedure's return
' value, not by a row count.
Imports System.Data.SqlClient

''' <summary>
''' Adds, updates or deletes one row of Ref_RALTEVIAHortiCrop through its RA_, RU_ and RD_ stored
''' procedures.
''' </summary>
Public Class Ref_RALTEVIAHortiCrop
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_RALTEVIAHortiCrop"
        m_IDColumn = "RALTEVIAHortiCropID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        ' One parameter list serves both the add and the update procedure; only the procedure name
        ' changes with isAdd.
        Dim pRALTEVIAHortiCropID As New SqlParameter("@RALTEVIAHortiCropID", SqlDbType.Int)
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim pCropId As New SqlParameter("@CropID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        ' @UpdateVer has no variable of its own and is set through params(3), its array position
        ' (0 key, 1 Description, 2 CropID, 3 UpdateVer), so adding a parameter ahead of it shifts
        ' that index.
        Dim params() As SqlParameter = {pRALTEVIAHortiCropID, pDescription, pCropId, _
                                        New SqlParameter("@UpdateVer", SqlDbType.Timestamp), _
                                        pErrorMsg, pReturn_Value}
        Dim proc As String

        If isAdd Then
            proc = "RA_Ref_RALTEVIAHortiCrop"
        Else
            proc = "RU_Ref_RALTEVIAHortiCrop"
        End If

        'populate parameter values
        pRALTEVIAHortiCropID.Value = dr("RALTEVIAHortiCropID")
        ' These reads sit outside the Try, so a row lacking one of these columns throws to the
        ' caller instead of setting m_lastError.
        pDescription.Value = dr("Description")
        pCropId.Value = dr("CropID")
        params(3).Value = dr("UpdateVer")

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            ' Zero counts as success even if no row changed; any other value means the procedure
            ' refused, and its reason comes back in @ErrorMsg.
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            ' Connection and SQL errors land here with the procedure named, e.g. "Error executing
            ' Stored Procedure 'RA_Ref_RALTEVIAHortiCrop' - " followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for stored procedure
        Dim pKey As New SqlParameter("@RALTEVIAHortiCropID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        'build up parameter array
        Dim params() As SqlParameter = {pKey, pErrorMsg, pReturn_Value}

        'populate parameter values
        pKey.Value = ID
        Dim proc As String = "RD_Ref_RALTEVIAHortiCrop"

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

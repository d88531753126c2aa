' Writes or deletes single rows of Ref_RALTEVIAPlantSoilType through stored procedures, returning
' False with the reason in m_lastError when the procedure refuses or the call throws. updateItem
' copies a DataRow into parameters and runs the add or update procedure that isAdd selects;
' deleteItem sends only the key. Both run on m_cnn, and the procedure's return value alone decides
' the result.
Imports System.Data.SqlClient

''' <summary>
''' Adds, updates or deletes one row of Ref_RALTEVIAPlantSoilType through its RA_, RU_ and RD_
''' stored procedures.
''' </summary>
Public Class Ref_RALTEVIAPlantSoilType
    Inherits ReferenceUpdateTable

    ''' <summary>
    ''' Plain strings kept in the base class; a renamed table or key column is not caught at compile
    ''' time.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_RALTEVIAPlantSoilType"
        m_IDColumn = "RALTEVIAPlantSoilTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim pRALTEVIAPlantSoilTypeID As New SqlParameter("@RALTEVIAPlantSoilTypeID", SqlDbType.Int)
        ' Sized 20, like the growth-comparative class and unlike the 50 used by the crop and
        ' plant-part classes; copied code must keep this table's size.
        Dim pDescription As New SqlParameter("@Description", SqlDbType.VarChar, 20)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        ' @UpdateVer sits at index 2 (0 key, 1 Description, 2 UpdateVer) and is set as params(2);
        ' changing the array order means changing that index.
        Dim params() As SqlParameter = {pRALTEVIAPlantSoilTypeID, pDescription, _
                                        New SqlParameter("@UpdateVer", SqlDbType.Timestamp), _
                                        pErrorMsg, pReturn_Value}
        Dim proc As String

        If isAdd Then
            proc = "RA_Ref_RALTEVIAPlantSoilType"
        Else
            proc = "RU_Ref_RALTEVIAPlantSoilType"
        End If

        'populate parameter values
        pRALTEVIAPlantSoilTypeID.Value = dr("RALTEVIAPlantSoilTypeID")
        ' These reads happen before the Try, so a missing column throws to the caller rather than
        ' being reported in m_lastError.
        pDescription.Value = dr("Description")
        params(2).Value = dr("UpdateVer")

        Try
            Dim cntUpdated As Integer
            cntUpdated = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, proc, params)
            ' Zero means success; any other value returns False with the procedure's @ErrorMsg in
            ' m_lastError.
            If pReturn_Value.Value <> 0 Then
                m_lastError = pErrorMsg.Value
                Return False
            End If

        Catch ex As System.Exception
            ' Names the procedure that failed, e.g. "Error executing Stored Procedure
            ' 'RA_Ref_RALTEVIAPlantSoilType' - " plus the exception message.
            m_lastError = "Error executing Stored Procedure '" + proc + "' - " + ex.Message
            Return False
        End Try

        Return True

    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        'setup parameters for stored procedure
        Dim pKey As New SqlParameter("@RALTEVIAPlantSoilTypeID", SqlDbType.Int)
        Dim pErrorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim pReturn_Value As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        'reduce risk of typing mistakes
        pErrorMsg.Direction = ParameterDirection.Output
        pReturn_Value.Direction = ParameterDirection.ReturnValue

        'build up parameter array
        Dim params() As SqlParameter = {pKey, pErrorMsg, pReturn_Value}

        'populate parameter values
        pKey.Value = ID
        Dim proc As String = "RD_Ref_RALTEVIAPlantSoilType"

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

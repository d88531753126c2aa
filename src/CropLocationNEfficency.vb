' Adds, updates and deletes rows of the CropLocationNEfficency table by calling stored procedures
' with parameters built from a DataRow or a key. The constructor sets the inherited table and key
' column names. updateItem copies the row's columns into parameters and runs the add or update
' procedure, while deleteItem sends just the key to the delete procedure. Each method returns True
' on success; on failure it stores a message in m_lastError and returns False, so callers should
' read m_lastError after a False result.
Imports System.Data.SqlClient

Public Class CropLocationNEfficency
    Inherits ReferenceUpdateTable

    Sub New()
        MyBase.New()
        m_tableName = "CropLocationNEfficency"
        ' The key column name matches the @CropLocationNEfficencyID parameter that both methods
        ' below send.
        m_IDColumn = "CropLocationNEfficencyID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String
        ' isAdd selects the RA_ procedure for a new row and the RU_ procedure for an existing one,
        ' and both get the same parameters, including the ID.
        If isAdd Then
            spName = "RA_CropLocationNEfficency"
        Else
            spName = "RU_CropLocationNEfficency"
        End If

        Dim p_CropLocationNEfficencyID As New SqlParameter("@CropLocationNEfficencyID", SqlDbType.Int)
        Dim p_CropLocationID As New SqlParameter("@CropLocationID", SqlDbType.Int)
        Dim p_GrainProtein As New SqlParameter("@GrainProtein", SqlDbType.Decimal, 18, 2)
        Dim p_NHarvestIndex As New SqlParameter("@NHarvestIndex", SqlDbType.Decimal, 18, 2)
        ' This parameter is declared with four decimal places, where the two decimal parameters
        ' above declare two.
        Dim p_NFertUseEfficency As New SqlParameter("@NFertUseEfficency", SqlDbType.Decimal, 18, 4)
        ' Timestamp is SQL Server's rowversion type, so the row's current UpdateVer value is sent
        ' back to the procedure together with the data.
        Dim p_UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' These directions let the procedure fill the error text and return code after it runs,
        ' and the other parameters stay inputs.
        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {p_CropLocationNEfficencyID, p_CropLocationID, p_GrainProtein, p_NHarvestIndex, p_NFertUseEfficency, p_UpdateVer, p_errorMsg, p_retval}

        ' The columns are read outside the Try, so a row without one of these columns throws to
        ' the caller instead of setting m_lastError. DBNull values are sent as SQL NULL.
        p_CropLocationNEfficencyID.Value = dr("CropLocationNEfficencyID")
        p_CropLocationID.Value = dr("CropLocationID")
        p_GrainProtein.Value = dr("GrainProtein")
        p_NHarvestIndex.Value = dr("NHarvestIndex")
        p_NFertUseEfficency.Value = dr("NFertUseEfficency")
        p_UpdateVer.Value = dr("UpdateVer")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            ' A nonzero return code, for example 1, means the procedure rejected the call, and its
            ' @ErrorMsg text becomes m_lastError.
            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            ' An exception becomes a message that names the procedure, for example "Error
            ' executing Stored Procedure 'RU_CropLocationNEfficency' - " followed by the exception
            ' text.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Deletes one row by key through RD_CropLocationNEfficency and handles the return code and
        ' errors the same way as updateItem.
        Dim paramID As New SqlParameter("@CropLocationNEfficencyID", SqlDbType.Int)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_errorMsg, p_retval}

        paramID.Value = ID
        Dim spName As String = "RD_CropLocationNEfficency"

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function
End Class

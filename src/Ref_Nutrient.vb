' Saves and deletes rows of the Ref_Nutrient table through stored procedures. updateItem maps
' NutrientID, NutrientName, ApplyUnit, Info, UpdateVer and Active from a DataRow onto parameters
' and runs the add or update procedure chosen by isAdd. deleteItem runs the delete procedure with
' a key. A zero return code means success; any other code, or an exception, gives False and a
' message in the inherited m_lastError.
Option Explicit On

Public Class Ref_Nutrient
    Inherits ReferenceUpdateTable


    ''' <summary>
    ''' The table and key column names are kept in fields inherited from ReferenceUpdateTable.
    ''' </summary>
    Public Sub New()
        m_tableName = "Ref_Nutrient"
        m_IDColumn = "NutrientID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        ' Eight slots: six inputs plus the @ErrorMsg output and the return value.
        Dim param(7) As SqlClient.SqlParameter

        Dim activeParam As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        Dim applyUnitParam As New SqlClient.SqlParameter("@ApplyUnit", SqlDbType.VarChar, 50)
        ' Info is sent as NText, so unlike the VarChar(50) name and unit it has no fixed size.
        Dim infoParam As New SqlClient.SqlParameter("@Info", SqlDbType.NText)
        Dim nutrientIDParam As New SqlClient.SqlParameter("@NutrientID", SqlDbType.Int)
        Dim nutrientNameParam As New SqlClient.SqlParameter("@NutrientName", SqlDbType.VarChar, 50)
        Dim updateVerParam As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' Only these two are read back after the call; the rest keep the default input direction.
        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        param(0) = nutrientIDParam
        param(1) = nutrientNameParam
        param(2) = applyUnitParam
        param(3) = infoParam
        param(4) = updateVerParam
        param(5) = activeParam
        param(6) = errParam
        param(7) = retvalParam

        ' The column reads happen outside the Try, so a missing column raises an exception to the
        ' caller rather than producing a False result.
        nutrientIDParam.Value = dr("NutrientID")
        nutrientNameParam.Value = dr("NutrientName")
        applyUnitParam.Value = dr("ApplyUnit")
        infoParam.Value = dr("Info")
        updateVerParam.Value = dr("UpdateVer")
        ' SqlClient matches stored procedure parameters by name, so the array order above need not
        ' follow the procedure's own order.
        activeParam.Value = dr("Active")

        Dim cmdText As String
        If isAdd Then
            cmdText = "RA_Ref_Nutrient"
        Else
            cmdText = "RU_Ref_Nutrient"
        End If

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            ' Zero means success. For example, a return of 2 gives False and copies @ErrorMsg into
            ' m_lastError.
            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Any exception during the call becomes False, and the procedure name is included in
            ' the text so the failing call can be identified.
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes one nutrient through RD_Ref_Nutrient; the result follows the same return-code rule
    ''' as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' delete item from db

        Dim nutrientIDParam As New SqlClient.SqlParameter("@NutrientID", SqlDbType.Int)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        Dim param(2) As SqlClient.SqlParameter

        param(0) = nutrientIDParam
        param(1) = errParam
        param(2) = retvalParam

        ' The Object ID is passed as given into an Int parameter.
        nutrientIDParam.Value = ID

        Dim cmdText As String
        cmdText = "RD_Ref_Nutrient"

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function

End Class

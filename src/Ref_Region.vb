' Writes Ref_Region rows to the database through stored procedures on the inherited m_cnn.
' updateItem passes RegionID, Description, UpdateVer and Active from a DataRow to the add or
' update procedure chosen by isAdd. deleteItem passes a key to the delete procedure. Failures come
' back as False, with a reason in the inherited m_lastError.
Option Explicit On

Public Class Ref_Region
    Inherits ReferenceUpdateTable


    Public Sub New()
        m_tableName = "Ref_Region"
        m_IDColumn = "RegionID"
    End Sub

    ''' <summary>
    ''' Returns True only when the procedure returns 0; any other return code, or an exception
    ''' during the call, returns False.
    ''' </summary>
    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean

        Dim param(5) As SqlClient.SqlParameter
        ' Description here is declared VarChar(30), narrower than the 50 used by the other
        ' reference tables.
        Dim descriptionParam As New SqlClient.SqlParameter("@Description", SqlDbType.VarChar, 30)
        Dim regionIDParam As New SqlClient.SqlParameter("@RegionID", SqlDbType.Int)
        Dim updateVerParam As New SqlClient.SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        Dim activeParam As New SqlClient.SqlParameter("@Active", SqlDbType.Bit)
        ' Six slots, indexes 0 to 5: four inputs, the error output and the return value.
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        ' These two directions let the procedure hand back a code and an error message after it
        ' runs.
        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        param(0) = regionIDParam
        param(1) = descriptionParam
        param(2) = updateVerParam
        param(3) = activeParam
        param(4) = errParam
        param(5) = retvalParam

        ' A row missing any of these four columns throws here, before the Try is entered.
        regionIDParam.Value = dr("RegionID")
        descriptionParam.Value = dr("Description")
        updateVerParam.Value = dr("UpdateVer")
        activeParam.Value = dr("Active")

        Dim cmdText As String
        If isAdd Then
            cmdText = "RA_Ref_Region"
        Else
            cmdText = "RU_Ref_Region"
        End If

        Try
            Dim rows As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, cmdText, param)

            ' For example, a return of 1 produces False with @ErrorMsg copied into m_lastError; a
            ' return of 0 produces True.
            If retvalParam.Value <> 0 Then
                m_lastError = errParam.Value
                Return False
            End If

            Return True
        Catch ex As Exception
            ' A thrown exception is reported as False, with the procedure name prefixed to its
            ' message.
            m_lastError = "Error executing Stored Procedure '" & cmdText & "' - " & ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes one region by key through RD_Ref_Region, with the same result handling as
    ''' updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        ' delete item from db

        Dim regionIDParam As New SqlClient.SqlParameter("@RegionID", SqlDbType.Int)
        Dim errParam As New SqlClient.SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim retvalParam As New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)

        errParam.Direction = ParameterDirection.Output
        retvalParam.Direction = ParameterDirection.ReturnValue

        Dim param(2) As SqlClient.SqlParameter

        param(0) = regionIDParam
        param(1) = errParam
        param(2) = retvalParam

        ' The Object ID is passed unchanged to the Int parameter.
        regionIDParam.Value = ID

        Dim cmdText As String
        cmdText = "RD_Ref_Region"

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

' Persists rows of the EnterpriseAnalyte table, which link an EnterpriseID and an AnalyteID to a
' graph type and description, using stored procedures. The constructor sets the inherited table
' and key column names. updateItem reads eight columns from a DataRow into input parameters and
' runs RA_EnterpriseAnalyte or RU_EnterpriseAnalyte. deleteItem passes a single key to
' RD_EnterpriseAnalyte. Both methods check the procedure's return code, catch exceptions, and
' report failure as False with m_lastError set.
Imports System.Data.SqlClient

Public Class EnterpriseAnalyte
    Inherits ReferenceUpdateTable

    Sub New()
        MyBase.New()
        m_tableName = "EnterpriseAnalyte"
        ' The key column EnterpriseAnalyteID is also the name of the key parameter in both
        ' methods.
        m_IDColumn = "EnterpriseAnalyteID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim spName As String
        ' The isAdd flag is the only thing that differs between an add and an update, since the
        ' same parameters go to RA_ or RU_.
        If isAdd Then
            spName = "RA_EnterpriseAnalyte"
        Else
            spName = "RU_EnterpriseAnalyte"
        End If

        Dim paramID As New SqlParameter("@EnterpriseAnalyteID", SqlDbType.Int)
        Dim p_EnterpriseID As New SqlParameter("@EnterpriseID", SqlDbType.Int)
        Dim p_AnalyteID As New SqlParameter("@AnalyteID", SqlDbType.Int)
        Dim p_GraphTypeID As New SqlParameter("@GraphTypeID", SqlDbType.Int)
        Dim p_GraphDescription As New SqlParameter("@GraphDescription", SqlDbType.VarChar, 50)
        Dim p_UpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        ' These two associated-analyte parameters are filled from the row like the others, so the
        ' DataRow must have both columns. A DBNull in either is sent as NULL.
        Dim paramAssociatedAnalyteID As New SqlParameter("@AssociatedAnalyteID", SqlDbType.Int)
        Dim paramAssociatedGraphDescription As New SqlParameter("@AssociatedGraphDescription", SqlDbType.VarChar, 50)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        ' Without these directions the procedure's error text and return code could not be read
        ' back after the call.
        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_EnterpriseID, p_AnalyteID, p_GraphTypeID, p_GraphDescription, p_UpdateVer, paramAssociatedAnalyteID, paramAssociatedGraphDescription, p_errorMsg, p_retval}

        ' Every column is read before the Try, so a missing column raises an exception to the
        ' caller and does not set m_lastError.
        paramID.Value = dr("EnterpriseAnalyteID")
        p_EnterpriseID.Value = dr("EnterpriseID")
        p_AnalyteID.Value = dr("AnalyteID")
        p_GraphTypeID.Value = dr("GraphTypeID")
        p_GraphDescription.Value = dr("GraphDescription")
        ' The UpdateVer rowversion from the row goes back to the procedure along with the edited
        ' values.
        p_UpdateVer.Value = dr("UpdateVer")
        paramAssociatedAnalyteID.Value = dr("AssociatedAnalyteID")
        paramAssociatedGraphDescription.Value = dr("AssociatedGraphDescription")

        Dim rowsAffected As Integer
        Try
            rowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, spName, params)

            ' When the return code is nonzero, for example 1, the method returns False with the
            ' procedure's @ErrorMsg text in m_lastError.
            If p_retval.Value <> 0 Then
                m_lastError = p_errorMsg.Value
                Return False
            End If
        Catch ex As Exception
            ' The recorded message starts with the procedure name, for example "Error executing
            ' Stored Procedure 'RU_EnterpriseAnalyte' - ", followed by the exception text.
            m_lastError = "Error executing Stored Procedure '" & spName & "' - " & ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        ' Deletes the row keyed by ID through RD_EnterpriseAnalyte, with the same return-code and
        ' exception handling as updateItem.
        Dim paramID As New SqlParameter("@EnterpriseAnalyteID", SqlDbType.Int)
        Dim p_errorMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim p_retval As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        p_errorMsg.Direction = ParameterDirection.Output
        p_retval.Direction = ParameterDirection.ReturnValue

        Dim params() As SqlParameter = New SqlParameter() {paramID, p_errorMsg, p_retval}

        paramID.Value = ID
        Dim spName As String = "RD_EnterpriseAnalyte"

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

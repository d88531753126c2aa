' Adds, updates and deletes rows of the Ref_TestTypeType reference table, a key with a
' description, through stored procedures. It is a ReferenceUpdateTable subclass whose constructor
' sets the inherited table and key names. updateItem sends the row's values to the add or update
' procedure, and deleteItem sends only the key. Both use m_cnn and on failure return False with
' the reason in m_lastError.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class Ref_TestTypeType
    Inherits ReferenceUpdateTable

    Public Sub New()
        m_tableName = "Ref_TestTypeType"
        m_IDColumn = "TestTypeTypeID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim SP_Name As String

        ' isAdd True runs RA_Ref_TestTypeType and False runs RU_Ref_TestTypeType, with the same
        ' parameters.
        If isAdd Then
            SP_Name = "RA_Ref_TestTypeType"
        Else
            SP_Name = "RU_Ref_TestTypeType"
        End If

        Dim prmTestTypeTypeID As New SqlParameter("@TestTypeTypeID", SqlDbType.Int)
        Dim prmDescription As New SqlParameter("@Description", SqlDbType.VarChar, 50)
        Dim prmUpdateVer As New SqlParameter("@UpdateVer", SqlDbType.Timestamp)

        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue


        ' The bound 4 gives five parameters: three row values, then @ErrorMsg and the return
        ' value.
        Dim prmArray() As SqlParameter = New SqlParameter(4) {prmTestTypeTypeID, prmDescription, prmUpdateVer, _
        prmMsg, prmReturnValue}

        ' These reads come before the Try, so a column missing from dr throws to the caller.
        prmTestTypeTypeID.Value = dr("TestTypeTypeID")
        prmDescription.Value = dr("Description")
        prmUpdateVer.Value = dr("UpdateVer")


        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            ' The result comes from the return code: 0 gives True, and any other value gives False
            ' with @ErrorMsg kept in m_lastError.
            If prmReturnValue.Value <> 0 Then
                m_lastError = prmMsg.Value
                Return False
            End If
        Catch excep As Exception
            m_lastError = "Error executing Stored Procedure '" & SP_Name & "' - " & excep.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Only ID goes to RD_Ref_TestTypeType, and errors are handled the same way as in updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean

        Dim prmTestTypeTypeID As New SqlParameter("@TestTypeTypeID", SqlDbType.Int)
        Dim prmMsg As New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturnValue As New SqlParameter("RETURN_VALUE", SqlDbType.Int)

        prmMsg.Direction = ParameterDirection.Output
        prmReturnValue.Direction = ParameterDirection.ReturnValue

        Dim prmArray() As SqlParameter = New SqlParameter(2) {prmTestTypeTypeID, _
        prmMsg, prmReturnValue}

        prmTestTypeTypeID.Value = ID

        Dim SP_Name As String
        SP_Name = "RD_Ref_TestTypeType"

        Try
            Dim result As Integer = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, SP_Name, prmArray)
            If prmReturnValue.Value <> 0 Then
                m_lastError = prmMsg.Value
                Return False
            End If
        Catch excep As Exception
            m_lastError = "Error executing Stored Procedure '" & SP_Name & "' - " & excep.Message
            Return False
        End Try

        Return True

    End Function

End Class

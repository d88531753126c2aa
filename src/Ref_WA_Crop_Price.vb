' Connects the crop-price reference table, keyed by WA_Crop_PriceID, to its add, update and delete
' stored procedures for the ReferenceUpdateTable base class. updateItem sends the row's ID, crop
' ID, price, last-updated date and UpdateVer to the add or update procedure chosen by isAdd, and
' deleteItem sends only a key. Each call goes through SqlHelper.ExecuteNonQuery on m_cnn. It
' returns False with m_lastError set when the procedure returns nonzero or an exception occurs.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports C1.C1Zip
Public Class Ref_WA_Crop_Price
    Inherits ReferenceUpdateTable

    Public Sub New()
        MyBase.New()
        m_tableName = "Ref_WA_Crop_Price"
        m_IDColumn = "WA_Crop_PriceID"
    End Sub

    Public Overrides Function updateItem(ByVal isAdd As Boolean, ByVal dr As System.Data.DataRow) As Boolean
        Dim prmWA_Crop_PriceID As SqlParameter
        Dim prmRALTEVIABacreCropID As SqlParameter
        Dim prmPrice As SqlParameter
        Dim prmLastUpdatedDate As SqlParameter
        Dim prmUpdateVer As SqlParameter
        Dim prmMessage As SqlParameter
        Dim prmReturn As SqlParameter
        Dim sqlParams() As SqlParameter
        Dim intRowsAffected As Integer
        Dim strSPName As String
        Dim ex As Exception


        '@WA_Crop_PriceID  int ,
        '@RALTEVIABacreCropID  int ,
        '@Price  decimal(18,2) ,
        '@LastUpdatedDate  datetime ,


        If isAdd Then
            strSPName = "RA_Ref_WA_Crop_Price"
        Else
            strSPName = "RU_Ref_WA_Crop_Price"
        End If

        prmWA_Crop_PriceID = New SqlParameter("@WA_Crop_PriceID", SqlDbType.Int)
        prmRALTEVIABacreCropID = New SqlParameter("@RALTEVIABacreCropID", SqlDbType.Int)
        prmPrice = New SqlParameter("@Price", SqlDbType.Decimal, 18, 2)
        prmLastUpdatedDate = New SqlParameter("@LastUpdatedDate", SqlDbType.DateTime)
        prmUpdateVer = New SqlParameter("@UpdateVer", SqlDbType.Timestamp)
        prmMessage = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        prmReturn = New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue

        ' Upper bound 6 yields seven slots for the five row values plus the message and return
        ' parameters.
        ReDim sqlParams(6)
        sqlParams(0) = prmWA_Crop_PriceID
        sqlParams(1) = prmRALTEVIABacreCropID
        sqlParams(2) = prmPrice
        sqlParams(3) = prmLastUpdatedDate
        sqlParams(4) = prmUpdateVer
        sqlParams(5) = prmMessage
        sqlParams(6) = prmReturn

        ' Values are read before the Try; a column absent from dr throws to the caller and leaves
        ' m_lastError untouched.
        prmWA_Crop_PriceID.Value = dr("WA_Crop_PriceID")
        prmRALTEVIABacreCropID.Value = dr("RALTEVIABacreCropID")
        prmPrice.Value = dr("Price")
        prmLastUpdatedDate.Value = dr("LastUpdatedDate")
        prmUpdateVer.Value = dr("UpdateVer")

        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            ' Success requires a return code of exactly 0; for any other code, e.g. -1, the
            ' @ErrorMsg output becomes m_lastError.
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            End If
            Return True
        Catch ex
            ' A thrown exception is reported with the procedure name, e.g. 'RA_Ref_WA_Crop_Price'
            ' for an add, followed by the exception message.
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the price row whose key is ID through RD_Ref_WA_Crop_Price, following the same
    ''' success and error rules as updateItem.
    ''' </summary>
    Public Overrides Function deleteItem(ByVal ID As Object) As Boolean
        Dim prmID As New SqlParameter("@WA_Crop_PriceID", SqlDbType.Int)
        Dim prmMessage As SqlParameter = New SqlParameter("@ErrorMsg", SqlDbType.VarChar, 255)
        Dim prmReturn As New SqlParameter("RETURN_VALUE", SqlDbType.Int)
        prmMessage.Direction = ParameterDirection.Output
        prmReturn.Direction = ParameterDirection.ReturnValue
        ' The three parameters are listed inline, so the array length follows the initializer.
        Dim sqlParams() As SqlParameter = {prmID, prmMessage, prmReturn}
        Dim strSPName As String
        Dim intRowsAffected As Integer
        Dim ex As Exception

        prmID.Value = ID
        strSPName = "RD_Ref_WA_Crop_Price"
        Try
            intRowsAffected = SqlHelper.ExecuteNonQuery(m_cnn, CommandType.StoredProcedure, strSPName, sqlParams)
            If (prmReturn.Value <> 0) Then
                m_lastError = prmMessage.Value.ToString
                Return False
            Else
                Return True
            End If

        Catch ex
            m_lastError = "Error executing Stored Procedure '" & strSPName & "' - " & ex.Message
            Return False
        End Try
    End Function


End Class

Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSTypeClass

Namespace Global.FrontUtil

    Public Class ReportSQL

        ''' <summary>
        ''' The lowest ComputerID of the shop, or 0 where the shop has none.
        ''' </summary>
        Public Shared Function GetComputerIDFromComputerAccess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As Integer
            Dim computerID As Object = dbUtil.List("SELECT MIN(ComputerID) AS ComputerID FROM computername WHERE ShopID = @shopID", objCnn, New MySqlParameter("@shopID", shopID)).Rows(0)("ComputerID")
            If IsDBNull(computerID) Then Return 0
            Return CInt(computerID)
        End Function

    End Class

    ''' <summary>
    ''' The POS settings of the shop loaded last, shared by the whole process.
    ''' </summary>
    Public Class clsUtilData

        Public Shared POSShopID As Integer
        Public Shared POSShopName As String
        Public Shared POSVATPercent As Decimal
        Public Shared POSCurrentDate As Date
        Public Shared POSCurrencyFormat As String
        Public Shared POSStaffData As Staff_Data
        Public Shared dtPayTypeAvailable As DataTable

        Public Shared Sub SetPOSMainProperty(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection)
            POSCurrencyFormat = dbUtil.List("SELECT CurrencyFormat FROM programproperty", objCnn).Rows(0)("CurrencyFormat").ToString
        End Sub

        ''' <summary>
        ''' Loads the pay types that are available, by PayTypeID.
        ''' </summary>
        Public Shared Sub SetPOSComputerPropertyAndPaymentAvailable(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal computerID As Integer, ByVal staffID As Integer)
            dtPayTypeAvailable = dbUtil.List("SELECT PayTypeID, PayTypeName FROM paytype WHERE IsAvailable = 1 ORDER BY PayTypeID", objCnn)
        End Sub

        ''' <summary>
        ''' Loads the shop's name and VAT, then marks the shop as the one loaded.
        ''' </summary>
        Public Shared Sub SetShopPropertyAndOperateTimeVAT(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByVal computerID As Integer)
            Dim shopRow As DataRow = dbUtil.List("SELECT ShopName, VATPercent FROM shop_data WHERE ShopID = @shopID", objCnn, New MySqlParameter("@shopID", shopID)).Rows(0)
            POSShopName = shopRow("ShopName").ToString
            POSVATPercent = CDec(shopRow("VATPercent"))
            POSShopID = shopID
        End Sub

        Public Shared Sub SetStaffDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer)
            Dim staffRow As DataRow = dbUtil.List("SELECT StaffID, StaffName FROM staffs WHERE StaffID = @staffID", objCnn, New MySqlParameter("@staffID", staffID)).Rows(0)
            POSStaffData = New Staff_Data With {.StaffID = CInt(staffRow("StaffID")), .StaffName = staffRow("StaffName").ToString}
        End Sub

    End Class

    ''' <summary>
    ''' The label table of every language, and the language that reports are built in.
    ''' </summary>
    Public Module POSLanguageFunction

        Public dtPOSLanguage As DataTable
        Public POSLangID As Integer

        Public Sub SetLanguageXMLFileFromTabletWebService(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection)
            dtPOSLanguage = dbUtil.List("SELECT LangID, TextID, LangText FROM poslanguage", objCnn)
        End Sub

        ''' <summary>
        ''' The text of textID in POSLangID, else defaultText.
        ''' </summary>
        Public Function GetLangText(ByVal textID As Integer, ByVal defaultText As String) As String
            Dim foundRows() As DataRow = dtPOSLanguage.Select("LangID = " & POSLangID & " AND TextID = " & textID)
            If foundRows.Length = 0 Then Return defaultText
            Return foundRows(0)("LangText").ToString
        End Function

    End Module

End Namespace

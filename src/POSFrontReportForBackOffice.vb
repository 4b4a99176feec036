' Builds back-office report lines for the end-of-day session report and the sale-by-product report
' by running the front POS report modules and translating their print-line records into a flat
' list of FrontReportForBackOffice_Data. Each public entry point forwards to one of two private
' process functions with a fixed mode or filter. The process first loads shared settings into
' clsUtilData and the language table through InitialFrontUtilVariable, then asks the report module
' for its print lines, then maps each line type and style onto the back-office line type. Results
' come back through ByRef resultList and resultText with a Boolean flag; on failure the list is
' empty and resultText names the failing stage. Because the settings live in shared clsUtilData,
' calls for a different shop or staff member reload them, and calls for the same shop and staff
' reuse them.
Option Explicit On
Option Strict On
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports FrontUtil
Imports FrontUtil.POSLanguageFunction

Public Class POSFrontReportForBackOffice

    ''' <summary>
    ''' The loaders run in a set order: the computer ID is looked up first because the computer and
    ''' shop loaders both need it. POSCurrentDate is reset to today only inside this reload branch,
    ''' so repeated calls for the same shop and staff keep the date from the first call, even after
    ''' midnight.
    ''' </summary>
    Private Shared Sub InitialFrontUtilVariable(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer)
        ' The shop, computer, date and staff settings are loaded only when the shop or the
        ' staff differs from the one loaded last.
        If clsUtilData.POSShopID <> shopID OrElse clsUtilData.POSStaffData Is Nothing OrElse clsUtilData.POSStaffData.StaffID <> staffID Then
            Dim computerID As Integer = ReportSQL.GetComputerIDFromComputerAccess(dbUtil, objCnn, shopID)
            clsUtilData.POSCurrentDate = Date.Now.Date
            clsUtilData.SetPOSMainProperty(dbUtil, objCnn)
            clsUtilData.SetPOSComputerPropertyAndPaymentAvailable(dbUtil, objCnn, computerID, staffID)
            clsUtilData.SetShopPropertyAndOperateTimeVAT(dbUtil, objCnn, shopID, computerID)
            clsUtilData.SetStaffDetail(dbUtil, objCnn, staffID)
        End If
        ' The language table is fetched only when it is missing or empty. POSLangID is set on
        ' every call, so each request can change language without reloading anything.
        If dtPOSLanguage Is Nothing OrElse dtPOSLanguage.Rows.Count = 0 Then
            SetLanguageXMLFileFromTabletWebService(dbUtil, objCnn)
        End If
        POSLangID = langID
    End Sub

#Region "Session Report And Sale By Product"

#Region "End Day Session Report"

    ''' <summary>
    ''' The four session entry points differ only in the display mode they pass on; this one passes
    ''' DisplaySaleAndStockOnly.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startSessionDate As Date, ByVal endSessionDate As Date, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDate, endSessionDate, POSSessionModule.DisplaySaleAndStockOnlyType.DisplaySaleAndStockOnly, resultList, resultText)
    End Function

    ''' <summary>
    ''' Passes CombinePayForSaleItem as the display mode.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_CombineSaleAndNonSale(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startSessionDate As Date, ByVal endSessionDate As Date, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDate, endSessionDate, POSSessionModule.DisplaySaleAndStockOnlyType.CombinePayForSaleItem, resultList, resultText)
    End Function

    ''' <summary>
    ''' Passes SaleOnly as the display mode.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_SaleOnly(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startSessionDate As Date, ByVal endSessionDate As Date, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDate, endSessionDate, POSSessionModule.DisplaySaleAndStockOnlyType.SaleOnly, resultList, resultText)
    End Function

    ''' <summary>
    ''' Passes NonSaleOnly as the display mode.
    ''' </summary>
    Public Shared Function Session_EndDaySessionReportList_NonSaleOnly(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startSessionDate As Date, ByVal endSessionDate As Date, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfEndDaySessionReportProcess(dbUtil, conn, shopID, staffID, langID, startSessionDate, endSessionDate, POSSessionModule.DisplaySaleAndStockOnlyType.NonSaleOnly, resultList, resultText)
    End Function

    ''' <summary>
    ''' exceptText is updated before each stage so that the Catch message says which stage threw.
    ''' For example, an exception while building the session list yields "Error At Create List For
    ''' End Day Report : " followed by the exception text.
    ''' </summary>
    Private Shared Function CreateListOfEndDaySessionReportProcess(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startSessionDate As Date, ByVal endSessionDate As Date, ByVal saleAndStockOnlyType As POSSessionModule.DisplaySaleAndStockOnlyType, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Dim exceptText As String = ""
        Try
            exceptText = "Initial Front Util Variable"
            ' This must come first: the session module and the list call below read POSCurrentDate
            ' and POSStaffData from clsUtilData, which this call fills.
            InitialFrontUtilVariable(dbUtil, conn, shopID, staffID, langID)
            Dim sessionModule As New POSSessionModule.POSSessionModule(dbUtil, conn)
            ' The report date comes from the shared clsUtilData value, which is refreshed only
            ' when the shop or staff changes.
            sessionModule.SetSessionReportProperty(True, clsUtilData.POSCurrentDate)

            exceptText = "Create List For End Day Report"
            Dim listOfPrintSessionData As List(Of POSSessionModule.PrintSession_Data) = sessionModule.CreateAllSessionInOneDayListForBackOfficeReport(startSessionDate, endSessionDate, clsUtilData.POSStaffData, saleAndStockOnlyType)

            exceptText = "Convert Print Session List To Report Data List"
            ' A new list replaces whatever the caller passed in, so results are never appended to
            ' an earlier call's lines.
            resultList = New List(Of FrontReportForBackOffice_Data)
            For Each printSessionData In listOfPrintSessionData
                Dim lineType As FrontReportForBackOffice_Data.ReportLineType
                Select Case printSessionData.LineType
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_AccrossPage
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_AccrossPage
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_BlankLine
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_Line
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_Line
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_Print3Column
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_PrintLeft
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_PrintRight
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintRight
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_PrintCenter
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter
                    Case POSSessionModule.PrintSession_Data.SessionLineType.LineType_PrintLeftRight
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight
                    ' Any session line type without a mapping falls back to a left-aligned line,
                    ' so its text still appears rather than being dropped.
                    Case Else
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft
                End Select
                ' The underline, bold and header flags are copied unchanged from the session line.
                resultList.Add(FrontReportForBackOffice_Data.NewFrontReportData(lineType, printSessionData.LeftText, printSessionData.RightText, printSessionData.CenterText, printSessionData.IsUnderLine, printSessionData.IsBold, printSessionData.IsHeader))
            Next

        Catch ex As Exception
            ' Lines converted before the failure are discarded, so the caller gets either the full
            ' report or an empty list.
            resultList = New List(Of FrontReportForBackOffice_Data)
            resultText = "Error At " & exceptText & " : " & ex.ToString
            Return False
        End Try
        ' On success resultText is cleared, so callers should test the return value rather than
        ' the text.
        resultText = ""
        Return True
    End Function

#End Region

#Region "Sale By Product"

    ''' <summary>
    ''' Normal sale: no group or department filter, stock-only and grouping off, and amounts are not
    ''' the only thing shown.
    ''' </summary>
    Public Shared Function SaleByProduct_ForNormalSale(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfSaleByProductReportProcess(dbUtil, conn, shopID, staffID, langID, startDate, endDate, "", "", False, False, False, resultList, resultText)
    End Function

    ''' <summary>
    ''' Turns on stock-only mode and passes the caller's choice of grouping by each stock item.
    ''' </summary>
    Public Shared Function SaleByProduct_ForStockOnly(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal groupByEachStockOnly As Boolean, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfSaleByProductReportProcess(dbUtil, conn, shopID, staffID, langID, startDate, endDate, "", "", True, groupByEachStockOnly, False, resultList, resultText)
    End Function

    ''' <summary>
    ''' Turns on amount-only display and passes the group and department filters through unchanged.
    ''' </summary>
    Public Shared Function SaleByProduct_DisplayOnlyAmount_ForNormalSale(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal viewForProductGroupID As String, ByVal viewForProductDeptID As String, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfSaleByProductReportProcess(dbUtil, conn, shopID, staffID, langID, startDate, endDate, viewForProductGroupID, viewForProductDeptID, False, False, True, resultList, resultText)
    End Function

    ''' <summary>
    ''' Combines stock-only mode, the grouping choice and the amount-only display with the group and
    ''' department filters.
    ''' </summary>
    Public Shared Function SaleByProduct_DisplayOnlyAmount_ForStockOnly(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal groupByEachStockOnly As Boolean, ByVal viewForProductGroupID As String, ByVal viewForProductDeptID As String, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean
        Return CreateListOfSaleByProductReportProcess(dbUtil, conn, shopID, staffID, langID, startDate, endDate, viewForProductGroupID, viewForProductDeptID, True, groupByEachStockOnly, True, resultList, resultText)
    End Function

    Private Shared Function CreateListOfSaleByProductReportProcess(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal staffID As Integer, ByVal langID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal viewForProductGroupID As String, ByVal viewForProductDeptID As String, ByVal isForStockOnly As Boolean, ByVal isGroupByEachStockOnly As Boolean, ByVal displayOnlyAmount As Boolean, ByRef resultList As List(Of FrontReportForBackOffice_Data), ByRef resultText As String) As Boolean

        Dim exceptText As String = ""
        Try
            exceptText = "Initial Front Util Variable"
            InitialFrontUtilVariable(dbUtil, conn, shopID, staffID, langID)
            ' The report module is built after initialization because it takes the staff data that
            ' InitialFrontUtilVariable loads.
            Dim posFrontReportModule As New POSFrontReport.POSDisplayFrontReport(dbUtil, conn, clsUtilData.POSStaffData)
            Dim resultPrintOrderList As New List(Of POSTypeClass.PrintReceiptOrder_Data)

            exceptText = "Create List For Sale By Product"
            ' A failure reported by the module, rather than thrown, comes back here: its own
            ' message in resultText gets the stage prefix, and an empty list is returned.
            If posFrontReportModule.SaleByProduct_CreateReportPrintList(shopID, startDate, endDate, viewForProductGroupID, viewForProductDeptID, isForStockOnly, isGroupByEachStockOnly, displayOnlyAmount, resultPrintOrderList, resultText) = False Then
                resultList = New List(Of FrontReportForBackOffice_Data)
                resultText = "Error At " & exceptText & " : " & resultText
                Return False
            End If

            exceptText = "Convert SaleByProduct List To Report Data List"
            resultList = New List(Of FrontReportForBackOffice_Data)
            For Each printOrderData In resultPrintOrderList
                Dim lineType As FrontReportForBackOffice_Data.ReportLineType
                Select Case printOrderData.LineType
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_AccrossPage
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_AccrossPage
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_BlankLine
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_Line
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_Line
                    ' All three-column variants, including the total-quantity ones, become a plain
                    ' three-column line, because the back-office line type has no separate total
                    ' form.
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_Print3Column, POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_TotalQuantityPrint3Column, POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_TotalLineTypeQuantityPrint3Column
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column
                    ' Group and department display lines are shown as three-column lines, with the
                    ' name placed before the left text.
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_DisplaySaleByProductGroup, POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_DisplaySaleByProductGroupAndDepartment
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_Print3Column
                        ' The name is joined to the left text with no separator. For example,
                        ' NameText "Drinks " and LeftText "12" give "Drinks 12", so any spacing
                        ' must already be inside NameText.
                        printOrderData.LeftText = printOrderData.NameText & printOrderData.LeftText
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_PrintLeft
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_PrintRight
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintRight
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_PrintCenter
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintCenter
                    ' The total-quantity left-right variant collapses to an ordinary left-right
                    ' line.
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_PrintLeftRight, POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_TotalQuantityPrintLeftRight
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight
                    ' A new-line record becomes a blank line, since the back-office type has no
                    ' separate new-line kind.
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_NewLine
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_BlankLine
                    Case POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType.LineType_QRCode
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_QRCode
                    ' Unmapped line types fall back to a left-aligned line, as in the session
                    ' conversion.
                    Case Else
                        lineType = FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeft
                End Select
                Dim isBold As Boolean
                Dim isHeader As Boolean
                Dim isUnderline As Boolean
                ' FontType values 1 and 2 both mark the line as bold and as a header, and every
                ' other value gives plain text. Underline is never set for this report.
                Select Case printOrderData.FontType
                    Case 1, 2
                        isBold = True
                        isHeader = True
                        isUnderline = False
                    Case Else
                        isBold = False
                        isHeader = False
                        isUnderline = False
                End Select
                resultList.Add(FrontReportForBackOffice_Data.NewFrontReportData(lineType, printOrderData.LeftText, printOrderData.RightText, printOrderData.CenterText, isUnderline, isBold, isHeader))
            Next

        Catch ex As Exception
            ' As in the session process, partial output is discarded and the exception text,
            ' including its stack trace, is returned with the stage name.
            resultList = New List(Of FrontReportForBackOffice_Data)
            resultText = "Error At " & exceptText & " : " & ex.ToString
            Return False
        End Try
        ' A successful run clears any message the report module left in resultText.
        resultText = ""
        Return True
    End Function

#End Region

#End Region

End Class

''' <summary>
''' Holds one display row of a back-office report: an alignment or line kind, up to three text
''' parts, and style flags, all as public fields.
''' </summary>
Public Class FrontReportForBackOffice_Data

    ''' <summary>
    ''' Copies the seven arguments into a new row as given, without validation; text arguments may
    ''' be Nothing if the source line had none.
    ''' </summary>
    Public Shared Function NewFrontReportData(ByVal lineType As ReportLineType, ByVal leftText As String, ByVal rightText As String, ByVal centerText As String, ByVal isUnderLine As Boolean, ByVal isBold As Boolean, ByVal isHeader As Boolean) As FrontReportForBackOffice_Data
        Dim result As New FrontReportForBackOffice_Data
        result.LineType = lineType
        result.LeftText = leftText
        result.RightText = rightText
        result.CenterText = centerText
        result.IsUnderLine = isUnderLine
        result.IsBold = isBold
        result.IsHeader = isHeader
        Return result
    End Function

    Public LineType As ReportLineType
    Public LeftText As String
    Public RightText As String
    Public CenterText As String
    Public IsUnderLine As Boolean
    Public IsBold As Boolean
    Public IsHeader As Boolean

    ''' <summary>
    ''' The members have explicit numbers 0 to 8, so reordering them in the source does not change
    ''' the value stored for each kind.
    ''' </summary>
    Public Enum ReportLineType
        LineType_PrintLeft = 0
        LineType_PrintRight = 1
        LineType_PrintCenter = 2
        LineType_PrintLeftRight = 3
        LineType_Print3Column = 4
        LineType_BlankLine = 5
        LineType_AccrossPage = 6
        LineType_Line = 7
        LineType_QRCode = 8
    End Enum

End Class

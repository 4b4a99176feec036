Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSTypeClass
Imports FrontUtil
Imports FrontUtil.POSLanguageFunction
Imports POSSessionModule.PrintSession_Data.SessionLineType

Namespace Global.POSSessionModule

    ''' <summary>
    ''' This value picks the sections of each day's report. The first value gives separate Sale and
    ''' Stock Only sections, CombinePayForSaleItem gives one section of all items, and the last two
    ''' give one section each.
    ''' </summary>
    Public Enum DisplaySaleAndStockOnlyType
        DisplaySaleAndStockOnly
        CombinePayForSaleItem
        SaleOnly
        NonSaleOnly
    End Enum

    ''' <summary>
    ''' One line of a printed session report.
    ''' </summary>
    Public Class PrintSession_Data

        ''' <summary>
        ''' The layout of a line: its alignment, a rule, or AccrossPage, which ends each day's
        ''' block.
        ''' </summary>
        Public Enum SessionLineType
            LineType_PrintLeft
            LineType_PrintRight
            LineType_PrintCenter
            LineType_PrintLeftRight
            LineType_Print3Column
            LineType_BlankLine
            LineType_AccrossPage
            LineType_Line
        End Enum

        Public LineType As SessionLineType
        ''' <summary>
        ''' The texts default to "", so any text an AddLine call leaves out is empty rather than
        ''' Nothing.
        ''' </summary>
        Public LeftText As String = ""
        Public CenterText As String = ""
        Public RightText As String = ""
        Public IsUnderLine As Boolean
        ''' <summary>
        ''' AddLine always sets IsBold and IsHeader together, from its single isBoldHeader argument.
        ''' </summary>
        Public IsBold As Boolean
        Public IsHeader As Boolean

    End Class

    ''' <summary>
    ''' Builds the end-day report of the closed sessions of clsUtilData.POSShopID.
    ''' </summary>
    Public Class POSSessionModule

        ''' <summary>
        ''' Picks the paid transactions of the closed sessions of one day of the shop.
        ''' </summary>
        Private Const DayTransactionSQL As String = "(TransactionID, ComputerID) IN (SELECT t.TransactionID, t.ComputerID FROM session s INNER JOIN ordertransaction t ON t.SessionID = s.SessionID AND t.ComputerID = s.ComputerID" &
            " WHERE s.ShopID = @shopID AND s.SessionDate = @sessionDate AND s.CloseSessionDateTime IS NOT NULL AND t.TransactionStatusID = 2)"

        Private dbUtil As CDBUtil
        Private objCnn As MySqlConnection
        ''' <summary>
        ''' showPrintDate stays False until SetSessionReportProperty is called, so no "Print Date"
        ''' line appears before that.
        ''' </summary>
        Private showPrintDate As Boolean
        Private printDate As Date

        Public Sub New(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection)
            Me.dbUtil = dbUtil
            Me.objCnn = objCnn
        End Sub

        ''' <summary>
        ''' This must be called before CreateAllSessionInOneDayListForBackOfficeReport for the print
        ''' date to show.
        ''' </summary>
        Public Sub SetSessionReportProperty(ByVal showPrintDate As Boolean, ByVal printDate As Date)
            Me.showPrintDate = showPrintDate
            Me.printDate = printDate
        End Sub

        ''' <summary>
        ''' One report for each day from startSessionDate to endSessionDate that has closed
        ''' sessions; open sessions are left out.
        ''' </summary>
        Public Function CreateAllSessionInOneDayListForBackOfficeReport(ByVal startSessionDate As Date, ByVal endSessionDate As Date, ByVal staffData As Staff_Data, ByVal displayType As DisplaySaleAndStockOnlyType) As List(Of PrintSession_Data)
            Dim result As New List(Of PrintSession_Data)
            ' Only closed sessions of clsUtilData.POSShopID are read, so the shop must be loaded
            ' into shared state first. The rows are sorted by date, computer and session, which
            ' sets the order of the blocks and of the session lines.
            Dim dtSession As DataTable = dbUtil.List("SELECT s.SessionDate, s.SessionID, c.ComputerName, s.OpenSessionDateTime, s.CloseSessionDateTime FROM session s INNER JOIN computername c ON c.ComputerID = s.ComputerID" &
                " WHERE s.ShopID = @shopID AND s.SessionDate BETWEEN @startDate AND @endDate AND s.CloseSessionDateTime IS NOT NULL ORDER BY s.SessionDate, s.ComputerID, s.SessionID", objCnn,
                New MySqlParameter("@shopID", clsUtilData.POSShopID), New MySqlParameter("@startDate", startSessionDate.Date), New MySqlParameter("@endDate", endSessionDate.Date))
            ' Each distinct session date gets one block. Days without closed sessions are skipped,
            ' and an empty range gives an empty list.
            For Each sessionDate In dtSession.AsEnumerable().Select(Function(row) CDate(row("SessionDate"))).Distinct()
                AddLine(result, LineType_PrintCenter, clsUtilData.POSShopName, "", isBoldHeader:=True)
                AddLine(result, LineType_PrintCenter, GetLangText(1, "End Day Report"), "", isBoldHeader:=True)
                AddLine(result, LineType_PrintLeftRight, GetLangText(2, "Session Date"), sessionDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                AddLine(result, LineType_PrintLeftRight, GetLangText(3, "Print By"), staffData.StaffName)
                If showPrintDate Then
                    AddLine(result, LineType_PrintLeftRight, GetLangText(4, "Print Date"), printDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                End If
                AddLine(result, LineType_Line, "", "")
                For Each sessionRow In dtSession.AsEnumerable().Where(Function(row) CDate(row("SessionDate")) = sessionDate)
                    ' Each session line reads like "POS 1 #1" on the left and "08:00 - 17:00" on
                    ' the right.
                    AddLine(result, LineType_PrintLeftRight, sessionRow("ComputerName").ToString & " #" & sessionRow("SessionID").ToString,
                        CDate(sessionRow("OpenSessionDateTime")).ToString("HH:mm", CultureInfo.InvariantCulture) & " - " & CDate(sessionRow("CloseSessionDateTime")).ToString("HH:mm", CultureInfo.InvariantCulture))
                Next
                AddLine(result, LineType_Line, "", "")

                ' DayTransactionSQL narrows the items to the paid transactions of that day's
                ' closed sessions. Each List call builds its own command, so the same parameter
                ' names can be reused in the payment query.
                Dim dtItem As DataTable = dbUtil.List("SELECT p.IsStockOnly, d.Amount, d.TotalRetailPrice FROM orderdetail d INNER JOIN products p ON p.ProductID = d.ProductID WHERE " & DayTransactionSQL, objCnn, New MySqlParameter("@shopID", clsUtilData.POSShopID), New MySqlParameter("@sessionDate", sessionDate))
                ' A displayType outside the four cases adds no item section, but the rule and
                ' payment lines still follow.
                Select Case displayType
                    Case DisplaySaleAndStockOnlyType.DisplaySaleAndStockOnly
                        ' The last argument matches IsStockOnly: 0 selects sale items, 1 selects
                        ' stock-only items, and -1 selects all items.
                        AddSection(result, dtItem, GetLangText(5, "Sale"), 0)
                        AddSection(result, dtItem, GetLangText(6, "Stock Only"), 1)
                    Case DisplaySaleAndStockOnlyType.CombinePayForSaleItem
                        AddSection(result, dtItem, GetLangText(7, "Sale And Stock Only"), -1)
                    Case DisplaySaleAndStockOnlyType.SaleOnly
                        AddSection(result, dtItem, GetLangText(5, "Sale"), 0)
                    Case DisplaySaleAndStockOnlyType.NonSaleOnly
                        AddSection(result, dtItem, GetLangText(6, "Stock Only"), 1)
                End Select
                AddLine(result, LineType_Line, "", "")

                Dim dtPay As DataTable = dbUtil.List("SELECT PayTypeID, PayAmount FROM orderpaydetail WHERE " & DayTransactionSQL, objCnn, New MySqlParameter("@shopID", clsUtilData.POSShopID), New MySqlParameter("@sessionDate", sessionDate))
                AddLine(result, LineType_PrintLeft, GetLangText(10, "Payment"), "", isUnderLine:=True)
                ' Only available pay types are listed, in PayTypeID order. Payments of other types
                ' are left out, and an available type with no payments shows zero.
                ' dtPayTypeAvailable must be loaded first.
                For Each payTypeRow As DataRow In clsUtilData.dtPayTypeAvailable.Rows
                    ' The day's payments are summed per type. The tests show Cash as 9.50 and
                    ' Credit Card as 9.00.
                    Dim payAmount As Decimal = dtPay.AsEnumerable().Where(Function(row) CInt(row("PayTypeID")) = CInt(payTypeRow("PayTypeID"))).Sum(Function(row) CDec(row("PayAmount")))
                    AddLine(result, LineType_PrintLeftRight, payTypeRow("PayTypeName").ToString, payAmount.ToString(clsUtilData.POSCurrencyFormat, CultureInfo.InvariantCulture))
                Next
                AddLine(result, LineType_AccrossPage, "", "")
            Next
            Return result
        End Function

        ''' <summary>
        ''' Title, total and VAT of the items whose IsStockOnly is isStockOnly, or of all items
        ''' when isStockOnly is -1.
        ''' </summary>
        Private Shared Sub AddSection(ByVal result As List(Of PrintSession_Data), ByVal dtItem As DataTable, ByVal title As String, ByVal isStockOnly As Integer)
            ' The filtered sequence is lazy and is enumerated twice, once for the amount total and
            ' once for the quantity.
            Dim itemRows = dtItem.AsEnumerable().Where(Function(row) isStockOnly = -1 OrElse CInt(row("IsStockOnly")) = isStockOnly)
            Dim totalPrice As Decimal = itemRows.Sum(Function(row) CDec(row("TotalRetailPrice")))
            AddLine(result, LineType_PrintLeft, title, "", isUnderLine:=True)
            AddLine(result, LineType_Print3Column, GetLangText(8, "Total"), totalPrice.ToString(clsUtilData.POSCurrencyFormat, CultureInfo.InvariantCulture),
                centerText:=itemRows.Sum(Function(row) CDec(row("Amount"))).ToString("#,##0.##", CultureInfo.InvariantCulture))
            ' VAT is taken as included in the price: total × p / (100 + p). With p = 7, a total of
            ' 17.50 gives 1.1449, printed as 1.14, and a total of 5.00 gives 0.33.
            AddLine(result, LineType_PrintLeftRight, GetLangText(9, "VAT"),
                (totalPrice * clsUtilData.POSVATPercent / (100 + clsUtilData.POSVATPercent)).ToString(clsUtilData.POSCurrencyFormat, CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>
        ''' centerText comes after rightText and is optional, so three-column lines pass it by name.
        ''' </summary>
        Private Shared Sub AddLine(ByVal result As List(Of PrintSession_Data), ByVal lineType As PrintSession_Data.SessionLineType, ByVal leftText As String, ByVal rightText As String, Optional ByVal centerText As String = "", Optional ByVal isUnderLine As Boolean = False, Optional ByVal isBoldHeader As Boolean = False)
            result.Add(New PrintSession_Data With {.LineType = lineType, .LeftText = leftText, .CenterText = centerText, .RightText = rightText, .IsUnderLine = isUnderLine, .IsBold = isBoldHeader, .IsHeader = isBoldHeader})
        End Sub

    End Class

End Namespace

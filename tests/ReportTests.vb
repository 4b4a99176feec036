Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSFrontReportForBackOffice
Imports Report = POSFrontReportForBackOffice.POSFrontReportForBackOffice

''' <summary>
''' The reports against the sample database of setup-db.sh (shop 1, staff 1, 1-2 December 2026).
''' All in one class: the reports keep shared state.
''' </summary>
Public Class ReportTests

    Private ReadOnly dbUtil As New CDBUtil
    Private ReadOnly conn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POS_DB"), "Server=localhost;Database=pos;Uid=pos;Pwd=pos"))
    Private ReadOnly startDate As New Date(2026, 12, 1)
    Private ReadOnly endDate As New Date(2026, 12, 2)
    ''' <summary>
    ''' Every report call overwrites resultList and resultText through its ByRef arguments, so each
    ''' assertion reads the latest call only.
    ''' </summary>
    Private resultList As List(Of FrontReportForBackOffice_Data)
    Private resultText As String

    ''' <summary>
    ''' The report's lines as "left|center|right", joined by ";".
    ''' </summary>
    Private Function Text(ByVal isSuccess As Boolean) As String
        ' A failed call reports its resultText as the assertion message. A successful call must
        ' leave resultText as "".
        Assert.True(isSuccess, resultText)
        Assert.Equal("", resultText)
        Return String.Join(";", resultList.Select(Function(line) line.LeftText & "|" & line.CenterText & "|" & line.RightText))
    End Function

    <Fact>
    Public Sub SessionReportShowsSaleAndStockOnlyOfClosedSessionsAndPaidTransactions()
        ' The arguments are shop 1, staff 1 and language 1 over 1–2 December.
        Dim lines As String = Text(Report.Session_EndDaySessionReportList(dbUtil, conn, 1, 1, 1, startDate, endDate, resultList, resultText))
        Assert.Contains("Riverside Cafe||;End Day Report||;Session Date||01/12/2026;Print By||Anna", lines)
        ' The string ends on the next day's shop line, which shows the empty across-page line
        ' ("||") between the two date blocks.
        Assert.Contains("POS 1 #1||08:00 - 17:00;POS 2 #1||09:00 - 18:00;||;Sale||;Total|6|17.50;VAT||1.14;" &
            "Stock Only||;Total|11|5.00;VAT||0.33;||;Payment||;Cash||9.50;Credit Card||9.00;||;Riverside Cafe||", lines)
        ' POS 2's open session of 2 December, its sale and the unavailable Voucher are left out.
        Assert.Contains("POS 1 #2||08:00 - 16:30;||;Sale||;Total|1|3.00", lines)
        Assert.DoesNotContain("POS 2 #2", lines)
        Assert.DoesNotContain("Voucher", lines)
        ' The first line, the shop name, is both bold and a header.
        Assert.True(resultList(0).IsBold AndAlso resultList(0).IsHeader)
        Assert.Equal(FrontReportForBackOffice_Data.ReportLineType.LineType_AccrossPage, resultList.Last.LineType)
        ' The same shop for another staff: that staff prints it, and an unknown one fails.
        Assert.Contains("Print By||Ben", Text(Report.Session_EndDaySessionReportList(dbUtil, conn, 1, 2, 1, startDate, endDate, resultList, resultText)))
        ' Staff 99 does not exist, so the call returns False.
        Assert.False(Report.Session_EndDaySessionReportList(dbUtil, conn, 1, 99, 1, startDate, endDate, resultList, resultText))
    End Sub

    <Fact>
    Public Sub SessionReportCombinesSaleAndStockOnly()
        Dim lines As String = Text(Report.Session_EndDaySessionReportList_CombineSaleAndNonSale(dbUtil, conn, 1, 1, 1, startDate, endDate, resultList, resultText))
        ' Combining the sections adds 6+11 = 17 items and 17.50+5.00 = 22.50, and 22.50×7/107
        ' gives VAT 1.47.
        Assert.Contains("Sale And Stock Only||;Total|17|22.50;VAT||1.47;||;Payment||", lines)
    End Sub

    <Fact>
    Public Sub SessionReportShowsSaleOnly()
        Dim lines As String = Text(Report.Session_EndDaySessionReportList_SaleOnly(dbUtil, conn, 1, 1, 1, startDate, endDate, resultList, resultText))
        Assert.Contains("Sale||;Total|6|17.50;VAT||1.14;||", lines)
        Assert.DoesNotContain("Stock Only", lines)
    End Sub

    <Fact>
    Public Sub SessionReportShowsStockOnlyOnly()
        Dim lines As String = Text(Report.Session_EndDaySessionReportList_NonSaleOnly(dbUtil, conn, 1, 1, 1, startDate, endDate, resultList, resultText))
        Assert.Contains("||;Stock Only||;Total|11|5.00;VAT||0.33;||", lines)
        ' "Sale||" would match only a Sale section title line.
        Assert.DoesNotContain("Sale||", lines)
    End Sub

    <Fact>
    Public Sub SaleByProductSumsPaidSaleItemsByGroup()
        Dim lines As String = Text(Report.SaleByProduct_ForNormalSale(dbUtil, conn, 1, 1, 1, startDate, endDate, resultList, resultText))
        ' Drinks sums 3+2+1 = 6 items and 9.00+7.00+2.00 = 18.00. The total sums 6+3 = 9 items and
        ' 18.00+7.50 = 25.50.
        Assert.Equal("Riverside Cafe||;Sale By Product||;01/12/2026||02/12/2026;Print By||Anna;||;" &
            "Drinks|6|18.00;Espresso|3|9.00;Latte|2|7.00;Green Tea|1|2.00;Food|3|7.50;Croissant|3|7.50;||;Total|9|25.50", lines)
        ' Indexes 0–4 hold the header lines, 5 is Drinks, 6 is Espresso and 12 is Total.
        Assert.True(resultList(5).IsBold AndAlso Not resultList(6).IsBold AndAlso resultList(12).IsBold)
    End Sub

    <Fact>
    Public Sub StockOnlyByProductGroupsByDepartmentWhenAsked()
        ' True asks for a subtotal line for each department.
        Dim lines As String = Text(Report.SaleByProduct_ForStockOnly(dbUtil, conn, 1, 1, 1, startDate, endDate, True, resultList, resultText))
        Assert.Contains("Stock Only By Product||", lines)
        ' Supplies sums 1+15 = 16 items and 4.00+2.50 = 6.50. Packaging sums 5+10 = 15 items and
        ' 1.50+1.00 = 2.50.
        Assert.Contains("Supplies|16|6.50;Supplies - Cleaning|1|4.00;Detergent|1|4.00;Supplies - Packaging|15|2.50;Napkins|5|1.50;Paper Cup|10|1.00;||;Total|16|6.50", lines)
    End Sub

    <Fact>
    Public Sub SaleAmountOnlyKeepsTheChosenGroupsAndDepartments()
        ' Both filters apply together, so only rows of department 1 inside groups 1 or 2 remain.
        ' That leaves Espresso and Latte, 9.00+7.00 = 16.00.
        Dim lines As String = Text(Report.SaleByProduct_DisplayOnlyAmount_ForNormalSale(dbUtil, conn, 1, 1, 1, startDate, endDate, "1,2", "1", resultList, resultText))
        ' The quantity column is blank because only amounts are shown.
        Assert.EndsWith("Drinks||16.00;Espresso||9.00;Latte||7.00;||;Total||16.00", lines)
        Assert.Equal(FrontReportForBackOffice_Data.ReportLineType.LineType_PrintLeftRight, resultList.Last.LineType)
    End Sub

    <Fact>
    Public Sub StockOnlyAmountOnlyShowsAmounts()
        ' False means no department lines, and "" for both filters keeps every group and
        ' department.
        Dim lines As String = Text(Report.SaleByProduct_DisplayOnlyAmount_ForStockOnly(dbUtil, conn, 1, 1, 1, startDate, endDate, False, "", "", resultList, resultText))
        Assert.EndsWith("Supplies||6.50;Detergent||4.00;Napkins||1.50;Paper Cup||1.00;||;Total||6.50", lines)
    End Sub

    <Fact>
    Public Sub EachCallTakesItsOwnLanguage()
        ' Language 2 changes the report title.
        Assert.Contains("Cierre del dia||", Text(Report.Session_EndDaySessionReportList(dbUtil, conn, 1, 1, 2, startDate, endDate, resultList, resultText)))
        Assert.Contains("Venta por producto||", Text(Report.SaleByProduct_ForNormalSale(dbUtil, conn, 1, 1, 2, startDate, endDate, resultList, resultText)))
        ' Going back to language 1 shows the language of one call does not carry over to the next.
        Assert.Contains("End Day Report||", Text(Report.Session_EndDaySessionReportList(dbUtil, conn, 1, 1, 1, startDate, endDate, resultList, resultText)))
    End Sub

    <Fact>
    Public Sub UnknownShopFailsWithAnEmptyList()
        ' Shop 99 does not exist.
        Assert.False(Report.Session_EndDaySessionReportList(dbUtil, conn, 99, 1, 1, startDate, endDate, resultList, resultText))
        ' On this failure the list stays empty and resultText starts with the initialisation error
        ' prefix.
        Assert.Empty(resultList)
        Assert.StartsWith("Error At Initial Front Util Variable : ", resultText)
        Assert.False(Report.SaleByProduct_ForNormalSale(dbUtil, conn, 99, 1, 1, startDate, endDate, resultList, resultText))
        Assert.Empty(resultList)
        Assert.StartsWith("Error At Initial Front Util Variable : ", resultText)
    End Sub

End Class

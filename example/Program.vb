Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSFrontReportForBackOffice
Imports Report = POSFrontReportForBackOffice.POSFrontReportForBackOffice

''' <summary>
''' Prints one report of the sample database, a line for each report line:
''' REPORT SHOPID STAFFID LANGID STARTDATE ENDDATE [GROUPIDS [DEPTIDS]], dates as yyyy-MM-dd.
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        ' The connection string comes from the POS_DB environment variable, with the local sample
        ' database as the fallback. The connection is created but not opened here, and it is
        ' handed as is to every report call.
        Dim conn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POS_DB"), "Server=localhost;Database=pos;Uid=pos;Pwd=pos"))
        Dim dbUtil As New CDBUtil
        Dim shopID As Integer = CInt(args(1))
        Dim staffID As Integer = CInt(args(2))
        Dim langID As Integer = CInt(args(3))
        ' ParseExact with the invariant culture accepts only forms like 2026-12-01. Any other form
        ' throws before any query runs.
        Dim startDate As Date = Date.ParseExact(args(4), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim endDate As Date = Date.ParseExact(args(5), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        ' The group and department filters are optional and become "" when absent. The tests pass
        ' "" to get every group and department.
        Dim groupIDs As String = If(args.Length > 6, args(6), "")
        Dim deptIDs As String = If(args.Length > 7, args(7), "")
        Dim resultList As List(Of FrontReportForBackOffice_Data) = Nothing
        ' This message is kept only when args(0) matches no Case below. In that case isSuccess
        ' stays False, so the message goes to standard error and Main returns 1.
        Dim resultText As String = "Unknown report: " & args(0)
        Dim isSuccess As Boolean = False
        Select Case args(0)
            Case "session"
                isSuccess = Report.Session_EndDaySessionReportList(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
            Case "session-combine"
                isSuccess = Report.Session_EndDaySessionReportList_CombineSaleAndNonSale(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
            Case "session-sale"
                isSuccess = Report.Session_EndDaySessionReportList_SaleOnly(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
            Case "session-nonsale"
                isSuccess = Report.Session_EndDaySessionReportList_NonSaleOnly(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
            Case "sale"
                isSuccess = Report.SaleByProduct_ForNormalSale(dbUtil, conn, shopID, staffID, langID, startDate, endDate, resultList, resultText)
            Case "stock", "stock-each"
                ' One call serves both names. The Boolean is True only for "stock-each", which the
                ' tests show adds a subtotal line for each department.
                isSuccess = Report.SaleByProduct_ForStockOnly(dbUtil, conn, shopID, staffID, langID, startDate, endDate, args(0) = "stock-each", resultList, resultText)
            Case "sale-amount"
                isSuccess = Report.SaleByProduct_DisplayOnlyAmount_ForNormalSale(dbUtil, conn, shopID, staffID, langID, startDate, endDate, groupIDs, deptIDs, resultList, resultText)
            Case "stock-amount", "stock-each-amount"
                isSuccess = Report.SaleByProduct_DisplayOnlyAmount_ForStockOnly(dbUtil, conn, shopID, staffID, langID, startDate, endDate, args(0) = "stock-each-amount", groupIDs, deptIDs, resultList, resultText)
        End Select
        If Not isSuccess Then
            Console.Error.WriteLine(resultText)
            Return 1
        End If
        ' Each line prints as its LineType name, then the left, center and right texts joined by "
        ' | ", then one word for each flag that is set. For example, a bold header line whose left
        ' text is Riverside Cafe ends in "Riverside Cafe |  |  bold header".
        For Each line In resultList
            Console.WriteLine(line.LineType.ToString & " " & line.LeftText & " | " & line.CenterText & " | " & line.RightText &
                If(line.IsBold, " bold", "") & If(line.IsHeader, " header", "") & If(line.IsUnderLine, " underline", ""))
        Next
        ' The exit code is 0 after printing and 1 on failure.
        Return 0
    End Function

End Module

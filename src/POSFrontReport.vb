Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSTypeClass
Imports FrontUtil
Imports FrontUtil.POSLanguageFunction
Imports POSTypeClass.PrintReceiptOrder_Data.SaleReportLineType

Namespace Global.POSFrontReport

    ''' <summary>
    ''' Builds the front reports as print lines.
    ''' </summary>
    Public Class POSDisplayFrontReport

        ''' <summary>
        ''' The constructor sets these three fields and nothing reassigns them. staffData supplies
        ''' only the name on the "Print By" line.
        ''' </summary>
        Private dbUtil As CDBUtil
        Private objCnn As MySqlConnection
        Private staffData As Staff_Data

        Public Sub New(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffData As Staff_Data)
            Me.dbUtil = dbUtil
            Me.objCnn = objCnn
            Me.staffData = staffData
        End Sub

        ''' <summary>
        ''' Sale by product of the paid transactions of the shop from startDate to endDate, by group
        ''' (and department when isGroupByEachStockOnly). viewForProductGroupID and
        ''' viewForProductDeptID are comma-separated IDs, "" for all. On an exception it returns
        ''' False with the exception's message in resultText.
        ''' </summary>
        Public Function SaleByProduct_CreateReportPrintList(ByVal shopID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal viewForProductGroupID As String, ByVal viewForProductDeptID As String, ByVal isForStockOnly As Boolean, ByVal isGroupByEachStockOnly As Boolean, ByVal displayOnlyAmount As Boolean, ByRef resultPrintOrderList As List(Of PrintReceiptOrder_Data), ByRef resultText As String) As Boolean
            ' Any exception from the query or from building the lines is caught below. Lines
            ' already added before the exception stay in resultPrintOrderList.
            Try
                ' The query keeps paid transactions (TransactionStatusID 2) of the shop whose
                ' SaleDate lies inclusively between the two dates. It returns one row per product
                ' with Amount and TotalRetailPrice summed. Details match on both TransactionID and
                ' ComputerID. FIND_IN_SET matches whole comma-separated items: "1,2" keeps groups
                ' 1 and 2, and "" switches the filter off. Rows are ordered by group name, then
                ' department name, then product name.
                Dim dtProduct As DataTable = dbUtil.List("SELECT g.ProductGroupID, g.ProductGroupName, pd.ProductDeptID, pd.ProductDeptName, p.ProductName, SUM(d.Amount) AS Amount, SUM(d.TotalRetailPrice) AS TotalRetailPrice" &
                    " FROM ordertransaction t INNER JOIN orderdetail d ON d.TransactionID = t.TransactionID AND d.ComputerID = t.ComputerID INNER JOIN products p ON p.ProductID = d.ProductID" &
                    " INNER JOIN productdept pd ON pd.ProductDeptID = p.ProductDeptID INNER JOIN productgroup g ON g.ProductGroupID = pd.ProductGroupID" &
                    " WHERE t.ShopID = @shopID AND t.SaleDate BETWEEN @startDate AND @endDate AND t.TransactionStatusID = 2 AND p.IsStockOnly = @isStockOnly" &
                    " AND (@groupIDs = '' OR FIND_IN_SET(g.ProductGroupID, @groupIDs) > 0) AND (@deptIDs = '' OR FIND_IN_SET(pd.ProductDeptID, @deptIDs) > 0)" &
                    " GROUP BY g.ProductGroupID, g.ProductGroupName, pd.ProductDeptID, pd.ProductDeptName, p.ProductID, p.ProductName ORDER BY g.ProductGroupName, pd.ProductDeptName, p.ProductName", objCnn,
                    New MySqlParameter("@shopID", shopID), New MySqlParameter("@startDate", startDate.Date), New MySqlParameter("@endDate", endDate.Date), New MySqlParameter("@isStockOnly", If(isForStockOnly, 1, 0)),
                    New MySqlParameter("@groupIDs", viewForProductGroupID), New MySqlParameter("@deptIDs", viewForProductDeptID))
                ' The rows are materialised once, so the nested grouping below rescans them in
                ' memory instead of querying again.
                Dim productRows = dtProduct.AsEnumerable().ToList()

                ' The shop name, currency format and language table come from shared state, so
                ' clsUtilData and POSLanguageFunction must be loaded before this call. Title lines
                ' use FontType 2.
                resultPrintOrderList.Add(New PrintReceiptOrder_Data With {.LineType = LineType_PrintCenter, .LeftText = clsUtilData.POSShopName, .FontType = 2})
                resultPrintOrderList.Add(New PrintReceiptOrder_Data With {.LineType = LineType_PrintCenter, .LeftText = If(isForStockOnly, GetLangText(12, "Stock Only By Product"), GetLangText(11, "Sale By Product")), .FontType = 2})
                ' The dates print as dd/MM/yyyy, for example 01/12/2026 and 02/12/2026.
                resultPrintOrderList.Add(New PrintReceiptOrder_Data With {.LineType = LineType_PrintLeftRight, .LeftText = startDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), .RightText = endDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)})
                resultPrintOrderList.Add(New PrintReceiptOrder_Data With {.LineType = LineType_PrintLeftRight, .LeftText = GetLangText(3, "Print By"), .RightText = staffData.StaffName})
                resultPrintOrderList.Add(New PrintReceiptOrder_Data With {.LineType = LineType_Line})

                ' Amount-only reports use two-column lines with the quantity left out. The full
                ' reports use three-column lines with the quantity in the center.
                Dim productLineType As PrintReceiptOrder_Data.SaleReportLineType = If(displayOnlyAmount, LineType_PrintLeftRight, LineType_Print3Column)
                ' Distinct keeps first-seen order, so groups follow the query's name order. Two
                ' groups with the same name but different IDs stay separate.
                For Each groupID In productRows.Select(Function(row) CInt(row("ProductGroupID"))).Distinct()
                    Dim groupRows = productRows.Where(Function(row) CInt(row("ProductGroupID")) = groupID).ToList()
                    ' groupRows always has at least one row, because groupID was taken from
                    ' productRows.
                    Dim groupName As String = groupRows(0)("ProductGroupName").ToString
                    ' The group line sums every product row of the group. In the tests, Drinks
                    ' gets 3+2+1 = 6 for the quantity and 9.00+7.00+2.00 = 18.00 for the amount.
                    AddSumLine(resultPrintOrderList, LineType_DisplaySaleByProductGroup, groupName, "", 1, groupRows, displayOnlyAmount)
                    For Each deptID In groupRows.Select(Function(row) CInt(row("ProductDeptID"))).Distinct()
                        Dim deptRows = groupRows.Where(Function(row) CInt(row("ProductDeptID")) = deptID).ToList()
                        ' Department subtotal lines appear only when isGroupByEachStockOnly is
                        ' set. NameText carries the group name and LeftText carries " - " and the
                        ' department name.
                        If isGroupByEachStockOnly Then
                            AddSumLine(resultPrintOrderList, LineType_DisplaySaleByProductGroupAndDepartment, groupName, " - " & deptRows(0)("ProductDeptName").ToString, 1, deptRows, displayOnlyAmount)
                        End If
                        For Each productRow In deptRows
                            ' Each product gets its own line from its single row, with FontType 0
                            ' against 1 for group and total lines. The tests check this as the
                            ' bold difference.
                            AddSumLine(resultPrintOrderList, productLineType, "", productRow("ProductName").ToString, 0, {productRow}, displayOnlyAmount)
                        Next
                    Next
                Next

                ' With no matching rows, the report still has its header, both rule lines and a
                ' total of zero.
                resultPrintOrderList.Add(New PrintReceiptOrder_Data With {.LineType = LineType_Line})
                ' The total sums every product row, for example 6+3 = 9 items and 18.00+7.50 =
                ' 25.50.
                AddSumLine(resultPrintOrderList, If(displayOnlyAmount, LineType_TotalQuantityPrintLeftRight, LineType_TotalQuantityPrint3Column), "", GetLangText(8, "Total"), 1, productRows, displayOnlyAmount)
            Catch ex As Exception
                resultText = ex.Message
                Return False
            End Try
            ' resultText is cleared only on success, so callers can test it for "".
            resultText = ""
            Return True
        End Function

        ''' <summary>
        ''' A line with the quantity and amount of sumRows; the quantity is left out when
        ''' displayOnlyAmount.
        ''' </summary>
        Private Shared Sub AddSumLine(ByVal printList As List(Of PrintReceiptOrder_Data), ByVal lineType As PrintReceiptOrder_Data.SaleReportLineType, ByVal nameText As String, ByVal leftText As String, ByVal fontType As Integer, ByVal sumRows As IEnumerable(Of DataRow), ByVal displayOnlyAmount As Boolean)
            ' The quantity uses "#,##0.##", so 1234.5 prints as 1,234.5 and 3 prints as 3. The
            ' amount uses the shop's currency format. Both use the invariant culture.
            printList.Add(New PrintReceiptOrder_Data With {.LineType = lineType, .NameText = nameText, .LeftText = leftText, .FontType = fontType,
                .CenterText = If(displayOnlyAmount, "", sumRows.Sum(Function(row) CDec(row("Amount"))).ToString("#,##0.##", CultureInfo.InvariantCulture)),
                .RightText = sumRows.Sum(Function(row) CDec(row("TotalRetailPrice"))).ToString(clsUtilData.POSCurrencyFormat, CultureInfo.InvariantCulture)})
        End Sub

    End Class

End Namespace

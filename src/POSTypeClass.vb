Namespace Global.POSTypeClass

    ''' <summary>
    ''' The staff a report is printed by.
    ''' </summary>
    Public Class Staff_Data
        ''' <summary>
        ''' StaffName is printed on the "Print By" lines of both reports.
        ''' </summary>
        Public StaffID As Integer
        Public StaffName As String
    End Class

    ''' <summary>
    ''' One line of a printed sale report.
    ''' </summary>
    Public Class PrintReceiptOrder_Data

        ''' <summary>
        ''' The sale report uses PrintCenter and PrintLeftRight for its header and Line for rules.
        ''' Product lines use Print3Column, or PrintLeftRight when only amounts are shown. Group and
        ''' department lines use DisplaySaleByProductGroup and
        ''' DisplaySaleByProductGroupAndDepartment, and the total uses one of the TotalQuantity
        ''' types.
        ''' </summary>
        Public Enum SaleReportLineType
            LineType_PrintLeft
            LineType_PrintRight
            LineType_PrintCenter
            LineType_PrintLeftRight
            LineType_Print3Column
            LineType_BlankLine
            LineType_NewLine
            LineType_AccrossPage
            LineType_Line
            LineType_QRCode
            LineType_TotalQuantityPrint3Column
            LineType_TotalLineTypeQuantityPrint3Column
            LineType_TotalQuantityPrintLeftRight
            LineType_DisplaySaleByProductGroup
            LineType_DisplaySaleByProductGroupAndDepartment
        End Enum

        Public LineType As SaleReportLineType
        Public LeftText As String = ""
        Public CenterText As String = ""
        Public RightText As String = ""
        ''' <summary>
        ''' NameText holds the group name on group and department subtotal lines and is ""
        ''' otherwise.
        ''' </summary>
        Public NameText As String = ""
        ''' <summary>
        ''' POSDisplayFrontReport sets FontType to 2 for title lines, 1 for group, department and
        ''' total lines, and 0 for product lines.
        ''' </summary>
        Public FontType As Integer

    End Class

End Namespace

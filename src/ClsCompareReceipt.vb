Imports System.Globalization
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Namespace POSReportClass

    ''' <summary>
    ''' Reads one sale for the compare-receipt report.
    ''' </summary>
    Public Class ClsCompareReceipt

        ''' <summary>
        ''' The sale's SaleDate, or the given SaleDate when there is no such sale.
        ''' </summary>
        Public Function ListSaleDate(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer, ByVal SaleDate As Date) As Date
            ' Matches on TransactionID and ComputerID only. The shop is not part of this key, and
            ' the two values bind to @p0 and @p1 in order.
            Dim dtSale As DataTable = objDB.List("SELECT SaleDate FROM ordertransaction WHERE TransactionID = @p0 AND ComputerID = @p1", objCnn, TransactionID, ComputerID)
            If dtSale.Rows.Count > 0 Then Return dtSale.Rows(0).Item("SaleDate")
            ' When no row matches, the caller's own date comes back unchanged.
            Return SaleDate
        End Function

        ''' <summary>
        ''' Fills dt with the receipt as seven text columns. ProductName holds the marker that picks
        ''' a row's layout on the page: "1" receipt heading, "ProductName" caption, "2" totals,
        ''' "4" payment heading, "5" one payment, "3" payment total; order lines keep their name.
        ''' </summary>
        Public Sub ListRecordOrderDetail(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer, ByVal ShopID As Integer, ByVal dt As DataTable)
            ' The same array names the columns and also fills the caption row below, so the
            ' caption cells match the column names.
            Dim ColumnNames() As String = {"No", "ProductName", "Price", "Qty", "Amount", "Discount", "Net"}
            For Each ColumnName As String In ColumnNames
                ' Columns added without a type hold text, and dt must not already have a column by
                ' these names, or Add throws.
                dt.Columns.Add(ColumnName)
            Next

            Dim dtSale As DataTable = objDB.List("SELECT ReceiptNo, TableName FROM ordertransaction WHERE TransactionID = @p0 AND ComputerID = @p1 AND ShopID = @p2", objCnn, TransactionID, ComputerID, ShopID)
            ' With no sale for this shop, dt keeps its columns but gets no rows, and neither lines
            ' nor payments are read.
            If dtSale.Rows.Count = 0 Then Exit Sub
            ' The heading text goes in No and marker "1" goes in ProductName, with the other five
            ' cells left empty, e.g. "Receipt R0001 Table T5".
            dt.Rows.Add("Receipt " & dtSale.Rows(0).Item("ReceiptNo") & " Table " & dtSale.Rows(0).Item("TableName"), "1")
            dt.Rows.Add(ColumnNames)

            Dim Qty, Amount, Discount, Net As Decimal
            ' Amount and Net are worked out in SQL. Ordering by OrderDetailID makes the No count
            ' follow entry order.
            Dim dtLine As DataTable = objDB.List("SELECT ProductName, Price, Qty, Price * Qty AS Amount, Discount, Price * Qty - Discount AS Net FROM orderdetail WHERE TransactionID = @p0 AND ComputerID = @p1 ORDER BY OrderDetailID", objCnn, TransactionID, ComputerID)
            For i As Integer = 0 To dtLine.Rows.Count - 1
                With dtLine.Rows(i)
                    dt.Rows.Add(i + 1, .Item("ProductName"), Money(.Item("Price")), .Item("Qty"), Money(.Item("Amount")), Money(.Item("Discount")), Money(.Item("Net")))
                    ' Totals add the raw numbers, not Money's text, so rounding never piles up:
                    ' Coffee 2 × 45 less 10 and Cake 1 × 60 give Qty 3, Amount 150, Discount 10,
                    ' Net 140.
                    Qty += .Item("Qty")
                    Amount += .Item("Amount")
                    Discount += .Item("Discount")
                    Net += .Item("Net")
                End With
            Next
            dt.Rows.Add("", "2", "Total", Qty, Money(Amount), Money(Discount), Money(Net))

            dt.Rows.Add("Payment", "4")
            Dim TotalPay As Decimal
            ' Each payment puts its type name in No, marker "5" in ProductName and its amount in
            ' Net, in PayDetailID order.
            For Each dtrPay As DataRow In objDB.List("SELECT PayTypeName, Amount FROM paydetail WHERE TransactionID = @p0 AND ComputerID = @p1 ORDER BY PayDetailID", objCnn, TransactionID, ComputerID).Rows
                dt.Rows.Add(dtrPay.Item("PayTypeName"), "5", "", "", "", "", Money(dtrPay.Item("Amount")))
                TotalPay += dtrPay.Item("Amount")
            Next
            ' The label sits in Discount and the sum of all payments sits in Net, e.g. 100 + 40
            ' gives 140.00.
            dt.Rows.Add("", "3", "", "", "", "Total Payment", Money(TotalPay))
        End Sub

        Private Function Money(ByVal Value As Decimal) As String
            ' N2 with the invariant culture gives two decimals, a point and comma grouping
            ' whatever the server culture, so 1234.5 becomes "1,234.50".
            Return Value.ToString("N2", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace

Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Requests the page that ./run.sh tests/data.sql serves and reads its HTML.
''' </summary>
Public Class ViewdetailTests

    ''' <summary>
    ''' One client is shared by every test.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient()

    Private Shared Function GetPage(ByVal Query As String) As HttpResponseMessage
        ' Blocks on Result until the response arrives, and the query is appended without escaping.
        Return Client.GetAsync("http://127.0.0.1:8080/Reports_Reportcompare_Viewdetail.aspx?" & Query).Result
    End Function

    ''' <summary>The page of one sale of shop 1, without the white space between tags.</summary>
    Private Shared Function Html(ByVal TransactionID As Integer) As String
        ' Computer and shop are fixed at 1, so only the sale varies between tests.
        Dim Response As HttpResponseMessage = GetPage("TransactionID=" & TransactionID & "&ComputerID=1&ShopID=1")
        Assert.Equal(HttpStatusCode.OK, Response.StatusCode)
        ' Removing white space between tags lets one assertion match a run of cells as a single
        ' string, whatever the indentation, while text inside cells is kept.
        Return Regex.Replace(Response.Content.ReadAsStringAsync().Result, ">\s+<", "><")
    End Function

    <Fact>
    Public Sub ReceiptShowsEveryRowLayout()
        Dim Page As String = Html(1)
        ' The "1" row becomes one left-aligned cell spanning all seven columns.
        Assert.Contains("<td align=""left"" colspan=""7"">Receipt R0001 Table T5</td>", Page)
        Assert.Contains("<tr style=""background-color:#507093;color:White;font-weight:bold;""><td>No</td><td align=""center"">ProductName</td>", Page)
        ' Rows follow entry order: Coffee 2 × 45 = 90 less 10 gives 80, and Cake 60 has no
        ' discount.
        Assert.Contains("<tr><td>1</td><td>Coffee</td><td>45.00</td><td>2</td><td>90.00</td><td>10.00</td><td>80.00</td></tr>" &
                        "<tr><td>2</td><td>Cake</td><td>60.00</td><td>1</td><td>60.00</td><td>0.00</td><td>60.00</td></tr>", Page)
        ' "Total" spans the first three columns, and the sums are 2 + 1, 90 + 60, 10 + 0 and 80 +
        ' 60.
        Assert.Contains("<td align=""right"" colspan=""3"">Total</td><td>3</td><td>150.00</td><td>10.00</td><td>140.00</td>", Page)
        Assert.Contains("<tr style=""background-color:WhiteSmoke;color:Black;font-weight:bold;""><td align=""left"" colspan=""7"">Payment</td>", Page)
        ' Each "5" row spreads the payment name over two columns and the amount over the other
        ' five.
        Assert.Contains("<td align=""left"" colspan=""2"">Cash</td><td align=""left"" colspan=""5"">100.00</td>", Page)
        Assert.Contains("<td align=""left"" colspan=""2"">Credit Card</td><td align=""left"" colspan=""5"">40.00</td>", Page)
        ' Cash 100 plus card 40 gives 140, the same as the net total of the lines.
        Assert.Contains("<td align=""right"" colspan=""6"">Total Payment</td><td>140.00</td>", Page)
    End Sub

    <Fact>
    Public Sub PromotionHistoryShowsTheShopsChangesOfTheSaleDay()
        Dim Page As String = Html(1)
        Assert.Contains("<span id=""txtProHis"">History Promotions</span>", Page)
        Assert.Contains("<td>R0001</td><td>T5</td><td>(P01) เพิ่มโปรโมชั่น</td><td>Somchai</td>", Page)
        Assert.Contains("<td>R0001</td><td>T5</td><td>(P02) ลบโปรโมชั่น</td><td>Somchai</td>", Page)
        ' Changes of another shop or of the day before the sale must not appear.
        Assert.DoesNotContain("Other Shop Promo", Page)
        Assert.DoesNotContain("Day Before Promo", Page)
    End Sub

    <Fact>
    Public Sub OrderHistoryShowsEachKindOfEntry()
        Dim Page As String = Html(1)
        Assert.Contains("<span id=""txtOrder"">History Orders</span>", Page)
        ' Each of the three entry kinds appears, with the price at two decimals.
        Assert.Contains("<td>Coffee</td><td>2</td><td>45.00</td><td>Order</td><td>Malee</td>", Page)
        Assert.Contains("<td>Tea</td><td>1</td><td>30.00</td><td>Void</td><td>Malee</td>", Page)
        Assert.Contains("<td>Cake</td><td>1</td><td>60.00</td><td>Change</td><td>Malee</td>", Page)
    End Sub

    <Fact>
    Public Sub SaleWithNoHistoryLeavesBothSectionsEmpty()
        Dim Page As String = Html(2)
        Assert.Contains("Receipt R0002 Table T6", Page)
        ' With no history, both labels and both containers are empty and adjacent.
        Assert.Contains("<span id=""txtProHis""></span><div></div><span id=""txtOrder""></span><div></div>", Page)
    End Sub

    <Fact>
    Public Sub NonNumericIdEndsInAnErrorPage()
        ' More failed requests than data.sql lets the page hold connections, then a sale still shows.
        For i As Integer = 1 To 3
            ' Only ShopID is not a number, so the page must fail with a server error instead of
            ' showing the sale.
            Dim Response As HttpResponseMessage = GetPage("TransactionID=1&ComputerID=1&ShopID=abc")
            Assert.Equal(HttpStatusCode.InternalServerError, Response.StatusCode)
            Assert.DoesNotContain("Receipt R0001", Response.Content.ReadAsStringAsync().Result)
        Next
        ' The sale still shows after the failures, so a failed request cannot be holding on to its
        ' connection.
        Assert.Contains("Receipt R0001", Html(1))
    End Sub

End Class

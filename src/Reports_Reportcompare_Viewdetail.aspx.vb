' Renders the detail view of one receipt, selected by the TransactionID, ComputerID and ShopID
' query values, as a grid plus two optional history grids. Page_Load opens the shared connection,
' fills the detail table and reads the sale date, then passes that date to the promotion and order
' history loaders. All loaders reuse objDB and objCnn, so the connection must be open before they
' run, and Page_Unload closes it. RowDataBound restyles detail rows whose ProductName value marks
' a header, subtotal or total kind of row.
Imports System.Globalization
Imports POSMySQL.POSControl
Imports POSReportClass
Imports MySql.Data.MySqlClient
Imports clsTransactionHistoryReport.POSTransactionHistoryReport
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Reports_Reportcompare_Viewdetail : Inherits System.Web.UI.Page

    Private objDB As New CDBUtil()
    ''' <summary>
    ''' Replaced by the connection from EstablishConnection in Page_Load, so the instance created
    ''' here is never the one queried or closed.
    ''' </summary>
    Private objCnn As New MySqlConnection
    Private objInfo As New ClsInfo
    Private getData As New ClsCompareReceipt
    Private InvC As CultureInfo = CultureInfo.InvariantCulture

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection()
        Dim dt As New DataTable

        ' Each query value goes through CInt, so a non-numeric value throws before anything is
        ' bound, while a missing one reads as 0. QueryString lookups ignore case, so "shopID" and
        ' "ShopID" read the same key.
        getData.ListRecordOrderDetail(objDB, objCnn, CInt(Request.QueryString("TransactionID")), CInt(Request.QueryString("ComputerID")), CInt(Request.QueryString("shopID")), dt)
        Dim SaleDate As Date
        ' SaleDate is read from the same transaction and computer as the detail rows and later
        ' limits both history loaders to that one day.
        SaleDate = getData.ListSaleDate(objDB, objCnn, CInt(Request.QueryString("TransactionID")), CInt(Request.QueryString("ComputerID")), SaleDate)

        GvReport.DataSource = dt
        GvReport.DataBind()
        LoadHistoryPromotion(SaleDate)
        LoadHistoryOrder(SaleDate, CInt(Request.QueryString("TransactionID")), CInt(Request.QueryString("ComputerID")))

    End Sub

    ' Unload runs after Load even when Load throws, so the connection goes back to the pool.
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    Protected Sub GvReport_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GvReport.RowDataBound
        If (e.Row.RowType = DataControlRowType.DataRow) Then
            ' ProductName doubles as a row kind marker; values other than the cases below leave
            ' the row exactly as bound.
            Dim Status As String = DataBinder.Eval(e.Row.DataItem, "ProductName")

            ' Each case assumes seven cells, indices 0 to 6, and widens one cell with ColumnSpan
            ' while hiding the cells it now covers, so the row still fills seven columns.
            Select Case Status

                ' Kinds 1 and 4 differ only in background colour; cell 0 spans all seven columns
                ' and cells 1 to 6 are hidden.
                Case "1"
                    e.Row.BackColor = Drawing.Color.White
                    e.Row.ForeColor = Drawing.Color.Black
                    e.Row.Font.Bold = True

                    e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                    e.Row.Cells(0).ColumnSpan = 7

                    For i As Integer = 1 To 6 Step 1
                        e.Row.Cells(i).Visible = False
                    Next

                Case "2"

                    e.Row.BackColor = Drawing.Color.White
                    e.Row.ForeColor = Drawing.Color.Black
                    e.Row.Font.Bold = True

                    e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Right
                    e.Row.Cells(0).ColumnSpan = 3
                    ' Cell 0 spans 3 and covers hidden cells 1 and 2, so the text in cell 2 is
                    ' copied into it before cell 2 is hidden. Cells 3 to 6 stay visible.
                    e.Row.Cells(0).Text = e.Row.Cells(2).Text
                    e.Row.Cells(1).Visible = False
                    e.Row.Cells(2).Visible = False

                Case "3"
                    e.Row.BackColor = Drawing.Color.White
                    e.Row.ForeColor = Drawing.Color.Black
                    e.Row.Font.Bold = True

                    e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Right
                    e.Row.Cells(0).ColumnSpan = 6
                    ' Cell 0 spans 6, covering cells 1 to 5, and shows cell 5's text. Only cell 6
                    ' keeps its own column, for example a total lined up under the last column.
                    e.Row.Cells(0).Text = e.Row.Cells(5).Text
                    e.Row.Cells(1).Visible = False
                    e.Row.Cells(2).Visible = False
                    e.Row.Cells(3).Visible = False
                    e.Row.Cells(4).Visible = False
                    e.Row.Cells(5).Visible = False

                Case "4"
                    e.Row.BackColor = Drawing.Color.WhiteSmoke
                    e.Row.ForeColor = Drawing.Color.Black
                    e.Row.Font.Bold = True

                    e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                    e.Row.Cells(0).ColumnSpan = 7

                    For i As Integer = 1 To 6 Step 1
                        e.Row.Cells(i).Visible = False
                    Next

                Case "5"

                    e.Row.BackColor = Drawing.Color.White
                    e.Row.ForeColor = Drawing.Color.Black
                    e.Row.Font.Bold = True

                    e.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
                    ' The row splits into two parts: cell 0 spans 2 (with cell 1 hidden), and cell
                    ' 2 spans 5 (cells 2 to 6) and shows the text copied from cell 6.
                    e.Row.Cells(0).ColumnSpan = 2
                    e.Row.Cells(1).Visible = False
                    e.Row.Cells(2).Text = e.Row.Cells(6).Text
                    e.Row.Cells(2).HorizontalAlign = HorizontalAlign.Left
                    e.Row.Cells(2).ColumnSpan = 5
                    e.Row.Cells(3).Visible = False
                    e.Row.Cells(4).Visible = False
                    e.Row.Cells(5).Visible = False
                    e.Row.Cells(6).Visible = False

                ' A data row that carries the literal column name is styled like a header, with
                ' cells 1 to 6 centred.
                Case "ProductName"

                    e.Row.BackColor = Drawing.Color.FromName("#507093")
                    e.Row.ForeColor = Drawing.Color.White
                    e.Row.Font.Bold = True
                    For i As Integer = 1 To 6 Step 1
                        e.Row.Cells(i).HorizontalAlign = HorizontalAlign.Center
                    Next

            End Select

        End If
    End Sub

    Public Sub LoadHistoryPromotion(ByVal SaleDate As Date)
        Dim SessionID As String
        SessionID = Session.SessionID

        Dim dtrHistory As DataTable = New DataTable
        Dim dtHistory As DataTable = New DataTable
        Dim strError As String = ""

        Dim Day As Integer
        Dim Month As Integer
        Dim Year As Integer
        ' Start and end dates are the same sale date, so the report covers that single day.
        Year = SaleDate.Year
        Month = SaleDate.Month
        Day = SaleDate.Day

        Dim Day_Last As Integer
        Dim Month_Last As Integer
        Dim Year_Last As Integer
        Year_Last = SaleDate.Year
        Month_Last = SaleDate.Month
        Day_Last = SaleDate.Day

        Dim ListShopID(-1) As Integer
        ' The array starts empty. ReDim to upper bound Length (0) gives one slot, and Length - 1
        ' addresses it, so ListShopID becomes {ShopID}.
        ReDim Preserve ListShopID(ListShopID.Length)
        ListShopID(ListShopID.Length - 1) = CInt(Request.QueryString("ShopID"))

        Dim ListMenuID(-1) As Integer
        ReDim Preserve ListMenuID(ListMenuID.Length)
        ' The same grow-then-fill step runs twice, leaving ListMenuID = {25, 26}. These are the
        ' two FrontFunctionID values the loop below labels.
        ListMenuID(ListMenuID.Length - 1) = 25

        ReDim Preserve ListMenuID(ListMenuID.Length)
        ListMenuID(ListMenuID.Length - 1) = 26

        CreateChangePromotionHistoryReport(objDB, objCnn, ListMenuID, ListShopID, Day, Month, Year, _
                                                       Day_Last, Month_Last, Year_Last, SessionID, dtHistory, strError)


        ' Copies only the columns the promotion grid shows, turning the function ID into a
        ' readable operation label.
        dtrHistory.Columns.Add("ReceiptNo")
        dtrHistory.Columns.Add("TableName")
        dtrHistory.Columns.Add("OperationCode")
        dtrHistory.Columns.Add("ChangeStaffName")
        dtrHistory.Columns.Add("ChangeDateTime")
        dtrHistory.Columns.Add("PromotionName")

        Dim dtrNew As DataRow
        Dim Status As String = ""
        For i As Integer = 0 To dtHistory.Rows.Count - 1
            dtrNew = dtrHistory.NewRow
            dtrNew("ReceiptNo") = dtHistory.Rows(i).Item("ReceiptNo")
            dtrNew("TableName") = dtHistory.Rows(i).Item("TableName")
            ' Rows whose FrontFunctionID is neither 25 nor 26 keep an empty OperationCode.
            If dtHistory.Rows(i).Item("FrontFunctionID") = 25 Then
                dtrNew("OperationCode") = "(" & dtHistory.Rows(i).Item("OperationCode") & ") เพิ่มโปรโมชั่น"
            ElseIf dtHistory.Rows(i).Item("FrontFunctionID") = 26 Then
                dtrNew("OperationCode") = "(" & dtHistory.Rows(i).Item("OperationCode") & ") ลบโปรโมชั่น"
            End If
            dtrNew("ChangeStaffName") = dtHistory.Rows(i).Item("ChangeStaffName")
            dtrNew("ChangeDateTime") = dtHistory.Rows(i).Item("ChangeDateTime")
            dtrNew("PromotionName") = dtHistory.Rows(i).Item("PromotionName")
            dtrHistory.Rows.Add(dtrNew)

        Next
        ' When no history rows exist, gvPromo is left unbound and txtProHis keeps its markup text,
        ' so the section shows no data.
        If dtrHistory.Rows.Count > 0 Then
            gvPromo.DataSource = dtrHistory
            gvPromo.DataBind()
            txtProHis.Text = "History Promotions"
        End If
    End Sub


    Public Sub LoadHistoryOrder(ByVal SaleDate As Date, ByVal TransactionID As Integer, ByVal ComputerID As Integer)
        Dim SessionID As String
        SessionID = Session.SessionID

        Dim dtHistory As DataTable = New DataTable
        Dim dtrHistory As DataTable = New DataTable
        Dim strError As String = ""

        Dim Day As Integer
        Dim Month As Integer
        Dim Year As Integer
        Year = SaleDate.Year
        Month = SaleDate.Month
        Day = SaleDate.Day

        Dim Day_Last As Integer
        Dim Month_Last As Integer
        Dim Year_Last As Integer
        Year_Last = SaleDate.Year
        Month_Last = SaleDate.Month
        Day_Last = SaleDate.Day

        Dim ListShopID(-1) As Integer
        ReDim Preserve ListShopID(ListShopID.Length)
        ListShopID(ListShopID.Length - 1) = CInt(Request.QueryString("ShopID"))

        Dim ListMenuID(-1) As Integer
        ReDim Preserve ListMenuID(ListMenuID.Length)
        ListMenuID(ListMenuID.Length - 1) = 25

        ReDim Preserve ListMenuID(ListMenuID.Length)
        ListMenuID(ListMenuID.Length - 1) = 26

        ' Looks up history by TransactionID and ComputerID rather than by the date and lists built
        ' above, and fills dtrHistory directly, so no column copy is needed.
        CreateHistoryOrderReportByTransaction(objDB, objCnn, TransactionID, ComputerID, True, True, True, 2, SessionID, dtrHistory, strError)

        ' As with promotions, gvOrder and txtOrder change only when at least one history row comes
        ' back.
        If dtrHistory.Rows.Count > 0 Then
            gvOrder.DataSource = dtrHistory
            gvOrder.DataBind()
            txtOrder.Text = "History Orders"
        End If
    End Sub

End Class

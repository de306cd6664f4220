Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Namespace clsTransactionHistoryReport

    ''' <summary>
    ''' History reports of the POS. Each returns False and sets strError when its query fails.
    ''' SessionID is accepted and not needed.
    ''' </summary>
    Public Module POSTransactionHistoryReport

        ''' <summary>
        ''' Promotion changes whose FrontFunctionID is in ListMenuID and whose shop is in ListShopID,
        ''' from the first day through the last day, oldest first.
        ''' </summary>
        Public Function CreateChangePromotionHistoryReport(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ListMenuID() As Integer, ByVal ListShopID() As Integer,
                                                           ByVal Day As Integer, ByVal Month As Integer, ByVal Year As Integer,
                                                           ByVal Day_Last As Integer, ByVal Month_Last As Integer, ByVal Year_Last As Integer,
                                                           ByVal SessionID As String, ByRef dtHistory As DataTable, ByRef strError As String) As Boolean
            Try
                dtHistory = objDB.List("SELECT t.ReceiptNo, t.TableName, h.FrontFunctionID, h.OperationCode, h.ChangeStaffName, h.ChangeDateTime, h.PromotionName " &
                                       "FROM promotionhistory h LEFT JOIN ordertransaction t ON t.TransactionID = h.TransactionID AND t.ComputerID = h.ComputerID " &
                                       "WHERE FIND_IN_SET(h.FrontFunctionID, @p0) AND FIND_IN_SET(h.ShopID, @p1) AND h.ChangeDateTime >= @p2 AND h.ChangeDateTime < @p3 " &
                                       "ORDER BY h.ChangeDateTime", objCnn, String.Join(",", ListMenuID), String.Join(",", ListShopID),
                                       New Date(Year, Month, Day), New Date(Year_Last, Month_Last, Day_Last).AddDays(1))
                Return True
            Catch ex As Exception
                strError = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The transaction's order history, oldest first, with the kinds of entry whose flag is True.
        ''' </summary>
        Public Function CreateHistoryOrderReportByTransaction(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer,
                                                              ByVal ShowOrder As Boolean, ByVal ShowVoid As Boolean, ByVal ShowChange As Boolean, ByVal DecimalDigit As Integer,
                                                              ByVal SessionID As String, ByRef dtHistory As DataTable, ByRef strError As String) As Boolean
            Try
                dtHistory = objDB.List("SELECT ChangeDateTime, ProductName, Qty, FORMAT(Price, @p2) AS Price, ELT(HistoryType, 'Order', 'Void', 'Change') AS Operation, ChangeStaffName " &
                                       "FROM orderhistory WHERE TransactionID = @p0 AND ComputerID = @p1 " &
                                       "AND ((HistoryType = 1 AND @p3) OR (HistoryType = 2 AND @p4) OR (HistoryType = 3 AND @p5)) " &
                                       "ORDER BY ChangeDateTime", objCnn, TransactionID, ComputerID, DecimalDigit, ShowOrder, ShowVoid, ShowChange)
                Return True
            Catch ex As Exception
                strError = ex.Message
                Return False
            End Try
        End Function

    End Module

End Namespace

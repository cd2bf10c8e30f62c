Imports MySql.Data.MySqlClient
Imports POSClearDataSQL
Imports POSMySQL
Imports pRoMiSeUtil.pRoMiSeUtil
Imports Xunit

' Each test makes its own database from src/schema.sql on the MariaDB that scripts/start-mariadb.sh starts.
Public Class ClearDataInDBMySQLTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so each test gets its own database
    ''' under this name. The "N" format has no hyphens, so the name works as an unquoted identifier.
    ''' </summary>
    Private ReadOnly dbName As String = "posclear_" & Guid.NewGuid().ToString("N")
    Private ReadOnly objCnn As MySqlConnection
    Private ReadOnly dbUtil As New POSControl.CDBUtil
    Private ReadOnly day As Date = #12/16/2026#
    ''' <summary>
    ''' other is the day before day. Clears of day must keep its rows, and clears up to day must
    ''' remove them.
    ''' </summary>
    Private ReadOnly other As Date = #12/15/2026#

    Public Sub New()
        ' POS_TEST_CONNECTION overrides the local default. The connection string names no
        ' database, because the test database is created just after.
        objCnn = New MySqlConnection(If(Environment.GetEnvironmentVariable("POS_TEST_CONNECTION"), "Server=127.0.0.1;Port=3307;User ID=pos;Password=pos;SslMode=None"))
        objCnn.Open()
        Exec("Create Database " & dbName)
        ' Switching to the new database before loading the schema puts the schema's tables there.
        objCnn.ChangeDatabase(dbName)
        ' The whole schema file is sent as one multi-statement command.
        Exec(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The database is dropped while the connection is still open, because Exec needs it.
        Exec("Drop Database " & dbName)
        objCnn.Close()
    End Sub

    Private Function Command(strSql As String, values() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(strSql, objCnn)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    Private Sub Exec(strSql As String, ParamArray values() As Object)
        Command(strSql, values).ExecuteNonQuery()
    End Sub

    ' Inserts each row of values into target, such as "Vouchers(VoucherID, VoucherTypeID, Used)".
    Private Sub Insert(target As String, ParamArray rows()() As Object)
        For Each row In rows
            ' One placeholder is made per value, for example {1, "a"} gives "Values (@p0, @p1)".
            ' So each row needs exactly as many values as target lists columns.
            Exec("Insert Into " & target & " Values (" & String.Join(", ", row.Select(Function(v, i) "@p" & i)) & ")", row)
        Next
    End Sub

    ' What a query reads: a row's values joined by commas, the rows sorted and joined by "; ".
    Private Function Rows(strSql As String, ParamArray values() As Object) As String
        Dim dt As New DataTable
        dt.Load(Command(strSql, values).ExecuteReader())
        ' Sorting the row strings makes results independent of query order. The sort compares
        ' text, so "10" would come before "9". An empty result gives "".
        Return String.Join("; ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)).OrderBy(Function(s) s))
    End Function

    ''' <summary>
    ''' The transaction is committed only if job returns; if it throws, nothing is committed and
    ''' Dispose still drops the database.
    ''' </summary>
    Private Sub InTransaction(job As Action(Of MySqlTransaction))
        Dim objTrans As MySqlTransaction = objCnn.BeginTransaction()
        job(objTrans)
        objTrans.Commit()
    End Sub

    <Fact>
    Public Sub GetMainProperty_ReadsEveryRow()
        Insert("Property(PropertyID, PropertyValue)", {1, "a"}, {2, "b"})
        Assert.Equal(2, ClearDataInDBMySQL.GetMainProperty(dbUtil, objCnn).Rows.Count)
    End Sub

    <Fact>
    Public Sub ListAllTableFromDatabase_NamesEveryTable()
        Dim dtAllTable As DataTable = ClearDataInDBMySQL.ListAllTableFromDatabase(dbUtil, objCnn, dbName)
        ' Rows returns the count as text, so the table's row count is compared with CStr.
        Assert.Equal(Rows("Select Count(*) From information_schema.tables Where table_schema = @p0", dbName), CStr(dtAllTable.Rows.Count))
        ' The result must have a Name column that lists OrderVoucherDiscountDetail, a table the
        ' day clear only touches when it is listed.
        Assert.Single(dtAllTable.Select("Name = 'OrderVoucherDiscountDetail'"))
    End Sub

    <Fact>
    Public Sub GetComputerDetail_LeavesOutDeletedComputers()
        Insert("ComputerName(ComputerID, ComputerName, Deleted)", {1, "A", 0}, {2, "B", 1}, {3, "C", 0})
        Dim dt As DataTable = ClearDataInDBMySQL.GetComputerDetail(dbUtil, objCnn)
        ' The order is not sorted here, so this also expects the query to return computers 1 then
        ' 3.
        Assert.Equal("1,3", String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r("ComputerID"))))
    End Sub

    <Fact>
    Public Sub GetAllSaleDocumentType_ListsSaleAndVoidTypesThenTheFixedOnes()
        Insert("PaymentTypeMaterialDocument(SaleDocumentTypeID, VoidDocumentTypeID)", {50, 51}, {60, 61})
        ' Each row's sale and void type IDs come in table order, joined by ", ", and then 20, 21,
        ' 37, 43 are always appended.
        Assert.Equal("50, 51, 60, 61, 20, 21, 37, 43", ClearDataInDBMySQL.GetAllSaleDocumentType(dbUtil, objCnn))
    End Sub

    ' Sales of computers 1 and 2 on day, and one of computer 2 the day before.
    Private Sub AddSales()
        ' TransactionIDs repeat across computers, so rows are told apart by TransactionID and
        ' ComputerID. Sale 1 of computer 2 on other must survive any clear of day.
        Insert("OrderTransaction(TransactionID, ComputerID, SaleDate, CouponDiscountID, CouponDiscountTypeID)", {1, 1, day, 5, 1}, {2, 2, day, 0, 0}, {1, 2, other, 7, 1})
        Insert("OrderTransactionFront(TransactionID, ComputerID, SaleDate)", {3, 1, day})
        Insert("DepositTransaction(TransactionID, ComputerID, DepositDate)", {4, 2, day})
        Insert("OrderDetail(TransactionID, ComputerID)", {1, 1}, {3, 1}, {2, 2}, {4, 2}, {1, 2})
        Insert("OrderVoucherDiscountDetail(TransactionID, ComputerID)", {1, 1}, {1, 2})
        ' Voucher 5 is the coupon of sale 1 on computer 1, voucher 6 pays sale 2 on computer 2,
        ' and voucher 7 is the coupon of the earlier sale. The tests expect Used reset only for
        ' the cleared sales.
        Insert("PayByVoucher(TransactionID, ComputerID, VoucherID, VoucherTypeID)", {2, 2, 6, 1})
        Insert("Vouchers(VoucherID, VoucherTypeID, Used)", {5, 1, 1}, {6, 1, 1}, {7, 1, 1})
        ' The balance is 100, and the day's history amounts are 30 on computer 1 and 20 on
        ' computer 2. Clearing every computer leaves 100 - 30 - 20 = 50, and clearing computer 1
        ' alone leaves 70.
        Insert("PrepaidCardHistory(TransactionID, ComputerID, CardID, ProductLevelID, PayTypeID, Amount)", {1, 1, 1, 1, 1, 30}, {2, 2, 1, 1, 1, 20}, {1, 2, 1, 1, 1, 10})
        Insert("PrepaidCardInfo(CardID, ProductLevelID, PayTypeID, CurrentAmountMoney)", {1, 1, 1, 100})
        Insert("SmartcardHistory(TransactionID, ComputerID, CardID, ProductLevelID, Amount)", {2, 2, 1, 1, 20}, {1, 2, 1, 1, 10})
        Insert("SmartcardInfo(CardID, ProductLevelID, CurrentAmountMoney)", {1, 1, 100})
        Insert("Session(SessionID, ComputerID, SessionDate)", {1, 1, day}, {2, 2, day}, {3, 1, other})
        Insert("SessionAdjustAmountInAccount(SessionID, ComputerID)", {1, 1}, {2, 2}, {3, 1})
        Insert("ReserveDetail(ReserveDate)", {day}, {other})
        ' ComputerAccess links computer 1 to level 1 and computer 2 to level 2. Document rows of
        ' those levels show which shop's day documents a single computer's clear removes.
        Insert("ComputerAccess(ComputerID, ProductLevelID)", {1, 1}, {2, 2})
        ' Type 20 is among the fixed sale types. Document 2 has type 10 and document 3 is dated
        ' other, so both stay in every clear of day.
        Insert("Document(DocumentID, ShopID, ProductLevelID, DocumentTypeID, DocumentDate)", {1, 1, 1, 20, day}, {1, 2, 2, 20, day}, {2, 1, 1, 10, day}, {3, 1, 1, 20, other})
        Insert("DocDetail(DocumentID, ShopID)", {1, 1}, {1, 2}, {2, 1}, {3, 1})
        Insert("SaleDocumentHistory(SaleDocumentID, SaleDocShopID, ProductLevelID, DocumentTypeID, DocumentDate)", {1, 1, 1, 21, day}, {1, 2, 2, 21, day})
        Insert("SaleDocDetailHistory(SaleDocumentID, SaleDocShopID)", {1, 1}, {1, 2})
    End Sub

    Private Function DeleteSale(saleDate As Date, selComID As Integer, dtAllTable As DataTable) As Integer
        Dim saleDocTypeID As String = ClearDataInDBMySQL.GetAllSaleDocumentType(dbUtil, objCnn)
        Dim result As Integer
        ' The type list is read outside the transaction, as the example program does.
        InTransaction(Sub(t) result = ClearDataInDBMySQL.DeleteSaleInSelectDate(dbUtil, objCnn, t, saleDate, dtAllTable, selComID, saleDocTypeID))
        Return result
    End Function

    <Fact>
    Public Sub DeleteSaleInSelectDate_ClearsTheDayOfEveryComputer()
        AddSales()
        DeleteSale(day, -1, ClearDataInDBMySQL.ListAllTableFromDatabase(dbUtil, objCnn, dbName))
        Assert.Equal("1,2", Rows("Select TransactionID, ComputerID From OrderTransaction"))
        Assert.Equal("", Rows("Select TransactionID From OrderTransactionFront Union All Select TransactionID From DepositTransaction"))
        Assert.Equal("1,2", Rows("Select TransactionID, ComputerID From OrderDetail"))
        Assert.Equal("1,2", Rows("Select TransactionID, ComputerID From OrderVoucherDiscountDetail"))
        ' Vouchers 5 and 6 belong to sales on day and are reset to 0. Voucher 7 belongs to the
        ' earlier sale and keeps 1.
        Assert.Equal("5,0; 6,0; 7,1", Rows("Select VoucherID, Used From Vouchers"))
        Assert.Equal("50.0000", Rows("Select CurrentAmountMoney From PrepaidCardInfo"))
        ' The smartcard balance drops by the 20 of day's sale 2. The 10 from the earlier sale
        ' stays spent.
        Assert.Equal("80.0000", Rows("Select CurrentAmountMoney From SmartcardInfo"))
        Assert.Equal("3,1", Rows("Select SessionID, ComputerID From Session"))
        Assert.Equal("3,1", Rows("Select SessionID, ComputerID From SessionAdjustAmountInAccount"))
        ' Only the ReserveDetail row dated other is left.
        Assert.Equal("1", Rows("Select Count(*) From ReserveDetail"))
        Assert.Equal("2,1; 3,1", Rows("Select DocumentID, ShopID From Document"))
        Assert.Equal("2,1; 3,1", Rows("Select DocumentID, ShopID From DocDetail"))
        Assert.Equal("", Rows("Select SaleDocumentID From SaleDocumentHistory Union All Select SaleDocumentID From SaleDocDetailHistory"))
    End Sub

    <Fact>
    Public Sub DeleteSaleInSelectDate_OneComputerLeavesTheOthersAndUnlistedTables()
        AddSales()
        ' An empty table list, but with the Name column, stands for a database where no optional
        ' table is listed.
        Dim dtNoTable As New DataTable
        dtNoTable.Columns.Add("Name")
        DeleteSale(day, 1, dtNoTable)
        ' Only computer 1's rows for day go; computer 2's day sale 2 and the earlier sale stay.
        Assert.Equal("1,2; 2,2", Rows("Select TransactionID, ComputerID From OrderTransaction"))
        Assert.Equal("4,2", Rows("Select TransactionID, ComputerID From OrderTransactionFront Union All Select TransactionID, ComputerID From DepositTransaction"))
        ' Sale 1 of computer 1 is gone, yet its OrderVoucherDiscountDetail row stays, because that
        ' table is not in the list.
        Assert.Equal("1,1; 1,2", Rows("Select TransactionID, ComputerID From OrderVoucherDiscountDetail"))
        Assert.Equal("5,0; 6,1; 7,1", Rows("Select VoucherID, Used From Vouchers"))
        Assert.Equal("70.0000", Rows("Select CurrentAmountMoney From PrepaidCardInfo"))
        Assert.Equal("2,2; 3,1", Rows("Select SessionID, ComputerID From Session"))
        ' Only the shop 1 document of level 1 that has a sale type is removed; the shop 2 document
        ' for computer 2's level remains.
        Assert.Equal("1,2; 2,1; 3,1", Rows("Select DocumentID, ShopID From Document"))
    End Sub

    <Fact>
    Public Sub DeleteSaleInSelectDate_DateWithNoSaleAnswersMinusOne()
        AddSales()
        ' The date after day has no sale, so the result is -1 and OrderTransaction keeps all three
        ' rows.
        Assert.Equal(-1, DeleteSale(day.AddDays(1), -1, ClearDataInDBMySQL.ListAllTableFromDatabase(dbUtil, objCnn, dbName)))
        Assert.Equal("1,1; 1,2; 2,2", Rows("Select TransactionID, ComputerID From OrderTransaction"))
    End Sub

    <Fact>
    Public Sub DeleteAllMaxTable_WritesTheHighestTransactionOfEachComputer()
        Insert("OrderTransaction(TransactionID, ComputerID)", {3, 1}, {9, 3})
        Insert("OrderTransactionFront(TransactionID, ComputerID)", {5, 1}, {7, 2}, {4, 3})
        Insert("MaxTransactionNo(ComputerID, MaxTransactionNo)", {1, 100})
        Insert("MaxOrderProcessID(ComputerID)", {1})
        InTransaction(Sub(t) ClearDataInDBMySQL.DeleteAllMaxTable(dbUtil, objCnn, t))
        ' Each computer gets the highest TransactionID found in either transaction table,
        ' replacing stored values. Computer 1 gets max(3, 5) = 5, replacing 100; computer 2 gets 7
        ' from the front table only; computer 3 gets max(9, 4) = 9.
        Assert.Equal("1,5; 2,7; 3,9", Rows("Select ComputerID, MaxTransactionNo From MaxTransactionNo"))
        Assert.Equal("0", Rows("Select Count(*) From MaxOrderProcessID"))
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub DeleteDocumentDetail_ClearsTheDaysDocumentsShopByShop(isDelSaleDocument As Boolean)
        ' Document 3 of shop 2 is dated other and always stays. Document 2 of shop 1 has type 20,
        ' which is in the sale type list passed below.
        Insert("Document(DocumentID, ShopID, DocumentTypeID, DocumentDate)", {1, 1, 10, day}, {2, 1, 20, day}, {1, 2, 10, day}, {3, 2, 10, other})
        For Each table In {"DocDetail", "StockHistory"}
            Insert(table & "(DocumentID, ShopID)", {1, 1}, {2, 1}, {1, 2}, {2, 2}, {3, 2})
        Next
        ' The date goes in already quoted by FormatDateForMySQL, and the sale types go in as a
        ' comma list.
        InTransaction(Sub(t) ClearDataInDBMySQL.DeleteDocumentDetail(dbUtil, objCnn, t, FormatDateForMySQL(day), "20, 21", isDelSaleDocument))
        ' Without the flag, sale-type document 2 of shop 1 survives; with the flag, it goes too.
        Dim saleDoc As String = If(isDelSaleDocument, "", "2,1; ")
        Assert.Equal(saleDoc & "3,2", Rows("Select DocumentID, ShopID From Document"))
        ' Detail rows match on DocumentID and ShopID together, so (2,2) stays even when document 2
        ' of shop 1 is deleted, and (1,2) goes with its document.
        Assert.Equal(saleDoc & "2,2; 3,2", Rows("Select DocumentID, ShopID From DocDetail"))
        Assert.Equal(saleDoc & "2,2; 3,2", Rows("Select DocumentID, ShopID From StockHistory"))
    End Sub

    <Fact>
    Public Sub ClearDeletedProduct_KeepsWhatIsStillNamed()
        ' Products 1 and 2 are marked deleted. Product 1 still appears in OrderDetail, so only
        ' product 2 and its price can go.
        Insert("Products(ProductID, ProductDeptID, Deleted)", {1, 1, 1}, {2, 2, 1}, {3, 3, 0})
        Insert("OrderDetail(ProductID)", {1})
        Insert("ProductPrice(ProductID)", {1}, {2}, {3})
        Insert("ProductDept(ProductDeptID, ProductGroupID, Deleted)", {1, 1, 1}, {2, 2, 1}, {3, 3, 0})
        ' The chain is kept upward: kept product 1 keeps department 1, which keeps group 1, which
        ' keeps level 1. Only the items numbered 2 are both deleted and unused.
        Insert("ProductGroup(ProductGroupID, ProductLevelID, Deleted)", {1, 1, 1}, {2, 2, 1}, {3, 1, 0})
        Insert("ProductLevel(ProductLevelID, Deleted)", {1, 1}, {2, 1}, {3, 0})
        InTransaction(Sub(t) ClearDataInDBMySQL.ClearDeletedProduct(dbUtil, objCnn, t))
        Assert.Equal("1; 3", Rows("Select ProductID From Products"))
        Assert.Equal("1; 3", Rows("Select ProductID From ProductPrice"))
        Assert.Equal("1; 3", Rows("Select ProductDeptID From ProductDept"))
        Assert.Equal("1; 3", Rows("Select ProductGroupID From ProductGroup"))
        Assert.Equal("1; 3", Rows("Select ProductLevelID From ProductLevel"))
    End Sub

    <Fact>
    Public Sub ClearImportLog_MatchesLevelsAndDateOrAny()
        ' Only log 1 matches levels 1 to 2 on or before day. Log 3 is later, log 2 has another
        ' target level, and log 4 has another source level.
        Insert("ImportLog(ImportLogID, FromProductLevelID, ToProductLevelID, ExportDate)", {1, 1, 2, other}, {2, 1, 3, other}, {3, 1, 2, day.AddDays(1)}, {4, 2, 2, other})
        Insert("ImportLogDetail(ImportLogID)", {1}, {2}, {3}, {4})
        InTransaction(Sub(t) ClearDataInDBMySQL.ClearImportLog(dbUtil, objCnn, t, 1, 2, FormatDateForMySQL(day)))
        Assert.Equal("2; 3; 4", Rows("Select ImportLogID From ImportLog"))
        Assert.Equal("2; 3; 4", Rows("Select ImportLogID From ImportLogDetail"))
        ' Levels of -1 with an empty date are expected to clear every log and its details.
        InTransaction(Sub(t) ClearDataInDBMySQL.ClearImportLog(dbUtil, objCnn, t, -1, -1, ""))
        Assert.Equal("", Rows("Select ImportLogID From ImportLog Union All Select ImportLogID From ImportLogDetail"))
    End Sub

    <Fact>
    Public Sub DatedLogs_AreClearedUpToTheDate()
        Dim logs() As String = {"ErrorLog(ErrorTime)", "HistoryOfPrintBillDetail(PrintDateTime)", "HistoryOfRePrintOrderDetail(RePrintDateTime)",
                                "HistoryOfMoveOrderDetail(MoveDateTime)", "HistoryOfMoveTable(MoveDateTime)", "HistoryOfChangeDetailSubmitOrder(ChangeDateTime)"}
        For Each log In logs
            Insert(log, {other}, {day.AddDays(1)})
        Next
        Dim uptoDate As String = FormatDateForMySQL(day)
        ClearDataInDBMySQL.ClearErrorLog(dbUtil, objCnn, uptoDate)
        ClearDataInDBMySQL.ClearHistoryOfPrintBillDetail(dbUtil, objCnn, uptoDate)
        ClearDataInDBMySQL.ClearHistoryOfReprintOrderDetail(dbUtil, objCnn, uptoDate)
        ClearDataInDBMySQL.ClearHistoryOfMoveTableAndOrderDetail(dbUtil, objCnn, uptoDate)
        ClearDataInDBMySQL.ClearHistoryOfChageDetailSubmitOrder(dbUtil, objCnn, uptoDate)
        For Each log In logs
            Dim tableAndColumn() As String = log.TrimEnd(")"c).Split("("c)
            ' Each remaining row reads as 1 if it is later than day. Exactly "1" means the earlier
            ' row went and the later one stayed; two rows left would read "0; 1".
            Assert.Equal(log & " 1", log & " " & Rows("Select " & tableAndColumn(1) & " > @p0 From " & tableAndColumn(0), day))
        Next
    End Sub

    <Fact>
    Public Sub ClearHistoryOfTableNoForOrder_ClearsEarlierAndOrphanedTransactions()
        Insert("OrderTransaction(TransactionID, ComputerID, SaleDate)", {1, 1, other}, {2, 1, day}, {1, 2, other})
        ' Entries for computers 3 and 4 have no sale at all. Entries (1,1) and (1,2) have sales
        ' dated before day, and (2,1) has a sale on day.
        Insert("HistoryTableNoForOrder(TransactionID, ComputerID)", {1, 1}, {2, 1}, {1, 2}, {5, 3}, {6, 4})
        ClearDataInDBMySQL.ClearHistoryOfTableNoForOrder(dbUtil, objCnn, FormatDateForMySQL(day))
        Assert.Equal("2,1", Rows("Select TransactionID, ComputerID From HistoryTableNoForOrder"))
    End Sub

    <Fact>
    Public Sub ClearHistoryOfStockInventory_ClearsEarlierStockDocumentsShopByShop()
        ' Documents 1 and 2 are earlier stock documents of types 10 and 24. Document 3 is on day,
        ' and earlier document 4 has type 20.
        Insert("Document(DocumentID, ShopID, DocumentTypeID, DocumentDate)", {1, 1, 10, other}, {2, 2, 24, other}, {3, 1, 30, day}, {4, 1, 20, other})
        For Each table In {"StockHistory", "StockDetailHistory"}
            Insert(table & "(DocumentID, ShopID)", {1, 1}, {2, 2}, {3, 1}, {4, 1}, {1, 2})
        Next
        ClearDataInDBMySQL.ClearHistoryOfStockInventory(dbUtil, objCnn, FormatDateForMySQL(day))
        ' Rows of earlier types 10 and 24 go. Document 4 of type 20 stays, and (1,2) stays because
        ' no document 1 exists for shop 2.
        Assert.Equal("1,2; 3,1; 4,1", Rows("Select DocumentID, ShopID From StockHistory"))
        Assert.Equal("1,2; 3,1; 4,1", Rows("Select DocumentID, ShopID From StockDetailHistory"))
    End Sub

    <Fact>
    Public Sub ClearSaleDocumentHistory_ClearsEarlierDocumentsShopByShop()
        Insert("SaleDocumentHistory(SaleDocumentID, SaleDocShopID, DocumentDate)", {1, 1, other}, {2, 2, other}, {3, 1, day})
        Insert("SaleDocDetailHistory(SaleDocumentID, SaleDocShopID)", {1, 1}, {2, 2}, {3, 1}, {1, 2})
        ClearDataInDBMySQL.ClearSaleDocumentHistory(dbUtil, objCnn, FormatDateForMySQL(day))
        Assert.Equal("3,1", Rows("Select SaleDocumentID, SaleDocShopID From SaleDocumentHistory"))
        ' Detail (1,2) has no header for shop 2, so it stays, while details of the removed earlier
        ' headers go.
        Assert.Equal("1,2; 3,1", Rows("Select SaleDocumentID, SaleDocShopID From SaleDocDetailHistory"))
    End Sub

    <Fact>
    Public Sub ClearTableNoForOrderForNoTransactionInFront_ClearsOrphansOfEveryComputer()
        Insert("OrderTransaction(TransactionID, ComputerID)", {1, 1})
        ' Only (1,1) has a matching OrderTransaction row. The others, from any computer, have none
        ' and go.
        Insert("TableNoForOrder(TransactionID, ComputerID)", {1, 1}, {2, 1}, {1, 2}, {3, 3})
        InTransaction(Sub(t) ClearDataInDBMySQL.ClearTableNoForOrderForNoTransactionInFront(dbUtil, objCnn, t))
        Assert.Equal("1,1", Rows("Select TransactionID, ComputerID From TableNoForOrder"))
    End Sub
End Class

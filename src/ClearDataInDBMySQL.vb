Imports pRoMiSeUtil.pRoMiSeUtil
Imports MySql.Data.MySqlClient
Imports POSMySQL

''' <summary>
''' Groups shared functions that purge POS data from a MySQL database. Each one builds its SQL text
''' by string concatenation and runs it through dbUtil, using List for reads that return a DataTable
''' and sqlExecute for writes. Callers that pass objTrans have every statement issued on that
''' transaction.
''' </summary>
Public Class ClearDataInDBMySQL
    ''' <summary>
    ''' Returns every row of the Property table over the given connection, with no transaction.
    ''' </summary>
    Public Shared Function GetMainProperty(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim strSql As String
        strSql = "Select * From Property "
        Return dbUtil.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' MySQL's SHOW TABLE STATUS returns one row per table, and each row has a Name column.
    ''' DeleteSaleInSelectDate filters that column through dtAllTable.Select to skip tables this
    ''' database lacks. databaseName is pasted into the statement exactly as given.
    ''' </summary>
    Public Shared Function ListAllTableFromDatabase(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, _
                                ByVal databaseName As String) As DataTable
        Dim strSql As String
        strSql = "Show Table Status From " & databaseName
        Return dbUtil.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Purges one sale day: the transactions and their child rows, vouchers, card balances,
    ''' sessions, reservations and sale documents. selComID of -1 means every computer.
    ''' saleDocTypeID is a comma-separated ID list, such as the one from GetAllSaleDocumentType.
    ''' Returns -1 when the day has no transactions. Otherwise it falls off the end and returns the
    ''' Integer default of 0.
    ''' </summary>
    Public Shared Function DeleteSaleInSelectDate(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal dSaleDate As Date, ByVal dtAllTable As DataTable, ByVal selComID As Integer, ByVal saleDocTypeID As String) As Integer
        Dim strSql, strOriginalTransList, strElement, strDocTransList, strTransactionList As String
        Dim strCouponList, tmpSql, toDate, strComputerID As String
        Dim dtCupVou, dtVou, dtComputerID, dtList As DataTable
        Dim k, i As Integer
        Dim arrDR() As DataRow
        ' The trailing space lets later concatenations such as saleDate & "AND ..." still produce
        ' valid SQL. The formatted value is pasted straight into the statements, so it must
        ' already be a complete SQL literal.
        Dim saleDate As String = FormatDateForMySQL(dSaleDate) & " "
        ' The next day's date is the upper bound for the datetime-range deletes near the end.
        ' Those ranges use <= toDate, so they run from saleDate up to and including the start of
        ' the next day.
        toDate = FormatDateForMySQL(dSaleDate.AddDays(1))
        ' Drops the scratch table so rows left by an earlier run, including one that returned
        ' early at the -1 exit, do not mix into this day's list.
        strSql = "Drop Table If Exists ClearSaleDateTemp; "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
        ' Scratch table with no key: it only holds the (TransactionID, ComputerID) pairs collected
        ' for this call.
        strSql = "Create Table If Not Exists ClearSaleDateTemp (TransactionID int Not Null, " & _
                    "ComputerID int Not Null); "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' The same fragment is appended to all three inserts below, so the computer filter applies
        ' equally to closed, open and deposit transactions.
        If selComID <> -1 Then
            tmpSql = " AND ComputerID = " & selComID
        Else
            tmpSql = ""
        End If

        ' A pair found in both OrderTransaction and OrderTransactionFront is inserted twice. The
        ' IN lists built from it then repeat an ID, which matches the same rows as listing it
        ' once.
        strSql = "Insert INTO ClearSaleDateTemp(TransactionID, ComputerID)Select TransactionID, ComputerID From OrderTransaction Where SaleDate = " & saleDate & tmpSql
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
        strSql = "Insert INTO ClearSaleDateTemp(TransactionID, ComputerID)Select TransactionID, ComputerID From OrderTransactionFront Where SaleDate = " & saleDate & tmpSql
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
        strSql = "Insert INTO ClearSaleDateTemp(TransactionID, ComputerID)Select TransactionID, ComputerID From DepositTransaction Where DepositDate = " & saleDate & tmpSql
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        'Clear Transaction Detail
        strSql = "Select Distinct ComputerID From ClearSaleDateTemp "
        dtComputerID = dbUtil.List(strSql, objCnn, objTrans)

        ' No transactions on that date means nothing below runs, including the date-only
        ' reservation and document deletes and the final drop of the scratch table.
        If dtComputerID.Rows.Count = 0 Then Return -1

        ' Works one computer at a time because every child table is keyed by TransactionID
        ' together with ComputerID.
        For i = 0 To dtComputerID.Rows.Count - 1
            strComputerID = dtComputerID.Rows(i).Item("ComputerID")
            strSql = "Select TransactionID, ComputerID From ClearSaleDateTemp Where ComputerID = " & dtComputerID.Rows(i).Item("ComputerID")
            dtList = dbUtil.List(strSql, objCnn, objTrans)

            ' Each computer came from the scratch table, so its list has at least one row.
            ' Trimming the last two characters removes the trailing ", ". For example, rows 101
            ' and 102 on computer 2 give "101, 102", then " TransactionID IN (101, 102 ) AND
            ' ComputerID = 2".
            strTransactionList = ""
            For k = 0 To dtList.Rows.Count - 1
                strTransactionList &= dtList.Rows(k).Item("TransactionID") & ", "
            Next
            ' The same ID list is also expressed against the To... and Original... column pairs,
            ' used for the move-history and split-order tables.
            strDocTransList = " ToTransactionID IN (" & Mid(strTransactionList, 1, Len(strTransactionList) - 2) & " ) AND ToComputerID = " & strComputerID
            strOriginalTransList = " OriginalTransactionID IN (" & Mid(strTransactionList, 1, Len(strTransactionList) - 2) & " ) AND " & _
                " OriginalComputerID = " & strComputerID
            strTransactionList = " TransactionID IN (" & Mid(strTransactionList, 1, Len(strTransactionList) - 2) & " ) AND ComputerID = " & strComputerID
            ' Only orders with both a nonzero coupon ID and type are read. Each matching voucher
            ' is marked unused again, so the coupon can be redeemed after its sale is gone.
            strSql = "Select CouponDiscountID, CouponDiscountTypeID From OrderTransaction Where " & strTransactionList & " AND CouponDiscountID <> 0 AND CouponDiscountTypeID <> 0 "

            dtCupVou = dbUtil.List(strSql, objCnn, objTrans)
            For k = 0 To dtCupVou.Rows.Count - 1
                strCouponList = " VoucherID = " & dtCupVou.Rows(k).Item("CouponDiscountID") & " AND VoucherTypeID = " & dtCupVou.Rows(k).Item("CouponDiscountTypeID") & " "
                strSql = "Update Vouchers Set Used = 0 Where " & strCouponList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            Next

            ' PayByVoucher must be read here, before its rows are deleted further down. Otherwise
            ' the vouchers used as payment could not be found to reset their Used flag.
            strSql = "Select VoucherID, VoucherTypeID From PayByVoucher Where " & strTransactionList
            dtVou = dbUtil.List(strSql, objCnn, objTrans)
            For k = 0 To dtVou.Rows.Count - 1
                strCouponList = " VoucherID = " & dtVou.Rows(k).Item("VoucherID") & " AND VoucherTypeID = " & dtVou.Rows(k).Item("VoucherTypeID") & " "
                strSql = "Update Vouchers Set Used = 0 Where " & strCouponList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            Next

            dbUtil.sqlExecute(strSql, objCnn, objTrans)
            ' Each statement below removes this computer's rows for the collected transactions
            ' from one table. Statements that share a filter do not depend on one another's order.
            strSql = "Delete From OrderDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderDiscountDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderDiscountDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderBookRecord Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderBookRecordFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderUnSelectComponent Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderDetailPriceCalculateTemp Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From PayDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From PayDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From PaybyVoucher Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransaction Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransactionFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From TableNoForOrder Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryTableNoForOrder Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransactionFullTaxInvoice Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderSpaProductSetLinkDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderProductLinkDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderProductSetLinkDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderCommissionDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderDetailPriceOtherDiscountTemp Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderProcessDetail Where " & strTransactionList

            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderProcessDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderCommentDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderCommentLinkFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderStaffDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderStaffDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransactionAddressDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransactionSummaryTemp Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From PayByCreditMoney Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryOfPrintBillDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryOfRePrintOrderDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryOfChangeDetailSubmitOrder Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryOfMoveOrderDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryOfMoveTable Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            ' Move history is also matched on its destination columns, so rows where these
            ' transactions were the target of a move are removed as well.
            strSql = "Delete From HistoryOfMoveOrderDetail Where " & strDocTransList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From HistoryOfMoveTable Where " & strDocTransList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            ' Split records are keyed by the transaction they were split from, hence the
            ' Original... filter.
            strSql = "Delete From SplitOrderTransaction Where " & strOriginalTransList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SplitOrderTransactionFront Where " & strOriginalTransList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SplitOrderDetail Where " & strOriginalTransList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SplitOrderDetailFront Where " & strOriginalTransList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            ' These tables may not exist in every database. The presence of the first name is
            ' taken to mean its Front or companion tables exist too, so both are cleared under one
            ' check.
            arrDR = dtAllTable.Select("Name = 'OrderVoucherDiscountDetail'")
            If arrDR.Length > 0 Then
                strSql = "Delete From OrderVoucherDiscountDetail Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strSql = "Delete From OrderVoucherDiscountDetailFront Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            arrDR = dtAllTable.Select("Name = 'OrderPromotionDiscountDetail'")
            If arrDR.Length > 0 Then
                strSql = "Delete From OrderPromotionDiscountDetail Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strSql = "Delete From OrderPromotionDiscountDetailFront Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            arrDR = dtAllTable.Select("Name = 'OrderSelectPromotionTemp'")
            If arrDR.Length > 0 Then
                strSql = "Delete From OrderSelectPromotionTemp Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            arrDR = dtAllTable.Select("Name = 'RecordOrderTransaction'")
            If arrDR.Length > 0 Then
                strSql = "Delete From RecordOrderTransaction Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strSql = "Delete From RecordOrderDetail Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strSql = "Delete From RecordPromotionDetail Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            strSql = "Delete From DepositTransaction Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From DepositOrderCommentDetailLink Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransactionDeliveryDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From OrderTransactionDeliveryDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From QuestionDefineDetail Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            arrDR = dtAllTable.Select("Name = 'OrderCreateCouponVoucher'")
            If arrDR.Length > 0 Then
                strSql = "Delete From OrderCreateCouponVoucherFront Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strSql = "Delete From OrderCreateCouponVoucher Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            arrDR = dtAllTable.Select("Name = 'HistoryOfCreateCouponVoucher'")
            If arrDR.Length > 0 Then
                strSql = "Delete From HistoryOfCreateCouponVoucher Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            arrDR = dtAllTable.Select("Name = 'OrderTransactionEndBillDetail'")
            If arrDR.Length > 0 Then
                strSql = "Delete From OrderTransactionEndBillDetailFront Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strSql = "Delete From OrderTransactionEndBillDetail Where " & strTransactionList
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If

            ' Each package and product level tied to these transactions is removed completely from
            ' PackageDetail and PackageHistory, and not only the rows naming this transaction.
            strSql = "Select PackageID, ProductLevelID From PackageDetail Where " & strTransactionList
            dtList = dbUtil.List(strSql, objCnn, objTrans)
            For k = 0 To dtList.Rows.Count - 1
                strElement = " PackageID = " & dtList.Rows(k).Item("PackageID") & "  AND ProductLevelID = " & dtList.Rows(k).Item("ProductLevelID") & " "
                strSql = "Delete From PackageDetail Where" & strElement
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
                strSql = "Delete From PackageHistory Where " & strElement
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            Next

            ' PackageHistory rows that outlive the loop above are kept but unlinked from the
            ' deleted transactions by zeroing their link and status columns.
            strSql = "Update PackageHistory Set TransactionID =0, ComputerID = 0, OrderDetailID = 0, PackageStatus = 0 Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            ' Card balances are rolled back before the history is deleted, because the history
            ' rows are the only record of the amounts. For example, history rows of 50 and 30 for
            ' one card, level and pay type sum to 80, which is subtracted from CurrentAmountMoney
            ' once.
            strSql = "Select CardID, ProductLevelID, PayTypeID, Sum(Amount) as PayAmount " & _
                    "From PrepaidCardHistory Where " & strTransactionList & " Group by CardID, ProductLevelID, PayTypeID "
            dtList = dbUtil.List(strSql, objCnn, objTrans)
            For k = 0 To dtList.Rows.Count - 1
                strSql = " Update PrepaidCardInfo " & _
                         " Set CurrentAmountMoney = CurrentAmountMoney - " & dtList.Rows(k).Item("PayAmount") & " Where " & _
                         "CardID = " & dtList.Rows(k).Item("CardID") & " AND " & _
                         "ProductLevelID = " & dtList.Rows(k).Item("ProductLevelID") & " AND " & _
                         "PayTypeID = " & dtList.Rows(k).Item("PayTypeID")

                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            Next
            strSql = "Delete From PrepaidCardHistory Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            ' Same rollback as for prepaid cards, but grouped only by card and product level
            ' because SmartcardHistory is not split by pay type.
            strSql = "Select CardID, ProductLevelID, Sum(Amount) as PayAmount " & _
                    "From SmartcardHistory Where " & strTransactionList & " Group by CardID, ProductLevelID "
            dtList = dbUtil.List(strSql, objCnn, objTrans)
            For k = 0 To dtList.Rows.Count - 1
                strSql = " Update SmartcardInfo " & _
                         " Set CurrentAmountMoney = CurrentAmountMoney - " & dtList.Rows(k).Item("PayAmount") & " Where " & _
                         "CardID = " & dtList.Rows(k).Item("CardID") & " AND " & _
                         "ProductLevelID = " & dtList.Rows(k).Item("ProductLevelID")

                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            Next
            strSql = "Delete From SmartcardHistory Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SlotSubRoomDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SlotStaffDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SlotOrderDetailFront Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From ReserveLink Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From ReserveLinkHistory Where " & strTransactionList
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            'Clear Session, SessionAdjustAmountInAccount
            strSql = "Select SessionID, ComputerID From Session Where SessionDate = " & saleDate & " AND ComputerID = " & dtComputerID.Rows(i).Item("ComputerID")
            dtList = dbUtil.List(strSql, objCnn, objTrans)

            ' strTransactionList is reused here to hold session IDs. It is rebuilt from empty at
            ' the top of each iteration, so the transaction filter is not needed past this point.
            ' Sessions are only cleared for computers that had transactions that day.
            strTransactionList = ""
            For k = 0 To dtList.Rows.Count - 1
                strTransactionList &= dtList.Rows(k).Item("SessionID") & ", "
            Next

            ' Skips the delete when the computer has no session that day, which would otherwise
            ' leave an empty IN () that MySQL rejects.
            If strTransactionList <> "" Then
                strTransactionList = Mid(strTransactionList, 1, Len(strTransactionList) - 2)
                strSql = "Delete From SessionAdjustAmountInAccount Where SessionID IN (" & strTransactionList & ") AND ComputerID = " & dtComputerID.Rows(i).Item("ComputerID")
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If


            ' Session rows go last, after their adjustment rows have been found through them and
            ' removed.
            strSql = "Delete From Session Where SessionDate = " & saleDate & " AND ComputerID = " & dtComputerID.Rows(i).Item("ComputerID")
            dbUtil.sqlExecute(strSql, objCnn, objTrans)
        Next

        ' Delete Reserved Deteil and Staff Working in Reserve in Selected Date
        strSql = "Delete From ReserveDetail Where ReserveDate = " & saleDate
        ' These reservation, queue, staff and slot deletes use only the date. They ignore selComID
        ' and clear the whole day for every computer.
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        'Delete at ReserveDetailHistory
        strSql = "Delete From ReserveDetailHistory Where ReserveDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' Delete at Staff Queuing
        strSql = "Delete From StaffQueuing Where QueueDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        'Delete at StaffWorKing 
        strSql = "Delete From StaffWorkingSession Where SessionDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
        strSql = "Delete From TimeSlotStaff Where ReserveDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From TimeSlotSubRoom Where ReserveDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
        strSql = "Delete From SlotOccupiedStaff Where ReserveDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From SlotOccupiedSubRoom Where ReserveDate = " & saleDate
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' Unlike the earlier fragment, this one starts with Where because it is the only condition
        ' on ComputerAccess.
        If selComID <> -1 Then
            tmpSql = " Where ComputerID = " & selComID
        Else
            tmpSql = ""
        End If


        ' The product levels reachable from the chosen computer, or from all computers, scope the
        ' document and history deletes that follow.
        strSql = "Select Distinct ProductLevelID From ComputerAccess " & tmpSql
        dtList = dbUtil.List(strSql, objCnn, objTrans)

        tmpSql = ""
        For k = 0 To dtList.Rows.Count - 1
            tmpSql &= dtList.Rows(k).Item("ProductLevelID") & ", "
        Next
        ' With no product levels the list becomes -1. IN (-1) is valid SQL, whereas an empty IN ()
        ' is not, and the deletes then match no real level.
        If tmpSql <> "" Then
            tmpSql = Mid(tmpSql, 1, Len(tmpSql) - 2)
        Else
            tmpSql = "-1"
        End If

        ' Documents are read first and deleted one at a time because each is identified by the
        ' DocumentID and ShopID pair. Header and detail rows go together.
        strSql = "Select DocumentID, ShopID From Document Where ProductLevelID IN (" & _
                    tmpSql & ") AND DocumentTypeID IN (" & saleDocTypeID & ") AND  DocumentDate = " & saleDate
        dtList = dbUtil.List(strSql, objCnn, objTrans)
        For k = 0 To dtList.Rows.Count - 1
            strSql = "Delete From Document Where DocumentID = " & dtList.Rows(k).Item("DocumentID") & _
                        " AND ShopID = " & dtList.Rows(k).Item("ShopID")

            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From DocDetail Where DocumentID = " & dtList.Rows(k).Item("DocumentID") & _
                    " AND ShopID = " & dtList.Rows(k).Item("ShopID")

            dbUtil.sqlExecute(strSql, objCnn, objTrans)
        Next

        ' UNION merges the front and history IDs and drops duplicates, so each sale document is
        ' deleted once from all four tables, whichever table it was found in.
        strSql = "Select SaleDocumentID, SaleDocShopID From SaleDocumentFront Where ProductLevelID IN (" & _
                tmpSql & ") AND DocumentTypeID IN (" & saleDocTypeID & ") AND  DocumentDate = " & saleDate & _
                " UNION Select SaleDocumentID, SaleDocShopID From SaleDocumentHistory Where ProductLevelID IN (" & _
                tmpSql & ") AND DocumentTypeID IN (" & saleDocTypeID & ") AND  DocumentDate = " & saleDate

        dtList = dbUtil.List(strSql, objCnn, objTrans)
        For k = 0 To dtList.Rows.Count - 1
            strSql = "Delete From SaleDocumentFront Where SaleDocumentID = " & dtList.Rows(k).Item("SaleDocumentID") & _
                        " AND " & " SaleDocShopID = " & dtList.Rows(k).Item("SaleDocShopID")

            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SaleDocumentHistory Where SaleDocumentID = " & dtList.Rows(k).Item("SaleDocumentID") & _
                    " AND " & " SaleDocShopID = " & dtList.Rows(k).Item("SaleDocShopID")

            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SaleDocDetailFront Where SaleDocumentID = " & dtList.Rows(k).Item("SaleDocumentID") & _
                        " AND " & " SaleDocShopID = " & dtList.Rows(k).Item("SaleDocShopID")

            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From SaleDocDetailHistory Where SaleDocumentID = " & dtList.Rows(k).Item("SaleDocumentID") & _
                        " AND " & " SaleDocShopID = " & dtList.Rows(k).Item("SaleDocShopID")

            dbUtil.sqlExecute(strSql, objCnn, objTrans)
        Next

        ' A datetime range is used here because this column is compared between saleDate and
        ' toDate instead of for equality.
        strSql = "Delete From HistoryOfFeatureOnComputer Where HistoryDateTime >= " & saleDate & _
                " AND HistoryDateTime <= " & toDate & _
                " AND ProductLevelID IN (" & tmpSql & ") "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' Pick tables are optional and checked by name. Both tables share the same date range and
        ' product level filter.
        arrDR = dtAllTable.Select("Name = 'PickTransactionDetail'")
        If arrDR.Length > 0 Then
            strSql = "Delete From PickTransactionDetail Where SaleDate >= " & saleDate & _
                        " AND SaleDate <= " & toDate & _
                        " AND ProductLevelID IN (" & tmpSql & ") "
            dbUtil.sqlExecute(strSql, objCnn, objTrans)

            strSql = "Delete From PickTransactionHistory Where SaleDate >= " & saleDate & _
                        " AND SaleDate <= " & toDate & _
                        " AND ProductLevelID IN (" & tmpSql & ") "
            dbUtil.sqlExecute(strSql, objCnn, objTrans)
        End If

        arrDR = dtAllTable.Select("Name = 'SessionEndDayDetail'")
        If arrDR.Length > 0 Then
            ' Both bounds are saleDate, so only rows whose SessionDate equals that value are
            ' removed.
            strSql = "Delete From SessionEndDayDetail Where SessionDate >= " & saleDate & _
                        " AND SessionDate <= " & saleDate & _
                        " AND ProductLevelID IN (" & tmpSql & ") "

            dbUtil.sqlExecute(strSql, objCnn, objTrans)
        End If

        arrDR = dtAllTable.Select("Name = 'SessionBankAccountDetail'")
        If arrDR.Length > 0 Then

            ' AccountShop is filtered with the product-level list. Link rows are removed per
            ' account before the detail rows, and the detail delete is skipped when none were
            ' found.
            strSql = "Select * From SessionBankAccountDetail Where AccountDate >= " & saleDate & _
                        " AND AccountDate <= " & saleDate & _
                        " AND AccountShop IN (" & tmpSql & ") "
            dtList = dbUtil.List(strSql, objCnn, objTrans)
            For k = 0 To dtList.Rows.Count - 1
                strSql = "Delete From SessionBankAccountLink Where AccountID = " & _
                        dtList.Rows(k).Item("AccountID") & " AND AccountShopID = " & _
                        dtList.Rows(k).Item("AccountShopID")
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            Next
            If dtList.Rows.Count > 0 Then
                strSql = "Delete From SessionBankAccountDetail Where AccountDate >= " & saleDate & _
                            " AND AccountDate <= " & saleDate & _
                            " AND AccountShop IN (" & tmpSql & ") "

                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If
        End If

        ' No space is needed before AND because saleDate already ends with one.
        strSql = "Delete From OrderProcessDetailFront " & _
                    "Where OrderDate >= " & saleDate & _
                    "AND OrderDate <= " & toDate & _
                    " AND ProductLevelID IN (" & tmpSql & ") "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' Removes the scratch table once every computer has been processed.
        strSql = "Drop Table If Exists ClearSaleDateTemp; "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Rebuilds MaxTransactionNo as the highest TransactionID per computer across OrderTransaction
    ''' and OrderTransactionFront. The other three Max tables are only emptied here. Returns the
    ''' Integer default of 0.
    ''' </summary>
    Public Shared Function DeleteAllMaxTable(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Integer
        Dim strSql As String
        Dim dtMaxTransaction, dtMax As DataTable
        Dim i As Integer
        Dim arrDR() As DataRow

        strSql = "Delete From MaxTransactionReceiptID "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From MaxTransactionNo "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)


        strSql = "Delete From MaxOrderProcessID "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From MaxCheckerOrderNumber "
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' Seeds the rebuilt table from closed transactions first. Front transactions are merged in
        ' afterwards.
        strSql = "Select ComputerID, Max(TransactionID) as MaxTransactionID From OrderTransaction " & _
                    "Group By ComputerID "
        dtMax = dbUtil.List(strSql, objCnn, objTrans)

        For i = 0 To dtMax.Rows.Count - 1
            ' A computer whose group has a null maximum gets no row.
            If Not IsDBNull(dtMax.Rows(i).Item("MaxTransactionID")) Then
                strSql = "Insert INTO MaxTransactionNo(ComputerID, MaxTransactionNo) VALUES(" & _
                        dtMax.Rows(i).Item("ComputerID") & ", " & dtMax.Rows(i).Item("MaxTransactionID") & ")"
                dbUtil.sqlExecute(strSql, objCnn, objTrans)
            End If
        Next

        ' Snapshot of what was just inserted. The merge below compares against it instead of
        ' querying per computer.
        strSql = "Select * From MaxTransactionNo "
        dtMaxTransaction = dbUtil.List(strSql, objCnn, objTrans)

        strSql = "Select ComputerID, Max(TransactionID) as MaxTransactionID From OrderTransactionFront " & _
                    "Group By ComputerID "
        dtMax = dbUtil.List(strSql, objCnn, objTrans)

        For i = 0 To dtMax.Rows.Count - 1
            If Not IsDBNull(dtMax.Rows(i).Item("MaxTransactionID")) Then

                ' The row filter is built from the numeric ComputerID, so it matches the
                ' snapshot's ComputerID column directly.
                arrDR = dtMaxTransaction.Select(" ComputerID = " & dtMax.Rows(i).Item("ComputerID"))

                If arrDR.Length > 0 Then

                    ' Only raises the stored value. For example, closed maximum 120 and front
                    ' maximum 135 for computer 3 become 135, while a front maximum of 90 leaves
                    ' 120.
                    If dtMax.Rows(i).Item("MaxTransactionID") > arrDR(0).Item("MaxTransactionNo") Then
                        strSql = "Update MaxTransactionNo Set MaxTransactionNo = " & dtMax.Rows(i).Item("MaxTransactionID") & " " & _
                                    "Where ComputerID = " & dtMax.Rows(i).Item("ComputerID")
                        dbUtil.sqlExecute(strSql, objCnn, objTrans)

                    End If
                Else
                    ' A computer that has only front transactions gets a new row with the front
                    ' maximum.
                    strSql = "Insert INTO MaxTransactionNo(ComputerID, MaxTransactionNo) VALUES(" & _
                        dtMax.Rows(i).Item("ComputerID") & ", " & dtMax.Rows(i).Item("MaxTransactionID") & ")"
                    dbUtil.sqlExecute(strSql, objCnn, objTrans)
                End If
            End If
        Next


    End Function

    ''' <summary>
    ''' Lists computers whose Deleted flag is 0, without a transaction.
    ''' </summary>
    Public Shared Function GetComputerDetail(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim strSql As String

        strSql = "Select * From ComputerName Where Deleted = 0 "
        Return dbUtil.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Deletes all documents dated strDocDate, together with their details and stock history.
    ''' isDelSaleDocument False excludes the sale document types in saleDocTypeID. strDocDate is
    ''' pasted into the SQL as a literal. Returns the Integer default of 0.
    ''' </summary>
    Public Shared Function DeleteDocumentDetail(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal strDocDate As String, ByVal saleDocTypeID As String, ByVal isDelSaleDocument As Boolean) As Integer
        Dim strSql, strDocList, strPrevShopID, strSaleDoc As String
        Dim dtDocList As DataTable
        Dim i As Integer

        If isDelSaleDocument Then
            strSaleDoc = ""
        Else
            strSaleDoc = " AND DocumentTypeID NOT IN (" & saleDocTypeID & ") "
        End If

        ' Sorting by ShopID lets the loop below send one batched delete per shop.
        strSql = "Select DocumentID, ShopID From Document Where DocumentDate = " & strDocDate & strSaleDoc & "Order by ShopID "
        dtDocList = dbUtil.List(strSql, objCnn, objTrans)

        ' Seeded with the first row's shop, so the first row never triggers a flush.
        If dtDocList.Rows.Count > 0 Then
            strPrevShopID = dtDocList.Rows(0).Item("ShopID")
        Else
            strPrevShopID = ""
        End If
        strDocList = ""

        For i = 0 To dtDocList.Rows.Count - 1
            ' A change of shop flushes the IDs gathered for the previous shop. For example, rows
            ' (1, shop 5), (2, shop 5), (7, shop 6) send "1, 2" for shop 5 when row 7 is reached.
            If strPrevShopID <> dtDocList.Rows(i).Item("ShopID") Then
                If strDocList <> "" Then
                    strDocList = Mid(strDocList, 1, Len(strDocList) - 2)
                    DeleteDocumentFromDB(dbUtil, objCnn, objTrans, strDocList, strPrevShopID)
                End If
                strPrevShopID = dtDocList.Rows(i).Item("ShopID")
                strDocList = ""
            End If

            strDocList &= dtDocList.Rows(i).Item("DocumentID") & ", "
        Next

        ' Flushes the last shop's batch, which no later shop change would trigger.
        If strDocList <> "" Then
            strDocList = Mid(strDocList, 1, Len(strDocList) - 2)
            DeleteDocumentFromDB(dbUtil, objCnn, objTrans, strDocList, strPrevShopID)
        End If

    End Function

    ''' <summary>
    ''' strDocID is a comma-separated DocumentID list for a single shop. It is used unchanged in
    ''' each of the five deletes, so it must be non-empty.
    ''' </summary>
    Private Shared Function DeleteDocumentFromDB(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal strDocID As String, ByVal strShopID As String) As Integer
        Dim strSql As String

        strSql = "Delete From Document Where DocumentID IN (" & strDocID & ") AND ShopID = " & strShopID
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From DocDetail Where DocumentID IN (" & strDocID & ") AND ShopID = " & strShopID
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From DocDetailTemp Where DocumentID IN (" & strDocID & ") AND ShopID = " & strShopID
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From StockHistory Where DocumentID IN (" & strDocID & ") AND ShopID = " & strShopID
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From StockDetailHistory Where DocumentID IN (" & strDocID & ") AND ShopID = " & strShopID
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Physically removes products flagged Deleted that no OrderDetail row references, plus their
    ''' dependent rows. It then removes flagged departments, groups and levels that no longer hold a
    ''' remaining flagged item. Returns the Integer default of 0.
    ''' </summary>
    Public Shared Function ClearDeletedProduct(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Integer
        Dim strSql, strProductList As String
        Dim dtProductList As DataTable
        Dim i As Integer

        ' Flagged products still referenced by order lines are kept, because their sales rows
        ' point at them.
        strSql = "Select Distinct p.ProductID From Products p, OrderDetail od " & _
                    "Where p.ProductID = od.ProductID AND p.Deleted = 1 "

        dtProductList = dbUtil.List(strSql, objCnn, objTrans)

        strProductList = ""

        For i = 0 To dtProductList.Rows.Count - 1
            strProductList &= dtProductList.Rows(i).Item("ProductID") & ", "
        Next
        ' When no flagged product is referenced, NOT IN (-1) selects every flagged product,
        ' relying on -1 not being a real ProductID.
        If strProductList <> "" Then
            strProductList = "(" & Mid(strProductList, 1, Len(strProductList) - 2) & ")"
        Else
            strProductList = "(-1)"
        End If

        ' The result is the set to purge. The dependent tables are cleared before Products itself.
        strSql = "Select ProductID From Products Where Deleted = 1 AND ProductID NOT IN " & strProductList
        dtProductList = dbUtil.List(strSql, objCnn, objTrans)

        strProductList = ""

        For i = 0 To dtProductList.Rows.Count - 1
            strProductList &= dtProductList.Rows(i).Item("ProductID") & ", "
        Next
        If strProductList <> "" Then
            strProductList = "(" & Mid(strProductList, 1, Len(strProductList) - 2) & ")"
        Else
            strProductList = "(-1)"
        End If

        ' If nothing is purgeable, the list is (-1) and these deletes match no rows.
        strSql = "Delete From ProductPrice Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From ProductComponent Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From PComponentGroup Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From PromotionBonusProduct Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From PromotionDiscount Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From PromotionProducts Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From SpaProductRoom Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From SpaProductStaff Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From FavoriteProducts Where ProductID IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From Products Where ProductID IN " & strProductList

        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' Runs after the product purge, so only flagged products that survived, those still in
        ' order lines, protect their department from removal.
        strSql = "Select Distinct ProductDeptID From Products Where Deleted = 1 "
        dtProductList = dbUtil.List(strSql, objCnn, objTrans)

        strProductList = ""

        For i = 0 To dtProductList.Rows.Count - 1
            strProductList &= dtProductList.Rows(i).Item("ProductDeptID") & ", "
        Next
        If strProductList <> "" Then
            strProductList = "(" & Mid(strProductList, 1, Len(strProductList) - 2) & ")"
        Else
            strProductList = "(-1)"
        End If

        ' Removes flagged departments not used by any surviving flagged product.
        strSql = "Delete From ProductDept Where Deleted = 1 AND ProductDeptID NOT IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' The same step one level up, reading departments that remain after the delete above.
        strSql = "Select Distinct ProductGroupID From ProductDept Where Deleted = 1 "
        dtProductList = dbUtil.List(strSql, objCnn, objTrans)

        strProductList = ""

        For i = 0 To dtProductList.Rows.Count - 1
            strProductList &= dtProductList.Rows(i).Item("ProductGroupID") & ", "
        Next
        If strProductList <> "" Then
            strProductList = "(" & Mid(strProductList, 1, Len(strProductList) - 2) & ")"
        Else
            strProductList = "(-1)"
        End If

        strSql = "Delete From ProductGroup Where Deleted = 1 AND ProductGroupID NOT IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        ' The same step for product levels, reading groups that remain after the group delete.
        strSql = "Select Distinct ProductLevelID From ProductGroup Where Deleted = 1 "
        dtProductList = dbUtil.List(strSql, objCnn, objTrans)

        strProductList = ""

        For i = 0 To dtProductList.Rows.Count - 1
            strProductList &= dtProductList.Rows(i).Item("ProductLevelID") & ", "
        Next
        If strProductList <> "" Then
            strProductList = "(" & Mid(strProductList, 1, Len(strProductList) - 2) & ")"
        Else
            strProductList = "(-1)"
        End If

        strSql = "Delete From ProductLevel Where Deleted = 1 AND ProductLevelID NOT IN " & strProductList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Deletes ImportLog entries and their details chosen by source level, target level and export
    ''' date. -1 for either level and an empty uptoDate each mean that filter is not applied.
    ''' Returns the Integer default of 0.
    ''' </summary>
    Public Shared Function ClearImportLog(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal fromProductLevelID As Integer, ByVal toProductLevelID As Integer, ByVal uptoDate As String) As Integer
        Dim strSql, strBeforeDate, strToProduct, strFromProduct, strLogList As String
        Dim dtLogList As DataTable
        Dim i As Integer

        ' When no source level is given, this always-true-looking condition gives the WHERE clause
        ' a first term that the optional AND fragments can follow.
        If fromProductLevelID <> -1 Then
            strFromProduct = " FromProductLevelID = " & fromProductLevelID
        Else
            strFromProduct = " FromProductLevelID <> -1 "
        End If
        ' The target-level and date fragments begin with AND so they can be appended after the
        ' source-level term.
        If toProductLevelID <> -1 Then
            strToProduct = " AND ToProductLevelID = " & toProductLevelID
        Else
            strToProduct = " "
        End If

        ' uptoDate is pasted in as a literal, and the bound includes that value.
        If uptoDate <> "" Then
            strBeforeDate = " AND ExportDate <= " & uptoDate
        Else
            strBeforeDate = " "
        End If

        strSql = "Select ImportLogID From ImportLog Where " & _
                    strFromProduct & strToProduct & strBeforeDate

        dtLogList = dbUtil.List(strSql, objCnn, objTrans)

        strLogList = ""

        For i = 0 To dtLogList.Rows.Count - 1
            strLogList &= dtLogList.Rows(i).Item("ImportLogID") & ", "
        Next
        ' An empty match becomes (-1), so both deletes stay valid SQL and remove nothing.
        If strLogList <> "" Then
            strLogList = "( " & Mid(strLogList, 1, Len(strLogList) - 2) & ") "
        Else
            strLogList = "(-1)"
        End If

        ' The header and detail rows are deleted by the same ID set, read once above.
        strSql = "Delete From ImportLog Where ImportLogID IN " & strLogList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)

        strSql = "Delete From ImportLogDetail Where ImportLogID IN " & strLogList
        dbUtil.sqlExecute(strSql, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds the comma-separated ID list that the delete functions use for saleDocTypeID.
    ''' </summary>
    Public Shared Function GetAllSaleDocumentType(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As String
        Dim strSql, strSaleDocType As String
        Dim dtSaleDocType As DataTable
        Dim i As Integer

        strSql = "Select * From PaymentTypeMaterialDocument "
        dtSaleDocType = dbUtil.List(strSql, objCnn)

        strSaleDocType = ""
        For i = 0 To dtSaleDocType.Rows.Count - 1
            ' Each row contributes its sale type and its void type. The trailing ", " after the
            ' last row joins the fixed IDs appended next.
            strSaleDocType &= dtSaleDocType.Rows(i).Item("SaleDocumentTypeID") & ", " & dtSaleDocType.Rows(i).Item("VoidDocumentTypeID") & ", "
        Next
        ' With an empty table the result is just these four IDs, so the list is never empty.
        strSaleDocType &= "20, 21, 37, 43"

        Return strSaleDocType
    End Function

    ''' <summary>
    ''' Removes error log rows up to and including beforeDate, with no transaction. The function has
    ''' no Return, so it yields False.
    ''' </summary>
    Public Shared Function ClearErrorLog(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql As String

        strSql = "Delete From ErrorLog Where ErrorTime <= " & beforeDate
        dbUtil.sqlExecute(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Removes bill print history up to and including beforeDate. The result is always False.
    ''' </summary>
    Public Shared Function ClearHistoryOfPrintBillDetail(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql As String

        strSql = "Delete From HistoryOfPrintBillDetail Where PrintDateTime <= " & beforeDate
        dbUtil.sqlExecute(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Removes order reprint history up to and including beforeDate. The result is always False.
    ''' </summary>
    Public Shared Function ClearHistoryOfReprintOrderDetail(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql As String

        strSql = "Delete From HistoryOfReprintOrderDetail Where RePrintDateTime <= " & beforeDate
        dbUtil.sqlExecute(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Clears both move-history tables by their own timestamp. The two deletes are independent. The
    ''' result is always False.
    ''' </summary>
    Public Shared Function ClearHistoryOfMoveTableAndOrderDetail(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql As String

        strSql = "Delete From HistoryOfMoveOrderDetail Where MoveDateTime <= " & beforeDate
        dbUtil.sqlExecute(strSql, objCnn)

        strSql = "Delete From HistoryOfMoveTable Where MoveDateTime <= " & beforeDate
        dbUtil.sqlExecute(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Removes submit-order change history up to and including beforeDate. The result is always
    ''' False.
    ''' </summary>
    Public Shared Function ClearHistoryOfChageDetailSubmitOrder(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql As String

        strSql = "Delete From HistoryOfChangeDetailSubmitOrder Where ChangeDateTime <= " & beforeDate
        dbUtil.sqlExecute(strSql, objCnn)
    End Function

    ''' <summary>
    ''' First removes HistoryTableNoForOrder rows for transactions sold before beforeDate. It then
    ''' removes history rows whose transaction no longer exists in OrderTransaction. Runs without a
    ''' transaction and returns False.
    ''' </summary>
    Public Shared Function ClearHistoryOfTableNoForOrder(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql, strTransList As String
        Dim dtTransList As DataTable
        Dim i, prevComputerID As Integer

        ' Strictly before beforeDate, unlike the <= bounds in the other history purges. The
        ' ordering by ComputerID is what the batching below depends on.
        strSql = "Select Distinct TransactionID, ComputerID From OrderTransaction " & _
                 "Where SaleDate < " & beforeDate & _
                 " Order by ComputerID, TransactionID "
        dtTransList = dbUtil.List(strSql, objCnn)

        ' Seeded with the first row's computer, so row 0 never flushes an empty list.
        If dtTransList.Rows.Count > 0 Then
            prevComputerID = dtTransList.Rows(0).Item("ComputerID")
        Else
            prevComputerID = -1
        End If

        strTransList = ""
        For i = 0 To dtTransList.Rows.Count - 1
            ' Flushes on a change of computer and also every 10000 rows, which keeps each IN list
            ' bounded. For example, rows 0 to 9999 of one computer are sent when i reaches 10000,
            ' and row 10000 starts a new batch.
            If prevComputerID <> dtTransList.Rows(i).Item("ComputerID") Or (i Mod 10000 = 0 And i > 0) Then
                strTransList = Mid(strTransList, 1, Len(strTransList) - 2)
                strSql = "Delete From HistoryTableNoForOrder Where TransactionID IN (" & strTransList & _
                            ") AND ComputerID = " & prevComputerID

                dbUtil.sqlExecute(strSql, objCnn)

                strTransList = ""
                prevComputerID = dtTransList.Rows(i).Item("ComputerID")
            End If

            strTransList &= dtTransList.Rows(i).Item("TransactionID") & ", "
        Next

        ' Sends whatever remains after the last flush.
        If strTransList <> "" Then
            strTransList = Mid(strTransList, 1, Len(strTransList) - 2)
            strSql = "Delete From HistoryTableNoForOrder Where TransactionID IN (" & strTransList & _
                        ") AND ComputerID = " & prevComputerID

            dbUtil.sqlExecute(strSql, objCnn)
        End If

        'Clear Transaction Table
        strSql = "Select Distinct htf.TransactionID, htf.ComputerID From " & _
                    "HistoryTableNoForOrder htf LEFT OUTER JOIN " & _
                    "OrderTransaction ot ON  htf.TransactionID = ot.TransactionID " & _
                    "AND htf.ComputerID = ot.ComputerID " & _
                    "Where ot.TransactionID Is NULL " & _
                    "Order by htf.ComputerID "

        ' The left join keeps history rows whose transaction pair has no match in
        ' OrderTransaction, so this catches rows left behind by transactions removed by other
        ' means.
        dtTransList = dbUtil.List(strSql, objCnn)

        If dtTransList.Rows.Count > 0 Then
            prevComputerID = dtTransList.Rows(0).Item("ComputerID")
        Else
            prevComputerID = -1
        End If

        strTransList = ""
        For i = 0 To dtTransList.Rows.Count - 1
            ' Batches only by computer, with no 10000-row cap.
            If prevComputerID <> dtTransList.Rows(i).Item("ComputerID") Then
                strTransList = Mid(strTransList, 1, Len(strTransList) - 2)
                strSql = "Delete From HistoryTableNoForOrder Where TransactionID IN (" & strTransList & _
                             ") AND ComputerID = " & prevComputerID

                dbUtil.sqlExecute(strSql, objCnn)

                strTransList = ""
                prevComputerID = dtTransList.Rows(i).Item("ComputerID")
            End If

            strTransList &= dtTransList.Rows(i).Item("TransactionID") & ", "
        Next

        If strTransList <> "" Then
            strTransList = Mid(strTransList, 1, Len(strTransList) - 2)
            strSql = "Delete From HistoryTableNoForOrder Where TransactionID IN (" & strTransList & _
                         ") AND ComputerID = " & prevComputerID

            dbUtil.sqlExecute(strSql, objCnn)
        End If
    End Function

    ''' <summary>
    ''' Deletes stock history and stock detail history for documents of types 10, 24 and 30 dated
    ''' before beforeDate. The Document rows themselves are kept.
    ''' </summary>
    Public Shared Function ClearHistoryOfStockInventory(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql, strDocList As String
        Dim dtDocList As DataTable
        Dim i, prevShopID As Integer

        ' Ordered by shop so batches can be sent per ShopID.
        strSql = "Select DocumentID, ShopID From Document Where DocumentTypeID IN (10,24,30) AND DocumentDate < " & beforeDate & _
                    " Order by ShopID, DocumentID "
        dtDocList = dbUtil.List(strSql, objCnn)

        If dtDocList.Rows.Count > 0 Then
            prevShopID = dtDocList.Rows(0).Item("ShopID")
        Else
            prevShopID = -1
        End If
        strDocList = ""
        For i = 0 To dtDocList.Rows.Count - 1
            ' Same per-shop and 10000-row batching as in ClearHistoryOfTableNoForOrder, applied to
            ' both stock tables with the same ID list.
            If prevShopID <> dtDocList.Rows(i).Item("ShopID") Or (i Mod 10000 = 0 And i > 0) Then
                strDocList = Mid(strDocList, 1, Len(strDocList) - 2)
                strSql = "Delete From StockHistory Where DocumentID IN (" & strDocList & _
                            ") AND ShopID = " & prevShopID

                dbUtil.sqlExecute(strSql, objCnn)

                strSql = "Delete From StockDetailHistory Where DocumentID IN (" & strDocList & _
                            ") AND ShopID = " & prevShopID

                dbUtil.sqlExecute(strSql, objCnn)

                prevShopID = dtDocList.Rows(i).Item("ShopID")
                strDocList = ""
            End If

            strDocList &= dtDocList.Rows(i).Item("DocumentID") & ", "
        Next

        ' Sends the final partial batch to both tables.
        If strDocList <> "" Then
            strDocList = Mid(strDocList, 1, Len(strDocList) - 2)
            strSql = "Delete From StockHistory Where DocumentID IN (" & strDocList & _
                        ") AND ShopID = " & prevShopID

            dbUtil.sqlExecute(strSql, objCnn)

            strSql = "Delete From StockDetailHistory Where DocumentID IN (" & strDocList & _
                        ") AND ShopID = " & prevShopID

            dbUtil.sqlExecute(strSql, objCnn)
        End If

        ' Returns False whether or not anything was deleted.
        Return False
    End Function

    ''' <summary>
    ''' Deletes sale document history and its details dated before beforeDate, in per-shop batches
    ''' of at most 10000 IDs. Returns False.
    ''' </summary>
    Public Shared Function ClearSaleDocumentHistory(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal beforeDate As String) As Boolean
        Dim strSql, strDocList As String
        Dim dtDocList As DataTable
        Dim i, prevShopID As Integer

        strSql = "Select SaleDocumentID, SaleDocShopID From SaleDocumentHistory Where DocumentDate < " & beforeDate & _
                    " Order by SaleDocShopID, SaleDocumentID "
        dtDocList = dbUtil.List(strSql, objCnn)

        If dtDocList.Rows.Count > 0 Then
            prevShopID = dtDocList.Rows(0).Item("SaleDocShopID")
        Else
            prevShopID = -1
        End If
        strDocList = ""
        For i = 0 To dtDocList.Rows.Count - 1
            ' Flushes on a change of shop or every 10000 rows, matching the other batched purges.
            If prevShopID <> dtDocList.Rows(i).Item("SaleDocShopID") Or (i Mod 10000 = 0 And i > 0) Then
                strDocList = Mid(strDocList, 1, Len(strDocList) - 2)
                ' Detail rows are removed before their headers, using the same ID list.
                strSql = "Delete From SaleDocDetailHistory Where SaleDocumentID IN (" & strDocList & _
                            ") AND SaleDocShopID = " & prevShopID

                dbUtil.sqlExecute(strSql, objCnn)

                strSql = "Delete From SaleDocumentHistory Where SaleDocumentID IN (" & strDocList & _
                            ") AND SaleDocShopID = " & prevShopID

                dbUtil.sqlExecute(strSql, objCnn)

                prevShopID = dtDocList.Rows(i).Item("SaleDocShopID")
                strDocList = ""
            End If

            strDocList &= dtDocList.Rows(i).Item("SaleDocumentID") & ", "
        Next

        ' Sends the last batch, again detail before header.
        If strDocList <> "" Then
            strDocList = Mid(strDocList, 1, Len(strDocList) - 2)

            strSql = "Delete From SaleDocDetailHistory Where SaleDocumentID IN (" & strDocList & _
                        ") AND SaleDocShopID = " & prevShopID

            dbUtil.sqlExecute(strSql, objCnn)

            strSql = "Delete From SaleDocumentHistory Where SaleDocumentID IN (" & strDocList & _
                        ") AND SaleDocShopID = " & prevShopID

            dbUtil.sqlExecute(strSql, objCnn)
        End If

        ' Returns False whether or not anything was deleted.
        Return False
    End Function

    ''' <summary>
    ''' Removes TableNoForOrder rows whose transaction pair no longer appears in OrderTransaction,
    ''' in one batch per computer on the caller's transaction. The function has no Return, so it
    ''' yields False.
    ''' </summary>
    Public Shared Function ClearTableNoForOrderForNoTransactionInFront(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Boolean
        Dim strSql, strTransList As String
        Dim dtTransList As DataTable
        Dim i, prevComputerID As Integer

        'Clear Transaction Table
        strSql = "Select Distinct tf.TransactionID, tf.ComputerID From " & _
                    "TableNoForOrder tf LEFT OUTER JOIN " & _
                    "OrderTransaction ot ON  tf.TransactionID = ot.TransactionID " & _
                    "AND tf.ComputerID = ot.ComputerID " & _
                    "Where ot.TransactionID Is NULL " & _
                    "Order by tf.ComputerID "

        ' Rows come sorted by ComputerID, so each computer's orphans are contiguous.
        dtTransList = dbUtil.List(strSql, objCnn, objTrans)
        If dtTransList.Rows.Count > 0 Then
            prevComputerID = dtTransList.Rows(0).Item("ComputerID")
        Else
            prevComputerID = -1
        End If

        strTransList = ""
        For i = 0 To dtTransList.Rows.Count - 1
            ' A change of computer sends the previous computer's list. The first row matches the
            ' seed value and so never flushes an empty list.
            If prevComputerID <> dtTransList.Rows(i).Item("ComputerID") Then
                strTransList = Mid(strTransList, 1, Len(strTransList) - 2)
                strSql = "Delete From TableNoForOrder Where TransactionID IN (" & strTransList & _
                             ") AND ComputerID = " & prevComputerID

                dbUtil.sqlExecute(strSql, objCnn, objTrans)

                strTransList = ""
                prevComputerID = dtTransList.Rows(i).Item("ComputerID")
            End If

            strTransList &= dtTransList.Rows(i).Item("TransactionID") & ", "
        Next

        ' Sends the last computer's batch.
        If strTransList <> "" Then
            strTransList = Mid(strTransList, 1, Len(strTransList) - 2)
            strSql = "Delete From TableNoForOrder Where TransactionID IN (" & strTransList & _
                         ") AND ComputerID = " & prevComputerID

            dbUtil.sqlExecute(strSql, objCnn, objTrans)
        End If
    End Function


End Class

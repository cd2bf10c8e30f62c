Imports MySql.Data.MySqlClient
Imports POSClearDataSQL
Imports POSMySQL

' Clears one day of sales as a back-office program does:
'   dotnet run --project example -- <connection string> <database> <yyyy-MM-dd> [computer id]
Module Program
    Function Main(ByVal args() As String) As Integer
        ' The date must be exactly yyyy-MM-dd; any other form throws before a connection is
        ' opened, so nothing is touched.
        Dim saleDate As Date = Date.ParseExact(args(2), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Dim selComID As Integer = If(args.Length > 3, CInt(args(3)), -1)
        Dim dbUtil As New POSControl.CDBUtil

        Using objCnn As New MySqlConnection(args(0))
            objCnn.Open()
            objCnn.ChangeDatabase(args(1))
            ' The table list and the sale document type list are read before the transaction
            ' begins, so they are not part of what a rollback undoes.
            Dim dtAllTable As DataTable = ClearDataInDBMySQL.ListAllTableFromDatabase(dbUtil, objCnn, args(1))
            Dim saleDocTypeID As String = ClearDataInDBMySQL.GetAllSaleDocumentType(dbUtil, objCnn)
            ' One transaction covers both the day's delete and the MaxTransactionNo rewrite, so a
            ' failure in either leaves the database as it was.
            Dim objTrans As MySqlTransaction = objCnn.BeginTransaction()
            Try
                ' A result of -1 means the date had no sale; the tests expect nothing to change in
                ' that case.
                If ClearDataInDBMySQL.DeleteSaleInSelectDate(dbUtil, objCnn, objTrans, saleDate, dtAllTable, selComID, saleDocTypeID) = -1 Then
                    Console.WriteLine("No sale on " & args(2) & ": nothing to clear.")
                Else
                    Console.WriteLine("Cleared the sales of " & args(2) & If(selComID = -1, " on every computer.", " on computer " & selComID & "."))
                End If
                ' This rewrite runs whether or not anything was cleared.
                ClearDataInDBMySQL.DeleteAllMaxTable(dbUtil, objCnn, objTrans)
                objTrans.Commit()
                Console.WriteLine("Wrote MaxTransactionNo anew from the transactions left.")
            Catch ex As Exception
                ' The process exits with 1 after a rollback and with 0 otherwise; the Using block
                ' closes the connection on both paths.
                objTrans.Rollback()
                Console.WriteLine("Rolled back: " & ex.Message)
                Return 1
            End Try
        End Using
        Return 0
    End Function
End Module

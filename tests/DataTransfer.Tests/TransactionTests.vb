Imports System.Xml.Linq

''' <summary>One migration of the sample run stage by stage, as a user runs it, up to Transaction Set 2.</summary>
Public Class FullMigration

    ''' <summary>
    ''' Db.NewName gives this run's target database from the prefix Fr6Tr. The wizard migrates into
    ''' it, and Scalar and the tests query it.
    ''' </summary>
    Public ReadOnly Target As String = Db.NewName("Fr6Tr")
    ''' <summary>Status and count of each row of fgFR6T and fgFR6T2, e.g. Rows("fgFR6T2", 2) = "Green 2".</summary>
    Public ReadOnly Rows As New Dictionary(Of String, String)
    ''' <summary>Next after the stage with errors: the question asked, and whether the stage log grew after No.</summary>
    Public ReadOnly ErrorQuestion As String
    Public ReadOnly LoggedAfterNo As Boolean

    ''' <summary>
    ''' The whole migration runs once for the class. The constructor seeds FR5Data, runs every stage
    ''' from Master Set 1 to Transaction Set 2, records both transaction grids, presses Next on the
    ''' stage that ended with errors, and removes the seeded rows.
    ''' </summary>
    Public Sub New()
        ' A stock count and a stock transfer whose second line has no quantity, so that line fails;
        ' only this run sees them, as their steps then end red.
        Db.Query("FR5Data", "INSERT INTO PhysicalStockMaster VALUES (703.0001, '3', '2026-05-31 00:00:00', '0001', 'May count', 'CLERK1', '0001', -1); " &
                 "INSERT INTO PhysicalStockChild VALUES (703.0001, 'P001', '001', 12, 30, 40, -1), (703.0001, 'P002', '001', NULL, 20, 28, -1); " &
                 "INSERT INTO TransferMaster VALUES (903.0001, '3', '2026-05-25 00:00:00', '0001', '0002', 'Shelf move', 'CLERK1', '0001', -1); " &
                 "INSERT INTO TransferChild VALUES (903.0001, 'P001', '001', 1, 30, -1), (903.0001, 'P002', '001', NULL, 20, -1)")
        ' Finally deletes the four seeded rows by serial number, children before masters, whether
        ' the migration passes or an assertion inside it throws, so FR5Data is left as it was
        ' before the run.
        Try
            Using w As New Wizard()
                w.StartNewMigration(Target)
                ' This first Migrate runs on the page StartNewMigration leaves open, Master Set 1
                ' as in MasterSetRun. Each later page is reached with btnNext and must show before
                ' its Migrate.
                w.Migrate()
                For Each page As String In {"master2", "master3", "Transaction", "Transaction2"}
                    w.Click("btnNext")
                    Assert.True(w.WaitForPage(page), page & " did not show")
                    w.Migrate(600)
                Next
                For Each name As String In {"fgFR6T", "fgFR6T2"}
                    Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = w.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(name)
                    ' Rows 1 to 15 are read, skipping row 0 as GridRows does, so each grid must
                    ' have at least 16 rows or the read fails. The tests then check all 15 of each
                    ' grid.
                    For r As Integer = 1 To 15
                        ' row is a copy of r taken for the lambda, so the lambda does not capture
                        ' the loop variable itself.
                        Dim row As Integer = r
                        ' The key joins the grid name and row with a space, e.g. "fgFR6T2 2". The
                        ' value joins the row's status with its column 1, e.g. "Green 2".
                        Rows(name & " " & r) = w.RowStatus(name, r) & " " & w.Run(Function() CStr(grid(row, 1)))
                    Next
                Next
                ' The stat log must exist by now, because FileInfo.Length throws on a missing
                ' file. Its length is taken before Next so that growth after the answer can be
                ' seen.
                Dim log As New IO.FileInfo(IO.Path.Combine(Application.StartupPath, "Migration_Stat.log"))
                Dim logged As Long = log.Length
                Dim nextButton As Button = w.Find(Of Button)("btnNext")
                ' The click is posted with BeginInvoke so the test thread stays free to answer the
                ' question it raises. Answer("No") returns that question's text.
                w.MainForm.BeginInvoke(New Action(AddressOf nextButton.PerformClick))
                ErrorQuestion = w.Answer("No")
                ' Refresh is needed because FileInfo keeps its first reading, so without it Length
                ' would still show the old size.
                log.Refresh()
                LoggedAfterNo = log.Length <> logged
            End Using
        Finally
            Db.Query("FR5Data", "DELETE FROM PhysicalStockChild WHERE SerialNumber = 703.0001; DELETE FROM PhysicalStockMaster WHERE SerialNumber = 703.0001; " &
                     "DELETE FROM TransferChild WHERE SerialNumber = 903.0001; DELETE FROM TransferMaster WHERE SerialNumber = 903.0001")
        End Try
    End Sub

    ''' <summary>
    ''' All queries go to the fixture's target, so tests pass only the SQL.
    ''' </summary>
    Public Function Scalar(ByVal sql As String) As Object
        Return Db.Scalar(Target, sql)
    End Function

End Class

''' <summary>
''' xUnit builds one FullMigration for the class and hands it to each test. The tests that write to
''' its target check that the counts end where they began.
''' </summary>
Public Class TransactionTests
    Implements IClassFixture(Of FullMigration)

    Private ReadOnly m As FullMigration

    Public Sub New(ByVal migration As FullMigration)
        m = migration
    End Sub

    ''' <summary>Posted bill: its voucher, the voucher's lines and references carry its serial number.</summary>
    Private Sub AssertPosted(ByVal header As String, ByVal serialNumber As String, ByVal lines As Integer)
        ' AssertPosted follows AccountSerialNumber from the bill header to its voucher. That value
        ' must be nonzero and name exactly one TransactionMaster row and exactly `lines`
        ' TransactionChild rows, and debits must equal credits, e.g. debits 118 against credits
        ' 100 and 18 give 0.
        Dim voucher As Object = m.Scalar("SELECT AccountSerialNumber FROM " & header & " WHERE SerialNumber = " & serialNumber)
        Assert.NotEqual(0D, CDec(voucher))
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster WHERE SerialNumber = " & voucher)))
        Assert.Equal(lines, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionChild WHERE SerialNumber = " & voucher)))
        Assert.Equal(0D, CDec(m.Scalar("SELECT SUM(DebitAmount) - SUM(CreditAmount) FROM TransactionChild WHERE SerialNumber = " & voucher)))
    End Sub

    <Fact>
    Public Sub TransactionSet1WritesAccountsPurchasesAndSaleOrdersWithTheirPostings()
        ' Every one of the 15 rows must be green. Rows 1 and 3 are then checked for their counts
        ' as well.
        For r As Integer = 1 To 15
            Assert.StartsWith("Green", m.Rows("fgFR6T " & r))
        Next
        Assert.Equal("Green 5", m.Rows("fgFR6T 1"))
        ' A reference line that fails is logged and the others go in.
        Assert.Equal("Green 2", m.Rows("fgFR6T 3"))
        ' 'Rent paid' is the narration of journal voucher 1.0001, which TransactionSet2 checks is
        ' still there after the returns.
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster WHERE Narration = 'Rent paid'")))
        Assert.Equal(3, CInt(m.Scalar("SELECT COUNT(*) FROM PurchaseOrderHeader")))
        ' Only the tax-included lines carry IncludeInRate, and a two-part MemoID has no VchIDYMD,
        ' whatever the bill before it had.
        For Each table As String In {"PurchaseOrder", "Purchase", "PurchaseReturn", "SaleOrder"}
            ' Each detail table name is built from one stem, e.g. "PurchaseReturn" gives
            ' PurchaseReturnDetail, and exactly one line in each may carry IncludeInRate = 1.
            Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM " & table & "Detail WHERE IncludeInRate = 1")))
        Next
        ' Each string holds the table and its WHERE together and follows FROM. An empty string is
        ' expected, so a NULL VchIDYMD fails as well.
        For Each serial As String In {"PurchaseOrderHeader WHERE SerialNumber = 101.0002", "PurchaseHeader WHERE SerialNumber = 201.0002", "PurchaseReturnHeader WHERE SerialNumber = 301.0002", "SaleOrderHeader WHERE SerialNumber = 401.0002"}
            Assert.Equal("", m.Scalar("SELECT VchIDYMD FROM " & serial))
        Next
        ' Bill 201.0001 has two detail lines, while AssertPosted expects three lines on its
        ' voucher.
        Assert.Equal(2, CInt(m.Scalar("SELECT COUNT(*) FROM PurchaseDetail WHERE SerialNumber = 201.0001")))
        AssertPosted("PurchaseHeader", "201.0001", 3)
        ' VB date literals are read month first whatever the culture, so the literal's first part
        ' is the month.
        Assert.Equal(#2/11/2026#, CDate(m.Scalar("SELECT DueDate FROM PurchaseHeader WHERE SerialNumber = 201.0001")))
        ' The reference is found through the bill's voucher, the same AccountSerialNumber link
        ' that AssertPosted follows.
        Assert.Equal("INV-A1", m.Scalar("SELECT RefName FROM RefMaster WHERE SerialNumber = (SELECT AccountSerialNumber FROM PurchaseHeader WHERE SerialNumber = 201.0001)"))
        AssertPosted("PurchaseReturnHeader", "301.0001", 3)
        ' Paid in two modes: the advance reference holds both payments.
        AssertPosted("SaleOrderHeader", "401.0001", 3)
        ' The 100 is one RefMaster row's credit, found through the sale order's voucher.
        Assert.Equal(100D, CDec(m.Scalar("SELECT CreditAmount FROM RefMaster WHERE SerialNumber = (SELECT AccountSerialNumber FROM SaleOrderHeader WHERE SerialNumber = 401.0001)")))
    End Sub

    <Fact>
    Public Sub TransactionSet2WritesSalesReturnsStockAndCreditNotes()
        ' The stock count and the transfer with a failing line end red; No to going on after it
        ' leaves the stage as it is.
        For r As Integer = 1 To 15
            ' If picks the expected prefix for each row: rows 10, 11, 13 and 14 must start with
            ' Red, and any other row, e.g. 12, with Green.
            Assert.StartsWith(If(r = 10 OrElse r = 11 OrElse r = 13 OrElse r = 14, "Red", "Green"), m.Rows("fgFR6T2 " & r))
        Next
        ' Both values come from the fixture's Next press after this stage: the question's text and
        ' whether the stat log changed length after No.
        Assert.StartsWith("Migration Process Ended with Error", m.ErrorQuestion)
        Assert.False(m.LoggedAfterNo, "the stage's end was logged after No")
        Assert.Equal("Green 2", m.Rows("fgFR6T2 2"))
        Assert.Equal(2, CInt(m.Scalar("SELECT COUNT(*) FROM SaleHeader")))
        Assert.Equal(3, CInt(m.Scalar("SELECT COUNT(*) FROM SaleDetail")))
        Assert.Equal("City Bank", m.Scalar("SELECT BankName FROM SalePayment WHERE SerialNumber = 502.0001"))
        AssertPosted("SaleHeader", "501.0001", 3)
        ' RoundOffAmt is rounded to two places before the comparison, so a stored 0.2000 or 0.199
        ' matches 0.2.
        Assert.Equal(0.2D, Math.Round(CDec(m.Scalar("SELECT RoundOffAmt FROM SaleHeader WHERE SerialNumber = 501.0001")), 2))
        AssertPosted("SaleReturnHeader", "601.0001", 3)
        For Each table As String In {"PhysicalStockHeader", "ProdConsHeader", "StockTransferHeader"}
            ' ProdConsHeader must hold three rows, and the other two headers two each.
            Assert.Equal(If(table = "ProdConsHeader", 3, 2), CInt(m.Scalar("SELECT COUNT(*) FROM " & table)))
        Next
        ' A failed line leaves neither its voucher's header nor its other lines.
        Assert.Equal(0, CInt(m.Scalar("SELECT COUNT(*) FROM PhysicalStockDetail WHERE SerialNumber = 703.0001")))
        ' 703.0001 and 903.0001 are the stock count and transfer the fixture seeds, each with a
        ' second line that has no quantity.
        Assert.Equal(0, CInt(m.Scalar("SELECT COUNT(*) FROM StockTransferDetail WHERE SerialNumber = 903.0001")))
        ' Unlike the four Set 1 detail tables, the line of sale return 602.0001 must carry
        ' IncludeInRate 0.
        Assert.Equal(0, CInt(m.Scalar("SELECT IncludeInRate FROM SaleReturnDetail WHERE SerialNumber = 602.0001")))
        Assert.Equal("", m.Scalar("SELECT VchIDYMD FROM SaleReturnHeader WHERE SerialNumber = 601.0002"))
        Assert.Equal("", m.Scalar("SELECT VchIDYMD FROM ProdConsHeader WHERE SerialNumber = 801.0002"))
        ' A return whose MemoID repeats goes in on the retry and leaves the journal voucher 1.0001 alone.
        Assert.Equal("Rent paid", m.Scalar("SELECT Narration FROM TransactionMaster WHERE SerialNumber = 1.0001"))
        ' The pending-due voucher that clashes with the credit note's goes in on the retry.
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster WHERE Narration = 'Pending Due from Customer. System generated voucher during Migration .'")))
        ' CN/1 must appear once even though its voucher went in on a retry.
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM RefMaster WHERE RefName = 'CN/1'")))
        ' The expected 502 matches the whole part of bill 502.0001 checked above.
        Assert.Equal(502, CInt(m.Scalar("SELECT LastNumber FROM AutoNumber WHERE TableName = 'SaleHeader'")))
    End Sub

    <Fact>
    Public Sub APostingBatchWithoutATableIsRefusedAndWritesNothing()
        ' The program's connection entry is pointed at the fixture's target, because
        ' InsertUpdateDelete is called directly in this process and not through the wizard.
        DataTransfer.Module1.HashTableAddOrUpdate(DataTransfer.HTKey.ConnectionString, "data source=localhost;initial catalog=" & m.Target & ";uid=sa;pwd=")
        Dim before As Integer = CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster"))
        ' The batch has an Insert with an IDColumnName and one column but names no table. The call
        ' must throw "XML is missing tables", and TransactionMaster's count must not change.
        Dim batch As New XElement("Sql", New XElement("Insert", New XAttribute("IDColumnName", "SerialNumber"), New XElement("Narration", "refused")))
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() DataTransfer.clsDataAccess.InsertUpdateDelete(batch, False, CType(-1, DataTransfer.MLExportImportDataType), 1, 1, 1, 1, "", "", False, False, True, 600))
        Assert.Equal("XML is missing tables", ex.Message)
        Assert.Equal(before, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster")))
    End Sub

    <Fact>
    Public Sub ASecondPostingOfTheSameBillsUpdatesTheirVouchers()
        ' This string adds timeout=0 to the one the refused-batch test uses. It is set both as
        ' MainConnectionString and in the table, since TransferDataToAccount is called directly.
        Dim connection As String = "data source=localhost;initial catalog=" & m.Target & ";timeout=0;uid=sa;pwd="
        DataTransfer.Module1.MainConnectionString = connection
        DataTransfer.Module1.HashTableAddOrUpdate(DataTransfer.HTKey.ConnectionString, connection)
        Dim voucher As Object = m.Scalar("SELECT AccountSerialNumber FROM PurchaseHeader WHERE SerialNumber = 201.0001")
        ' counts joins the three tables' row counts with spaces, e.g. "12 30 8", so one comparison
        ' covers all three.
        Dim counts As Func(Of String) = Function() String.Join(" ", From table In {"TransactionMaster", "TransactionChild", "RefMaster"} Select m.Scalar("SELECT COUNT(*) FROM " & table))
        Dim before As String = counts()
        ' The voucher's lines are taken away: only the second posting writes them again.
        Db.Query(m.Target, "DELETE FROM TransactionChild WHERE SerialNumber = " & voucher.ToString)
        ' The counts must equal those taken before the delete. The voucher's lines are therefore
        ' written again under the same voucher, and no voucher or reference is added.
        DataTransfer.Module1.TransferDataToAccount(DataTransfer.TransactionEntry.Purchase)
        Assert.Equal(before, counts())
        Assert.Equal(voucher, m.Scalar("SELECT AccountSerialNumber FROM PurchaseHeader WHERE SerialNumber = 201.0001"))
        AssertPosted("PurchaseHeader", "201.0001", 3)
    End Sub

    ''' <summary>Migrate on the first stage page, with the automatic process on: the stages follow by themselves.</summary>
    Private Shared Sub MigrateToTheEnd(ByVal w As Wizard)
        ' This waits on Visible rather than the CanSelect that MasterSetRun.Migrate uses, and
        ' clicks Button1 itself. The later stages are then left to run until wpFinish shows.
        Assert.True(w.WaitFor(Function() w.Find(Of Control)("Button1").Visible), "no Migrate button")
        w.Click("Button1")
        Assert.True(w.WaitForPage("wpFinish", 900), "the finish page did not show")
    End Sub

    <Fact>
    Public Sub TheAutomaticProcessRunsEveryStageToTheFinishPage()
        Dim path As String = IO.Path.Combine(Application.StartupPath, "Migration_Stat.log")
        ' from is the log's length before the run, or 0 when the log does not exist yet, so only
        ' the text this run appends is searched.
        Dim from As Long = If(IO.File.Exists(path), New IO.FileInfo(path).Length, 0)
        Dim target As String = Db.NewName("Fr6Au")
        Using w As New Wizard()
            w.StartNewMigration(target, True)
            MigrateToTheEnd(w)
        End Using
        Dim log As String = IO.File.ReadAllText(path).Substring(CInt(from))
        ' Each entry must match as written, spacing and case included, e.g. "TableName :
        ' Saleheader   FR5 Data : 2   FR6 Data : 2".
        For Each table As String In {"Companymaster", "Accountmaster", "Productmaster", "Purchaseheader   FR5 Data : 5   FR6 Data : 5", "Saleheader   FR5 Data : 2   FR6 Data : 2"}
            Assert.Contains("TableName : " & table, log)
        Next
        Assert.Contains("Migration Process End On", log)
        ' Two sales must reach the target, the same count as in the stage-by-stage fixture.
        Assert.Equal(2, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM SaleHeader")))
    End Sub

    <Fact>
    Public Sub APartialMigrationLeavesOutTransactionsOutsideTheDateRange()
        Dim target As String = Db.NewName("Fr6Pa")
        Using w As New Wizard()
            ' The first wizard only makes the target and is closed. The second names that same
            ' target, which must bring up the date range page.
            w.StartNewMigration(target)
        End Using
        Using w As New Wizard()
            w.OpenServerPage()
            w.NameTarget(target, True)
            Assert.True(w.WaitForPage("PartialMigraion"), "the date range page did not show")
            w.Run(Sub()
                      ' Here the dates are typed as text, whereas the master set test assigns
                      ' EditValue.
                      w.Find(Of DevExpress.XtraEditors.DateEdit)("dtFrom").Text = "01-Jan-2026"
                      w.Find(Of DevExpress.XtraEditors.DateEdit)("DtTo").Text = "30-Jun-2026"
                  End Sub)
            w.Click("btnNext")
            Assert.True(w.WaitForPage("wpProcess", 120), "the first stage page did not show")
            MigrateToTheEnd(w)
        End Using
        ' Purchase 201.0001 must be copied, while 205.0001 and the journal narrated 'Paid before
        ' the range' must be left out.
        Assert.Equal(1, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM PurchaseHeader WHERE SerialNumber = 201.0001")))
        Assert.Equal(0, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM PurchaseHeader WHERE SerialNumber = 205.0001")))
        Assert.Equal(0, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM TransactionMaster WHERE Narration = 'Paid before the range'")))
    End Sub

End Class

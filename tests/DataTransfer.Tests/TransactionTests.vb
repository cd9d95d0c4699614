Imports System.Xml.Linq

''' <summary>One migration of the sample run stage by stage, as a user runs it, up to Transaction Set 2.</summary>
Public Class FullMigration

    Public ReadOnly Target As String = Db.NewName("Fr6Tr")
    ''' <summary>Status and count of each row of fgFR6T and fgFR6T2, e.g. Rows("fgFR6T2", 2) = "Green 2".</summary>
    Public ReadOnly Rows As New Dictionary(Of String, String)

    Public Sub New()
        Using w As New Wizard()
            w.StartNewMigration(Target)
            w.Migrate()
            For Each page As String In {"master2", "master3", "Transaction", "Transaction2"}
                w.Click("btnNext")
                Assert.True(w.WaitForPage(page), page & " did not show")
                w.Migrate(600)
            Next
            For Each name As String In {"fgFR6T", "fgFR6T2"}
                Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = w.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(name)
                For r As Integer = 1 To 15
                    Dim row As Integer = r
                    Rows(name & " " & r) = w.RowStatus(name, r) & " " & w.Run(Function() CStr(grid(row, 1)))
                Next
            Next
        End Using
    End Sub

    Public Function Scalar(ByVal sql As String) As Object
        Return Db.Scalar(Target, sql)
    End Function

End Class

Public Class TransactionTests
    Implements IClassFixture(Of FullMigration)

    Private ReadOnly m As FullMigration

    Public Sub New(ByVal migration As FullMigration)
        m = migration
    End Sub

    ''' <summary>Posted bill: its voucher, the voucher's lines and references carry its serial number.</summary>
    Private Sub AssertPosted(ByVal header As String, ByVal serialNumber As String, ByVal lines As Integer)
        Dim voucher As Object = m.Scalar("SELECT AccountSerialNumber FROM " & header & " WHERE SerialNumber = " & serialNumber)
        Assert.NotEqual(0D, CDec(voucher))
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster WHERE SerialNumber = " & voucher)))
        Assert.Equal(lines, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionChild WHERE SerialNumber = " & voucher)))
        Assert.Equal(0D, CDec(m.Scalar("SELECT SUM(DebitAmount) - SUM(CreditAmount) FROM TransactionChild WHERE SerialNumber = " & voucher)))
    End Sub

    <Fact>
    Public Sub TransactionSet1WritesAccountsPurchasesAndSaleOrdersWithTheirPostings()
        For r As Integer = 1 To 15
            Assert.StartsWith("Green", m.Rows("fgFR6T " & r))
        Next
        Assert.Equal("Green 5", m.Rows("fgFR6T 1"))
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster WHERE Narration = 'Rent paid'")))
        Assert.Equal(2, CInt(m.Scalar("SELECT COUNT(*) FROM PurchaseOrderHeader")))
        Assert.Equal(2, CInt(m.Scalar("SELECT COUNT(*) FROM PurchaseDetail WHERE SerialNumber = 201.0001")))
        AssertPosted("PurchaseHeader", "201.0001", 3)
        Assert.Equal(#2/11/2026#, CDate(m.Scalar("SELECT DueDate FROM PurchaseHeader WHERE SerialNumber = 201.0001")))
        Assert.Equal("INV-A1", m.Scalar("SELECT RefName FROM RefMaster WHERE SerialNumber = (SELECT AccountSerialNumber FROM PurchaseHeader WHERE SerialNumber = 201.0001)"))
        AssertPosted("PurchaseReturnHeader", "301.0001", 3)
        AssertPosted("SaleOrderHeader", "401.0001", 2)
    End Sub

    <Fact>
    Public Sub TransactionSet2WritesSalesReturnsStockAndCreditNotes()
        For r As Integer = 1 To 15
            Assert.StartsWith("Green", m.Rows("fgFR6T2 " & r))
        Next
        Assert.Equal("Green 2", m.Rows("fgFR6T2 2"))
        Assert.Equal(2, CInt(m.Scalar("SELECT COUNT(*) FROM SaleHeader")))
        Assert.Equal(3, CInt(m.Scalar("SELECT COUNT(*) FROM SaleDetail")))
        Assert.Equal("City Bank", m.Scalar("SELECT BankName FROM SalePayment WHERE SerialNumber = 502.0001"))
        AssertPosted("SaleHeader", "501.0001", 3)
        Assert.Equal(0.2D, Math.Round(CDec(m.Scalar("SELECT RoundOffAmt FROM SaleHeader WHERE SerialNumber = 501.0001")), 2))
        AssertPosted("SaleReturnHeader", "601.0001", 3)
        For Each table As String In {"PhysicalStockHeader", "ProdConsHeader", "StockTransferHeader"}
            Assert.Equal(2, CInt(m.Scalar("SELECT COUNT(*) FROM " & table)))
        Next
        Assert.Equal(1, CInt(m.Scalar("SELECT COUNT(*) FROM RefMaster WHERE RefName = 'CN/1'")))
        Assert.Equal(502, CInt(m.Scalar("SELECT LastNumber FROM AutoNumber WHERE TableName = 'SaleHeader'")))
    End Sub

    <Fact>
    Public Sub APostingBatchWithoutATableIsRefusedAndWritesNothing()
        DataTransfer.Module1.HashTableAddOrUpdate(DataTransfer.HTKey.ConnectionString, "data source=localhost;initial catalog=" & m.Target & ";uid=sa;pwd=")
        Dim before As Integer = CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster"))
        Dim batch As New XElement("Sql", New XElement("Insert", New XAttribute("IDColumnName", "SerialNumber"), New XElement("Narration", "refused")))
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() DataTransfer.clsDataAccess.InsertUpdateDelete(batch, False, CType(-1, DataTransfer.MLExportImportDataType), 1, 1, 1, 1, "", "", False, False, True, 600))
        Assert.Equal("XML is missing tables", ex.Message)
        Assert.Equal(before, CInt(m.Scalar("SELECT COUNT(*) FROM TransactionMaster")))
    End Sub

    <Fact>
    Public Sub ASecondPostingOfTheSameBillsUpdatesTheirVouchers()
        Dim connection As String = "data source=localhost;initial catalog=" & m.Target & ";timeout=0;uid=sa;pwd="
        DataTransfer.Module1.MainConnectionString = connection
        DataTransfer.Module1.HashTableAddOrUpdate(DataTransfer.HTKey.ConnectionString, connection)
        Dim voucher As Object = m.Scalar("SELECT AccountSerialNumber FROM PurchaseHeader WHERE SerialNumber = 201.0001")
        Dim counts As Func(Of String) = Function() String.Join(" ", From table In {"TransactionMaster", "TransactionChild", "RefMaster"} Select m.Scalar("SELECT COUNT(*) FROM " & table))
        Dim before As String = counts()
        ' The voucher's lines are taken away: only the second posting writes them again.
        Db.Query(m.Target, "DELETE FROM TransactionChild WHERE SerialNumber = " & voucher.ToString)
        DataTransfer.Module1.TransferDataToAccount(DataTransfer.TransactionEntry.Purchase)
        Assert.Equal(before, counts())
        Assert.Equal(voucher, m.Scalar("SELECT AccountSerialNumber FROM PurchaseHeader WHERE SerialNumber = 201.0001"))
        AssertPosted("PurchaseHeader", "201.0001", 3)
    End Sub

    ''' <summary>Migrate on the first stage page, with the automatic process on: the stages follow by themselves.</summary>
    Private Shared Sub MigrateToTheEnd(ByVal w As Wizard)
        Assert.True(w.WaitFor(Function() w.Find(Of Control)("Button1").Visible), "no Migrate button")
        w.Click("Button1")
        Assert.True(w.WaitForPage("wpFinish", 900), "the finish page did not show")
    End Sub

    <Fact>
    Public Sub TheAutomaticProcessRunsEveryStageToTheFinishPage()
        Dim path As String = IO.Path.Combine(Application.StartupPath, "Migration_Stat.log")
        Dim from As Long = If(IO.File.Exists(path), New IO.FileInfo(path).Length, 0)
        Dim target As String = Db.NewName("Fr6Au")
        Using w As New Wizard()
            w.StartNewMigration(target, True)
            MigrateToTheEnd(w)
        End Using
        Dim log As String = IO.File.ReadAllText(path).Substring(CInt(from))
        For Each table As String In {"Companymaster", "Accountmaster", "Productmaster", "Purchaseheader   FR5 Data : 4   FR6 Data : 4", "Saleheader   FR5 Data : 2   FR6 Data : 2"}
            Assert.Contains("TableName : " & table, log)
        Next
        Assert.Contains("Migration Process End On", log)
        Assert.Equal(2, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM SaleHeader")))
    End Sub

    <Fact>
    Public Sub APartialMigrationLeavesOutTransactionsOutsideTheDateRange()
        Dim target As String = Db.NewName("Fr6Pa")
        Using w As New Wizard()
            w.StartNewMigration(target)
        End Using
        Using w As New Wizard()
            w.OpenServerPage()
            w.NameTarget(target, True)
            Assert.True(w.WaitForPage("PartialMigraion"), "the date range page did not show")
            w.Run(Sub()
                      w.Find(Of DevExpress.XtraEditors.DateEdit)("dtFrom").Text = "01-Jan-2026"
                      w.Find(Of DevExpress.XtraEditors.DateEdit)("DtTo").Text = "30-Jun-2026"
                  End Sub)
            w.Click("btnNext")
            Assert.True(w.WaitForPage("wpProcess", 120), "the first stage page did not show")
            MigrateToTheEnd(w)
        End Using
        Assert.Equal(1, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM PurchaseHeader WHERE SerialNumber = 201.0001")))
        Assert.Equal(0, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM PurchaseHeader WHERE SerialNumber = 205.0001")))
        Assert.Equal(0, CInt(Db.Scalar(target, "SELECT COUNT(*) FROM TransactionMaster WHERE Narration = 'Paid before the range'")))
    End Sub

End Class

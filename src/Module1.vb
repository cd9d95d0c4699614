' Holds the shared state and numeric code tables for moving transaction data, and posts purchase,
' purchase return, sale, sale return and sale order bills into accounting vouchers.
' TransferDataToAccount reads the bills together with their tax and payment breakdowns. For each
' bill it builds an XML batch in the module-level xElement, using InsertIntoAccountChild and
' InsertIntoRef, which fill listColumnNameValue before each clsXmlUtility call, and then sends the
' batch with clsDataAccess.InsertUpdateDelete. Per-voucher option settings travel as XML in
' GLOBAL_HashTable under HTKey.VoucherOption and are read with GetOptionData. The lookup helpers
' use the connection string stored under HTKey.ConnectionString, while the transfer's own reads
' use MainConnectionString.
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports System.Reflection.MethodBase
Imports System.Runtime.InteropServices
Imports DataTransfer.ColumnName


Public Module Module1
    ''' <summary>
    ''' The three version strings are separate constants with the same value, and each is compiled
    ''' into its callers, so changing one leaves the others as they were; they are edited together.
    ''' </summary>
    Public Const ProductVersion As String = "1.0.0.60"
    Public Const AssemblyVersion As String = "1.0.0.60"
    Public Const FileVersion As String = "1.0.0.60"
    ''' <summary>
    ''' Pending XML operations for the bill being posted. clsXmlUtility.AddXmlForInsert,
    ''' AddXmlForUpdate and AddXmlForDelete receive it in the calls below. TransferDataToAccount
    ''' sends it after each bill, or sets it to Nothing when the bill produced no account lines.
    ''' </summary>
    Public xElement As XElement
    ''' <summary>
    ''' Connection string for every read that TransferDataToAccount runs itself. ReturnIDDesc, which
    ''' the sale transfer calls for tips, reads the connection string stored under
    ''' HTKey.ConnectionString instead, so both must hold a value before sales with tips are
    ''' transferred.
    ''' </summary>
    Public MainConnectionString As String
    Public Const POSExeVersion As Double = 1.0001
    ''' <summary>
    ''' Shared list of column and value pairs. Each writer in this module appends the columns for
    ''' one table row here just before passing the list to a clsXmlUtility call, so the order of
    ''' appends and calls decides which row a column belongs to.
    ''' </summary>
    Public listColumnNameValue As New List(Of ColumnNameValue)
    ''' <summary>
    ''' Settings shared by the whole process, keyed by HTKey members and written through
    ''' HashTableAddOrUpdate. Reading a key that was never written returns Nothing.
    ''' </summary>
    Public GLOBAL_HashTable As New Hashtable
    Public SaveTransferData As Integer = 0
    Public list As New List(Of SqlParameter)
    Public m_FR6Data As String = ""
    ''' <summary>
    ''' Compared against the Migration enum; the starting value 1 does not equal Migration.No.
    ''' </summary>
    Public MigrationMode As Integer = 1
    Public GblDateRange As String = ""
    Public isCheckAccountAtPartialMigration As Object = False
    Public CurrentLocationID As Integer = 1

    ''' <summary>
    ''' Keys for GLOBAL_HashTable. Numbering starts at 1 and rises by one per member up to
    ''' SelectCustomerOnStart, which is pinned to 103. Adding a member before that point shifts the
    ''' keys between it and 103, and adding one after it shifts every later key.
    ''' </summary>
    Public Enum HTKey
        DateUserDisplay = 1
        DateResult
        DateUserInput
        DateCurrent
        DateBookBegin
        FinancialYear
        DateFrom
        DateTo
        DateRptFrom
        DateRptTo
        DateRFrom
        DateRTo
        TimeRFrom
        TimeRTo
        DateExpFrom
        DateExpTo
        TimeUserInput
        ListSelect
        ListFrom
        ListWhere
        ListOrderBy
        CompanyName
        UserName
        UserID
        ComputerName
        ComputerID
        SessionID
        LastVoucher
        LastSerial
        LastDate
        MLCurrentLocation
        MLDefaultLocation
        MLLocationCode
        WarehouseID
        DBVersion
        LedCash
        LedDueFromCustomer
        LedSale
        LedPurchase
        LedPrepaidCard
        LedSaleReturn
        LedPurchaseReturn
        LedDiscountRecd
        LedComplimentarySale
        LedCreditCardReceivable
        LedDiscountAllowed
        LedCreditNoteIssue
        LedOpeningStock
        AppName
        DateDefaultCentury
        MLModifyLocation
        ConnectionString
        LastTransactionDate
        DatabaseName
        ServerName
        MLCurrentLocationName
        IMUserId
        IMUserPass
        LinkEmailid
        LinkEmailPass
        LinkIncomingServer
        LinkIncomingPort
        LinkOutgoingServer
        linkOutgoingPort
        LinkAuthentication
        MethodOfLink
        ServerLocation
        FTPUser
        FTPPass
        FTPHost
        FTPPort
        FTPAuthentication
        ExportPath
        ImportPath
        LinkUseSSL
        IsServer
        SystemName
        MLIsLinkActive
        GlobalOption
        DigitAfterDecimalRateAndAmount
        DigitAfterDecimalQty
        DigitAfterDecimalPercent
        AllowNegativeStock
        ReceiptVoucherOption
        ContraVoucherOption
        JournalVoucherOption
        PaymentVoucherOption
        PhysicalStockVoucher
        ProductionConsumptionVoucherOption
        PurchaseVoucherOption
        PurchaseReturnVoucherOption
        SaleVoucherOption
        SaleReturnVoucherOption
        StockTransferVoucherOption
        OpeningStockVoucherOption
        SaleOrderVoucherOption
        PurchaseOrderVoucherOption
        AllowNumericProductID
        AllowModificationAtOtherLocation
        POSPrintOption
        WindowsPrintOption
        ''' <summary>
        ''' Pinned to 103, so VoucherOption after it is 104 and UserFullName is 105; the transfer
        ''' stores each bill's option XML under VoucherOption.
        ''' </summary>
        SelectCustomerOnStart = 103
        VoucherOption
        UserFullName
        HoldTransactionName
        ServerDate
        DefaultScreen
        LoginMode
        StationID
        MainDateFormatID
        MainDateFormat
        MainDateSeperaterID
        MainDateSeperater
        MainDateInputFormat
        MainDateBillFormat
        MainDateDisplayFormat
        MainDateSqlFormat
        MainDateShortFormat
        MainTimeFormatId
        MaintimeFormat
        MainTimeDisplayFormat
        MainTimeInputFormat
        TimeUserDisplay
        DBAuthMode
        DBUserName
        DBPassWord
        BackUpPath
        BackupQuery
        MLReportLocation
        MLReportWarehouse
        MLReportLocationName
        MLReportWarehouseName
        StockReportOption
        AccLedger
        AccJournal
        AccTrialBalance
        AccDayBook
        PriceListID
    End Enum

    ''' <summary>
    ''' Numeric codes stored in option data. A member without an explicit value follows the one
    ''' before it, so False is 0, True 1, Yearly 17, Monthly 18, Daily 19, Yes 57, No 58 and Ask 59.
    ''' The transfer treats an option as switched on when its stored text parses to 57 or 1.
    ''' </summary>
    Enum OptionResult
        [False]
        [True]
        Yearly = 17
        Monthly
        Daily
        Yes = 57
        No
        Ask
        POS
        Windows
        Product
        Customer
        Max
        Min
        Both
        Standard
        Higher
        Lower
        ''' <summary>
        ''' Purchase = 72 leaves 70 and 71 unassigned after Lower (69). The run from Purchase ends
        ''' at Brand with 81.
        ''' </summary>
        Purchase = 72
        Production
        StockTransfer
        ComputerStock
        SalesReturn
        None
        Department
        Group
        SubGroup
        Brand
        ''' <summary>
        ''' Warn restarts the count at 96, and the run continues through Option, which gets 122.
        ''' </summary>
        Warn = 96
        [Stop]
        ScanPOS
        TableMode
        QuickMode
        HomeDelivery
        Summary
        Detail
        Sale
        Column
        FRCode
        UPCEAN
        UserDefinedCode
        Horizontal
        Vertical
        Alphabetically
        BinLocation
        Zero
        One
        Two
        Three
        Normal
        Blink
        Reverse
        Blink_Reverse
        Location
        [Option]
        ''' <summary>
        ''' [Single] = 135 restarts the count, so no member of this enum has a value from 123 to
        ''' 134. [Double] is 136 and CreditEntryOnly reaches 147.
        ''' </summary>
        [Single] = 135
        [Double]
        ActualRate
        AverageRate
        LastRate
        CostPrice
        SalePrice
        MRP
        StockStatement
        StockAnalysis
        AllVoucher
        DebitEntryOnly
        CreditEntryOnly
        ''' <summary>
        ''' [Default] = 151 leaves 148 to 150 unassigned. The Matrix members run from 152 to 157.
        ''' </summary>
        [Default] = 151
        MatrixList1
        MatrixList2
        MatrixList3
        MatrixField1
        MatrixField2
        MatrixField3
    End Enum

    ''' <summary>
    ''' Values of OptionChild.OptionTypeID. Each explicit value restarts the count, so adding a
    ''' member shifts only the members up to the next explicit value. The transfer queries use
    ''' SalesOption (77), PurchaseOption (79), PurchaseReturnOption (80), SalesReturnOption (128)
    ''' and SaleOrderOption (139).
    ''' </summary>
    Enum OptionType
        VoucherOption = 1
        LocationOption
        UserOption
        PrintOption
        ''' <summary>
        ''' Jumps from PrintOption, which is 4, to 76, so SalesOption is 77, PurchaseOption 79 and
        ''' JournalVoucherOption 106.
        ''' </summary>
        UserOptionReport = 76
        SalesOption
        PrepaidOption
        PurchaseOption
        PurchaseReturnOption
        PhysicalStockOption
        CRMOption
        GlobalOption
        PrintOptionPOS
        PrintOptionWindows
        StockReportOption
        ReceiptVoucherOption
        PaymentVoucherOption
        ReportOption
        ContraVoucherOption
        AccLedgerOption
        AccCashBookOption
        AccBankBookOption
        AccTrialBalanceOption
        AccProfitLossOption
        AccBalanceSheetOption
        AccCashTrialOption
        AccConfirmationOption
        AccDayBookOption
        AccGroupLedgerOption
        AccJournalOption
        AccCostCenterOption
        AccPaymentDueListOption
        AccMoneyReceiptOption
        AccPaymentLetterOption
        JournalVoucherOption
        ''' <summary>
        ''' Restarts at 124, so SalesReturnOption is 128 and SaleOrderOption is 139. Inserting a
        ''' member between here and the end moves those values.
        ''' </summary>
        PrintOptionPurchase = 124
        PrintOptionProduction
        PrintOptionOpeningStock
        PrintOptionPurchaseOrder
        SalesReturnOption
        PrintOptionWindowsSR
        PrintOptionPOSSR
        AccOpeningBalance
        PrintOptionPurchaseReturn
        PrintOptionReceiptVoucher
        PrintOptionPaymentVoucher
        PrintOptionContraVoucher
        PrintOptionJournalVoucher
        OpeningStockEntry
        PurchaseOrderOption
        SaleOrderOption
        StockTransferOption
        PrintOptionSaleOrder
        PrintOptionStockTransfer
        PrintOptionPhysicalStock
        ProductionConsumptionOption
    End Enum

    ''' <summary>
    ''' Each value is the number GetOptionData looks for in an option element's name from the sixth
    ''' character on, so these values must match the stored XML exactly. Every member has an
    ''' explicit value, so their order here does not matter.
    ''' </summary>
    Enum OptionID
        DefaultAccountID = 2
        DefaultWarehouseID = 105
        RoundingLimit = 144
        Menu3ID = 173
        MOP = 228
        EffectiveTime3 = 331
        TIPMOP = 394
        TIPAccountID = 395
        AskBeforeSavingTransaction = 441
        PrintingType = 443
        AutoPrintTransaction = 445
        AutoPreviewTransaction = 447
        SalesOperationType = 452
        CreditSaleLimit = 454
        NoOfPerson = 456
        GeneratePointIfDiscountGiven = 458
        SelectCustomerAtPOS = 462
        AllowNegativeStock = 464
        PrintCoupon = 466
        Menu1ID = 468
        Menu2ID = 470
        PrintKOT = 472
        EffectiveTime1 = 474
        EffectiveTime2 = 475
        AuotFillLastPrice = 476
        AutoFillLastMatrix = 478
        SalePriceRO = 480
        TableSectionID = 482
        PrintSeparator = 484
        SupplierSpecificPR = 486
        ComparePhysicalStockWith = 488
        PhysicalStockInputCategory = 490
        CardDeposit = 492
        CardValidity = 493
        DefaultPriceList = 508
        MiniStatementFormat = 559
        PrintOnRefund = 561
        NumericProductID = 574
        MethodOfCommunication = 576
        AllowModificationAtOtherLocation = 578
        ConsolidateSaleVchToAccount = 580
        DigitAfterDecimalQty = 586
        SkipTender = 601
        DisplayStockCol = 603
        DisplayStockTypeCol = 605
        DisplayWarehousecol = 607
        DisplaySalesPersonCol = 609
        DisplayMRPCol = 611
        DisplayAutoDiscCol = 613
        DisplayManualdiscCol = 615
        DisplayFinalDiscCol = 617
        DisplayTaxNameCol = 619
        DisplayTaxPercCol = 621
        DisplayTaxAmtCol = 623
        ActivatePrepaid = 625
        AutoRoundOff = 627
        AutoPrintBarcode = 629
        Header1 = 656
        Header2 = 657
        Header = 648
        DocumentTitle = 649
        Footer = 650
        FormatFiles = 651
        PrintMultipleFormatAsk = 652
        NoOfCopy = 654
        PrintLogoFileName = 655
        Footer1 = 658
        Footer2 = 659
        PrintMemoTime = 660
        PrintDescription1Line = 662
        PrintItemCode = 664
        PrintItemCodeType = 666
        PrintItemizedDiscount = 668
        PrintItemizedTax = 670
        PrintItemRemarks = 672
        PrintMatrixDetail = 674
        PrintSalesPerson = 676
        PrintSubtotal = 678
        PrintExchangeTotal = 680
        PrintTenderAndReturnAmount = 682
        PrintMOPDetail = 684
        PrintNetSavingOnBill = 686
        PrintTaxAnalysis = 688
        PrintAmountInWord = 690
        PrintGatePass = 692
        PrintEarnedPoint = 694
        PrintTotalPoint = 696
        PrintCustomerName = 698
        PrintCardID = 700
        PrintCustomerAddress = 702
        PrintDeliverydetails = 704
        PrintOrderOfItem = 706
        PrintDecimalPlaceQty = 708
        PrintMemoIDBarcode = 710
        PrintTableNumber = 712
        PrintKOTNumberOnBill = 714
        PrintKOTHeading = 716
        PrintSeparatorOnKOT = 717
        PrintGroupingOn = 719
        PrintSeparatorOnGrouping = 721
        PrintDateTimeOnKOT = 723
        PrintMemoIDOnKOT = 725
        PrintCounterDetailOnCoupon = 727
        NoOfCols = 729
        NoOfLinesAfterPrint = 730
        CutPaperAfterPrint = 731
        OpenDrawer = 733
        PrintLogo = 735
        DisplayMode = 737
        BlinkRate = 739
        NoOfLines = 740
        TotalCharacter = 741
        DecimalInRate = 742
        PrintNumberOfCustomer = 744
        PrintMultipleFormat = 752
        BarcodeHeader = 763
        BarcodeLogoFile = 764
        BarcodeFormatFile = 765
        BarcodeNoOfCopy = 766
        PrintHeaderOption = 783
        AutoFillOrderDetail = 798
        OtherDiscountAccount = 800
        OtherChargesAccount = 802
        RoundOffAccount = 804
        SeparateEntryforOtherDiscAndChgs = 806
        DisplayPurchaseRateColumn = 810
        DisplaySaleRateColumn = 812
        DisplayMRPValueColum = 814
        DisplayPurchaseValueColumn = 816
        DisplaySaleValueColumn = 818
        StockValuationMethod = 852
        StockValuationRate = 854
        StockReportType = 856
        EntryWiseBalance = 859
        IncludeOpeningBalance = 861
        MethodOfBalancing = 863
        PrintVoucherNo = 865
        FilterVoucher = 867
        BillWiseDetails = 869
        ShowCostCenter = 871
        ShowNarration = 873
        ScanField = 888
    End Enum

    ''' <summary>
    ''' Written to RefMaster.RefType by InsertIntoRef. Advance is 44, AgainstRef 45, NewRef 46 and
    ''' OnAccount 47.
    ''' </summary>
    Enum RefType
        Advance = 44
        AgainstRef
        NewRef
        OnAccount
    End Enum

    ''' <summary>
    ''' Chooses the kind of bill TransferDataToAccount posts. Only Purchase (1), PurchaseReturn (2),
    ''' Sale (3), SaleReturn (4) and SaleOrder (7) have a case there; for the other members no query
    ''' is chosen.
    ''' </summary>
    Public Enum TransactionEntry
        Purchase = 1
        PurchaseReturn
        Sale
        SaleReturn
        OpeningStock
        PurchaseOrder
        SaleOrder
        StockTransfer
        PhysicalStock
        ProductionConsumption
    End Enum

    ''' <summary>
    ''' Values of VoucherMaster.VoucherTypeID. The option queries in the transfer use Purchase (10),
    ''' PurchaseReturn (11), SaleOrder (12), Sale (13) and SaleReturn (14). The members are in a
    ''' different order from TransactionEntry, so a value of one enum does not stand for the same
    ''' kind in the other.
    ''' </summary>
    Public Enum VoucherType
        Contra = 1
        CreditNote
        DebitNote
        Journal
        Receipt
        Payment
        PhysicalStock
        ProductionConsumption
        PurchaseOrder
        Purchase
        PurchaseReturn
        SaleOrder
        Sale
        SaleReturn
        StockTransfer
        InventoryOpeningStock
        AccountOpening
    End Enum

    ''' <summary>
    ''' Has no explicit values, so each member's number is its position, starting at 0.
    ''' TransferDataToAccount passes CType(-1, ...) to InsertUpdateDelete, a value that matches none
    ''' of these members.
    ''' </summary>
    Enum MLExportImportDataType
        Contra
        CreditNote
        DebitNote
        Journal
        Payment
        Receipt
        PhysicalStock
        ProductionConsumption
        Purchase
        PurchaseReturn
        Sale
        SaleReturn
        StockTransfer
        OpeningStock
        SaleOrder
        PurchaseOrder
        InventoryMaster
        AccountMaster
        CustomerMaster
        AccountOpening
        SaleRestaurant
        ProductMaster
        ProductStoreData
        StockJournal
        AccountReceive
        AccountPayment
        AccountJournal
        AccountContra
        AccountDebitCreditNote
        PurchaseInvoice
        SaleInvoice
        MaterialRequest
        MaterialIssue
    End Enum

    ''' <summary>
    ''' Values of MigrationMode: No for an existing target database, whose master data is kept.
    ''' </summary>
    Enum Migration
        No = 0
    End Enum

    ''' <summary>
    ''' Values of ModeOfPayment.MOPTypeID, which decide how each payment row of a sale is posted:
    ''' Cash 1, CreditSale 2, CreditCard 3, Due 4, CRMPointRedeem 5, SalesOrderAdjust 6,
    ''' CreditNoteIssued 7, Prepaid 8, CreditNoteAdjusted 9. Due has no case in the transfer and
    ''' falls to Case Else.
    ''' </summary>
    Enum MopType
        Cash = 1
        CreditSale
        CreditCard
        [Due]
        CRMPointRedeem
        SalesOrderAdjust
        CreditNoteIssued
        Prepaid
        CreditNoteAdjusted
    End Enum

    ''' <summary>
    ''' Account ID used for tip lines when the voucher option TIPAccountID is empty or not numeric,
    ''' since Val turns either into 0.
    ''' </summary>
    Public Const Const_TIPAccount As Integer = 10

    ''' <summary>
    ''' Hashtable.Add throws when the key already exists, so the ContainsKey check turns a repeated
    ''' write into an overwrite. TransferDataToAccount relies on this to replace HTKey.VoucherOption
    ''' for every bill.
    ''' </summary>
    Public Sub HashTableAddOrUpdate(ByVal Key As Object, ByVal Value As Object)
        If GLOBAL_HashTable.ContainsKey(Key) Then
            GLOBAL_HashTable.Item(Key) = Value
        Else
            GLOBAL_HashTable.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Posts every stored bill of one kind into TransactionMaster, TransactionChild and RefMaster
    ''' as debit and credit lines. It first loads the voucher options and, for sale kinds, each
    ''' bill's payment breakdown. It then loads one row per bill and tax account, ordered by
    ''' SerialNumber. Each pass of the outer loop handles one bill, uses up all of that bill's rows,
    ''' builds the XML batch and sends it. A bill whose AccountSerialNumber is 0 gets a new voucher;
    ''' any other bill has its voucher updated and its lines rebuilt.
    ''' </summary>
    Public Sub TransferDataToAccount(ByVal iTransactionEntry As TransactionEntry)
        Try
            Dim AccountMasterDataSet As New DataSet
            Dim VoucherOptionDataSet As New DataSet
            Dim SalePaymentDataSet As New DataSet
            Dim TableRows() As DataRow = Nothing
            Dim SalePaymentRows() As DataRow = Nothing
            Dim iOptionResult As Integer = 0
            Dim dOtherDiscAmt As Double = 0
            Dim dOtherChargesAmt As Double = 0
            Dim dAmount As Double = 0
            Dim dblBillSerialNumber As Double = 0
            Dim dblAmount As Double = 0
            Dim dblDrAmt As Double = 0
            Dim dblCrAmt As Double = 0
            ' Side code for a posted line. Throughout this method 43 goes with a debit amount and
            ' 42 with a credit amount, so the two amount variables are always derived from it.
            Dim iToBy As Integer = 0
            Dim iAccountID As Integer = 0
            Dim iContraID As Integer = 0
            Dim iLedgerID As Integer = 0
            Dim iCreateLocationID As Integer = 1
            Dim iLocationID As Integer = 1
            Dim iModifyLocationID As Integer = 1
            Dim iRowNumber As Integer = 0
            Dim dblRoundOffAmt As Double = 0
            Dim strAccountSerialNumber As String
            Dim strHeaderTable As String = ""
            Dim strsql As String = ""
            ' Counts the bills in this call so each one gets its own key name,
            ' AccountSerialNumber0, AccountSerialNumber1 and so on. Its lines and header update
            ' are linked to its new TransactionMaster row through that name.
            Dim iBillCounter As Integer = 0
            Dim where As String = ""
            ' Set once a bill has produced account lines; a bill without them has its batch
            ' dropped instead of sent.
            Dim bAccountChild As Boolean = False

            Select Case iTransactionEntry
                Case TransactionEntry.Purchase
                    strHeaderTable = "PurchaseHeader"
                    ' Maps each purchase voucher to its option XML. The rows are matched to each
                    ' bill by VoucherID further down.
                    strsql = "SELECT V.VoucherID, O.OptionData FROM VoucherMaster AS V INNER JOIN OptionChild AS O ON O.OptionID = V.VoucherOptionID WHERE O.OptionTypeID = " & OptionType.PurchaseOption & " AND V.VoucherTypeID = " & VoucherType.Purchase
                    VoucherOptionDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)
                    ' Derived table D lists the four tax slots of the detail lines separately,
                    ' sums each slot per bill, then sums again per tax account, so a bill yields
                    ' one row per tax account. For example, TaxID1 = 5 with 10 and TaxID2 = 5 with
                    ' 4 give one row with TaxAccount 5 and TaxAmt 14. A bill without tax still
                    ' yields one row through the LEFT JOIN, with both set to 0. Ordering by
                    ' SerialNumber keeps each bill's rows next to each other.
                    strsql = "SELECT H.VoucherDate, H.VchIDPrefix, H.VchIDYMD, H.VchNumber, H.VoucherID, H.Narration, H.CreateLocationID, H.LocationID, H.ModifyLocationID, H.AccountSerialNumber, 0 AS OtherDiscount, 0 AS OtherCharges, 0 AS RoundOffAmt, H.PurchaseAccountID AS Ledger, H.AccountID, H.BillAmount, H.SupplierRef, H.Narration, UserID, TaxTotal, ISNULL(D.TaxAccount, 0) AS TaxAccount, ISNULL(D.TaxAmt, 0) AS TaxAmt, H.SerialNumber " & _
                               "FROM PurchaseHeader AS H LEFT JOIN " & _
                               "(SELECT TaxAccount, SUM(TaxAmt) AS TaxAmt, SerialNumber FROM " & _
                               "(SELECT TaxID1 AS TaxAccount, SUM(TaxAmount1) AS TaxAmt, SerialNumber FROM PurchaseDetail WHERE TaxID1 > 0 GROUP BY TaxID1, SerialNumber HAVING SUM(TaxAmount1) <> 0 UNION ALL " & _
                               "SELECT TaxID2 AS TaxAccount, SUM(TaxAmount2) AS TaxAmt, SerialNumber FROM PurchaseDetail WHERE TaxID2 > 0 GROUP BY TaxID2, SerialNumber HAVING SUM(TaxAmount2) <> 0 UNION ALL " & _
                               "SELECT TaxID3 AS TaxAccount, SUM(TaxAmount3) AS TaxAmt, SerialNumber FROM PurchaseDetail WHERE TaxID3 > 0 GROUP BY TaxID3, SerialNumber HAVING SUM(TaxAmount3) <> 0 UNION ALL " & _
                               "SELECT TaxID4 AS TaxAccount, SUM(TaxAmount4) AS TaxAmt, SerialNumber FROM PurchaseDetail WHERE TaxID4 > 0 GROUP BY TaxID4, SerialNumber HAVING SUM(TaxAmount4) <> 0 ) AS X GROUP BY TaxAccount, SerialNumber) AS D ON D.SerialNumber = H.SerialNumber " & _
                               "WHERE H.IsOpening = 0 AND H.BillAmount<>0 ORDER BY H.SerialNumber"

                Case TransactionEntry.PurchaseReturn
                    strHeaderTable = "PurchaseReturnHeader"
                    strsql = "SELECT V.VoucherID, O.OptionData FROM VoucherMaster AS V INNER JOIN OptionChild AS O ON O.OptionID = V.VoucherOptionID WHERE O.OptionTypeID = " & OptionType.PurchaseReturnOption & " AND V.VoucherTypeID = " & VoucherType.PurchaseReturn
                    VoucherOptionDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)
                    ' Same shape as the purchase query, over the return tables, but without the
                    ' IsOpening filter. OtherDiscount, OtherCharges and RoundOffAmt are selected
                    ' as constant 0 in every query here, so any amounts read from them below are
                    ' 0.
                    strsql = "SELECT H.VoucherDate, H.VchIDPrefix, H.VchIDYMD, H.VchNumber, H.VoucherID, H.Narration, H.CreateLocationID, H.LocationID, H.ModifyLocationID, H.AccountSerialNumber, 0 AS OtherDiscount, 0 AS OtherCharges, 0 AS RoundOffAmt, H.PurchaseAccountID AS Ledger, H.AccountID, H.BillAmount, H.SupplierRef, H.Narration, UserID, TaxTotal, ISNULL(D.TaxAccount, 0) AS TaxAccount, ISNULL(D.TaxAmt, 0) AS TaxAmt, H.SerialNumber " & _
                               "FROM PurchaseReturnHeader AS H LEFT JOIN " & _
                               "(SELECT TaxAccount, SUM(TaxAmt) AS TaxAmt, SerialNumber FROM " & _
                               "(SELECT TaxID1 AS TaxAccount, SUM(TaxAmount1) AS TaxAmt, SerialNumber FROM PurchaseReturnDetail WHERE TaxID1 > 0 GROUP BY TaxID1, SerialNumber HAVING SUM(TaxAmount1) <> 0 UNION ALL " & _
                               "SELECT TaxID2 AS TaxAccount, SUM(TaxAmount2) AS TaxAmt, SerialNumber FROM PurchaseReturnDetail WHERE TaxID2 > 0 GROUP BY TaxID2, SerialNumber HAVING SUM(TaxAmount2) <> 0 UNION ALL " & _
                               "SELECT TaxID3 AS TaxAccount, SUM(TaxAmount3) AS TaxAmt, SerialNumber FROM PurchaseReturnDetail WHERE TaxID3 > 0 GROUP BY TaxID3, SerialNumber HAVING SUM(TaxAmount3) <> 0 UNION ALL " & _
                               "SELECT TaxID4 AS TaxAccount, SUM(TaxAmount4) AS TaxAmt, SerialNumber FROM PurchaseReturnDetail WHERE TaxID4 > 0 GROUP BY TaxID4, SerialNumber HAVING SUM(TaxAmount4) <> 0 ) AS X GROUP BY TaxAccount, SerialNumber) AS D ON D.SerialNumber = H.SerialNumber  where H.BillAmount<>0 ORDER BY H.SerialNumber"

                Case TransactionEntry.Sale
                    strHeaderTable = "SaleHeader"
                    strsql = "SELECT V.VoucherID, O.OptionData FROM VoucherMaster AS V INNER JOIN OptionChild AS O ON O.OptionID = V.VoucherOptionID WHERE O.OptionTypeID = " & OptionType.SalesOption & " AND V.VoucherTypeID = " & VoucherType.Sale
                    VoucherOptionDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)

                    ' One row per bill, payment account, payment type and reference name, with
                    ' returned amounts netted off and rows whose net is zero dropped. The LEFT
                    ' JOIN keeps payments whose MOPID has no ModeOfPayment row; for those,
                    ' AccountID and MOPTypeID come back null.
                    strsql = "SELECT M.AccountID, M.MOPTypeID, SUM(P.Amount - P.ReturnAmount) AS Amount, P.RefName, P.SerialNumber " & _
                             "FROM (SaleHeader AS H INNER JOIN SalePayment AS P ON P.SerialNumber = H.SerialNumber) LEFT JOIN ModeOfPayment AS M ON P.MOPID = M.MOPID " & _
                             "WHERE P.Amount - P.ReturnAmount <> 0  " & _
                             "GROUP BY M.AccountID, M.MOPTypeID, P.RefName, P.SerialNumber "
                    SalePaymentDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)

                    ' The INNER JOIN to CustomerMaster leaves out bills whose customer row is
                    ' missing. Subquery P sums the payments flagged IsTIP per bill and takes the
                    ' highest MOPID among them as the tip's payment mode; a bill without tips gets
                    ' TIPAmount 0 and TIPMOP 1. C.AccountID is the customer's account, which
                    ' credit sales post to.
                    strsql = "SELECT H.VoucherDate, H.VchIDPrefix, H.VchIDYMD, H.VchNumber, H.VoucherID, H.Narration, H.CreateLocationID, H.LocationId, H.ModifyLocationId, H.AccountSerialNumber, 0 AS OtherDiscount, 0 AS OtherCharges, 0 AS RoundOffAmt, H.SaleAccountID AS Ledger, H.CustomerID, " & _
                             "H.BillReference, H.BillAmount, H.Narration, UserID, TaxTotal, ISNULL(D.TaxAccount, 0) AS TaxAccount, ISNULL(D.TaxAmt, 0) AS TaxAmt, C.AccountID, ISNULL(P.TIPAmount, 0) AS TIPAmount, ISNULL(P.TIPMOP, 1) AS TIPMOP, H.SerialNumber " & _
                             "FROM ((SaleHeader AS H INNER JOIN CustomerMaster AS C ON C.CustomerID = H.CustomerID) LEFT JOIN " & _
                             "(SELECT TaxAccount, SUM(TaxAmt) AS TaxAmt, SerialNumber FROM " & _
                             "(SELECT TaxID1 AS TaxAccount, SUM(TaxAmount1) AS TaxAmt, SerialNumber FROM SaleDetail WHERE TaxID1 > 0 GROUP BY TaxID1, SerialNumber HAVING SUM(TaxAmount1) <> 0 UNION ALL " & _
                             "SELECT TaxID2 AS TaxAccount, SUM(TaxAmount2) AS TaxAmt, SerialNumber FROM SaleDetail WHERE TaxID2 > 0 GROUP BY TaxID2, SerialNumber HAVING SUM(TaxAmount2) <> 0 UNION ALL " & _
                             "SELECT TaxID3 AS TaxAccount, SUM(TaxAmount3) AS TaxAmt, SerialNumber FROM SaleDetail WHERE TaxID3 > 0 GROUP BY TaxID3, SerialNumber HAVING SUM(TaxAmount3) <> 0 UNION ALL " & _
                             "SELECT TaxID4 AS TaxAccount, SUM(TaxAmount4) AS TaxAmt, SerialNumber FROM SaleDetail WHERE TaxID4 > 0 GROUP BY TaxID4, SerialNumber HAVING SUM(TaxAmount4) <> 0) AS X GROUP BY TaxAccount, SerialNumber) AS D ON D.SerialNumber = H.SerialNumber) LEFT JOIN " & _
                             "(SELECT SUM(Amount - ReturnAmount) AS TIPAmount, MAX(MOPID) AS TIPMOP, SerialNumber FROM SalePayment WHERE IsTIP = 1 GROUP BY SerialNumber) AS P ON P.SerialNumber = H.SerialNumber " & _
                             " where H.BillAmount<>0 ORDER BY H.SerialNumber"

                Case TransactionEntry.SaleReturn
                    strHeaderTable = "SaleReturnHeader"
                    strsql = "SELECT V.VoucherID, O.OptionData FROM VoucherMaster AS V INNER JOIN OptionChild AS O ON O.OptionID = V.VoucherOptionID WHERE O.OptionTypeID = " & OptionType.SalesReturnOption & " AND V.VoucherTypeID = " & VoucherType.SaleReturn
                    VoucherOptionDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)

                    strsql = "SELECT M.AccountID, M.MOPTypeID, SUM(P.Amount - P.ReturnAmount) AS Amount, P.RefName, P.SerialNumber " & _
                             "FROM (SaleReturnHeader AS H INNER JOIN SaleReturnPayment AS P ON P.SerialNumber = H.SerialNumber) LEFT JOIN ModeOfPayment AS M ON P.MOPID = M.MOPID " & _
                             "WHERE P.Amount - P.ReturnAmount <> 0  " & _
                             "GROUP BY M.AccountID, M.MOPTypeID, P.RefName, P.SerialNumber "
                    SalePaymentDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)

                    ' Mirror of the sale query over the return tables, including the tip subquery
                    ' over SaleReturnPayment.
                    strsql = "SELECT H.VoucherDate, H.VchIDPrefix, H.VchIDYMD, H.VchNumber, H.VoucherID, H.Narration, H.CreateLocationID, H.LocationId, H.ModifyLocationId, H.AccountSerialNumber, 0 AS OtherDiscount, 0 AS OtherCharges, 0 AS RoundOffAmt, H.SaleAccountID AS Ledger, H.CustomerID, " & _
                             "H.BillReference, H.BillAmount, H.Narration, UserID, TaxTotal, ISNULL(D.TaxAccount, 0) AS TaxAccount, ISNULL(D.TaxAmt, 0) AS TaxAmt, C.AccountID, ISNULL(P.TIPAmount, 0) AS TIPAmount, ISNULL(P.TIPMOP, 1) AS TIPMOP, H.SerialNumber " & _
                             "FROM ((SaleReturnHeader AS H INNER JOIN CustomerMaster AS C ON C.CustomerID = H.CustomerID) LEFT JOIN " & _
                             "(SELECT TaxAccount, SUM(TaxAmt) AS TaxAmt, SerialNumber FROM " & _
                             "(SELECT TaxID1 AS TaxAccount, SUM(TaxAmount1) AS TaxAmt, SerialNumber FROM SaleReturnDetail WHERE TaxID1 > 0 GROUP BY TaxID1, SerialNumber HAVING SUM(TaxAmount1) <> 0 UNION ALL " & _
                             "SELECT TaxID2 AS TaxAccount, SUM(TaxAmount2) AS TaxAmt, SerialNumber FROM SaleReturnDetail WHERE TaxID2 > 0 GROUP BY TaxID2, SerialNumber HAVING SUM(TaxAmount2) <> 0 UNION ALL " & _
                             "SELECT TaxID3 AS TaxAccount, SUM(TaxAmount3) AS TaxAmt, SerialNumber FROM SaleReturnDetail WHERE TaxID3 > 0 GROUP BY TaxID3, SerialNumber HAVING SUM(TaxAmount3) <> 0 UNION ALL " & _
                             "SELECT TaxID4 AS TaxAccount, SUM(TaxAmount4) AS TaxAmt, SerialNumber FROM SaleReturnDetail WHERE TaxID4 > 0 GROUP BY TaxID4, SerialNumber HAVING SUM(TaxAmount4) <> 0 ) AS X GROUP BY TaxAccount, SerialNumber) AS D ON D.SerialNumber = H.SerialNumber) LEFT JOIN " & _
                             "(SELECT SUM(Amount - ReturnAmount) AS TIPAmount, MAX(MOPID) AS TIPMOP, SerialNumber FROM SaleReturnPayment WHERE IsTIP = 1 GROUP BY SerialNumber) AS P ON P.SerialNumber = H.SerialNumber where H.BillAmount<>0 ORDER BY H.SerialNumber"

                Case TransactionEntry.SaleOrder
                    strHeaderTable = "SaleOrderHeader"
                    strsql = "SELECT V.VoucherID, O.OptionData FROM VoucherMaster AS V INNER JOIN OptionChild AS O ON O.OptionID = V.VoucherOptionID WHERE O.OptionTypeID = " & OptionType.SaleOrderOption & " AND V.VoucherTypeID = " & VoucherType.SaleOrder
                    VoucherOptionDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)

                    strsql = "SELECT M.AccountID, M.MOPTypeID, SUM(P.Amount - P.ReturnAmount) AS Amount, P.RefName, P.SerialNumber " & _
                             "FROM (SaleOrderHeader AS H INNER JOIN SaleOrderPayment AS P ON P.SerialNumber = H.SerialNumber) LEFT JOIN ModeOfPayment AS M ON P.MOPID = M.MOPID " & _
                             "WHERE P.Amount - P.ReturnAmount <> 0  " & _
                             "GROUP BY M.AccountID, M.MOPTypeID, P.RefName, P.SerialNumber "
                    SalePaymentDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)

                    ' Ledger is fixed to account 9 and the tip columns to 0, so sale orders post
                    ' no tip line. The same account 9 is written directly into the posting code
                    ' below, so both places must change together.
                    strsql = "SELECT H.VoucherDate, H.VchIDPrefix, H.VchIDYMD, H.VchNumber, H.VoucherID, H.Narration, H.CreateLocationID, H.LocationId, H.ModifyLocationId, H.AccountSerialNumber, 0 AS OtherDiscount, 0 AS OtherCharges, 0 AS RoundOffAmt, 9 AS Ledger, H.CustomerID, " & _
                             "H.BillReference, H.BillAmount, H.Narration, UserID, TaxTotal, ISNULL(D.TaxAccount, 0) AS TaxAccount, ISNULL(D.TaxAmt, 0) AS TaxAmt, C.AccountID, 0 AS TIPAmount, 0 AS TIPAccount, 0 AS TIPMOP, H.SerialNumber " & _
                             "FROM (SaleOrderHeader AS H INNER JOIN CustomerMaster AS C ON C.CustomerID = H.CustomerID) LEFT JOIN " & _
                             "(SELECT TaxAccount, SUM(TaxAmt) AS TaxAmt, SerialNumber FROM " & _
                             "(SELECT TaxID1 AS TaxAccount, SUM(TaxAmount1) AS TaxAmt, SerialNumber FROM SaleOrderDetail WHERE TaxID1 > 0 GROUP BY TaxID1, SerialNumber HAVING SUM(TaxAmount1) <> 0 UNION ALL " & _
                             "SELECT TaxID2 AS TaxAccount, SUM(TaxAmount2) AS TaxAmt, SerialNumber FROM SaleOrderDetail WHERE TaxID2 > 0 GROUP BY TaxID2, SerialNumber HAVING SUM(TaxAmount2) <> 0 UNION ALL " & _
                             "SELECT TaxID3 AS TaxAccount, SUM(TaxAmount3) AS TaxAmt, SerialNumber FROM SaleOrderDetail WHERE TaxID3 > 0 GROUP BY TaxID3, SerialNumber HAVING SUM(TaxAmount3) <> 0 UNION ALL " & _
                             "SELECT TaxID4 AS TaxAccount, SUM(TaxAmount4) AS TaxAmt, SerialNumber FROM SaleOrderDetail WHERE TaxID4 > 0 GROUP BY TaxID4, SerialNumber HAVING SUM(TaxAmount4) <> 0 ) AS X GROUP BY TaxAccount, SerialNumber) AS D ON D.SerialNumber = H.SerialNumber where H.BillAmount<>0 ORDER BY H.SerialNumber"
            End Select

            ' Runs the bill query chosen above. For a TransactionEntry without a case, strsql is
            ' still an empty string at this point.
            AccountMasterDataSet = clsDataAccess.ExecuteDataSet(MainConnectionString, strsql)
            Dim objectDataTable As DataTable = AccountMasterDataSet.Tables(0)

            If objectDataTable.Rows.Count > 0 Then
                Do While iRowNumber < objectDataTable.Rows.Count
                    ' Key name for this bill's new voucher; for example, the third bill handled in
                    ' this call gets AccountSerialNumber2.
                    strAccountSerialNumber = "AccountSerialNumber" & iBillCounter
                    ' Remembers the bill's SerialNumber so the inner loops can tell where its rows
                    ' end.
                    dblBillSerialNumber = objectDataTable.Rows(iRowNumber).Item("SerialNumber")
                    ' DataTable.Select filter; a bill whose VoucherID has no option row gets an
                    ' empty array.
                    TableRows = VoucherOptionDataSet.Tables(0).Select("VoucherID = " & objectDataTable.Rows(iRowNumber).Item("VoucherID"))
                    ' Payment rows of this bill. For purchase kinds this array is neither filled
                    ' nor read.
                    If iTransactionEntry = TransactionEntry.Sale Or iTransactionEntry = TransactionEntry.SaleReturn Or iTransactionEntry = TransactionEntry.SaleOrder Then SalePaymentRows = SalePaymentDataSet.Tables(0).Select("SerialNumber = " & objectDataTable.Rows(iRowNumber).Item("SerialNumber"))

                    ' When no option row matched, HTKey.VoucherOption keeps the XML stored for an
                    ' earlier bill.
                    If TableRows.Length > 0 Then HashTableAddOrUpdate(HTKey.VoucherOption, TableRows(0)("OptionData").ToString)
                    'Maintain a list of Columns and values to be exported.
                    listColumnNameValue.Add(New ColumnNameValue("VoucherDate", objectDataTable.Rows(iRowNumber).Item("VoucherDate")))
                    listColumnNameValue.Add(New ColumnNameValue("VchIDPrefix", objectDataTable.Rows(iRowNumber).Item("VchIDPrefix")))
                    ' A bill not yet posted gets a generated voucher number. Instead of a value,
                    ' the VchNumber entry is flagged True and given VoucherID, VoucherDate,
                    ' VchIDYMD and a fixed date window. A posted bill keeps its stored VchNumber.
                    If objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber") = 0 Then
                        listColumnNameValue.Add(New ColumnNameValue("VchIDYMD", objectDataTable.Rows(iRowNumber).Item("VchIDYMD")))
                        listColumnNameValue.Add(New ColumnNameValue("VchNumber", True, objectDataTable.Rows(iRowNumber).Item("VoucherID"), objectDataTable.Rows(iRowNumber).Item("VoucherDate"), objectDataTable.Rows(iRowNumber).Item("VchIDYMD"), "4/1/1950 00:00:00", "3/31/2050 23:59:59"))
                    Else
                        listColumnNameValue.Add(New ColumnNameValue("VchNumber", objectDataTable.Rows(iRowNumber).Item("VchNumber")))
                    End If
                    listColumnNameValue.Add(New ColumnNameValue("VoucherID", objectDataTable.Rows(iRowNumber).Item("VoucherID")))
                    listColumnNameValue.Add(New ColumnNameValue("Narration", objectDataTable.Rows(iRowNumber).Item("Narration")))
                    listColumnNameValue.Add(New ColumnNameValue("SessionID", "000000"))
                    listColumnNameValue.Add(New ColumnNameValue("CreateLocationID", objectDataTable.Rows(iRowNumber).Item("CreateLocationID")))
                    listColumnNameValue.Add(New ColumnNameValue("LocationID", objectDataTable.Rows(iRowNumber).Item("LocationID")))
                    listColumnNameValue.Add(New ColumnNameValue("ModifyLocationID", objectDataTable.Rows(iRowNumber).Item("ModifyLocationID")))

                    ' New bill: insert TransactionMaster, with its key generated under
                    ' strAccountSerialNumber. Posted bill: update the existing row, then queue
                    ' deletes of its RefMaster and TransactionChild rows so the lines added below
                    ' replace the old ones instead of adding to them.
                    If objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber") = 0 Then
                        clsXmlUtility.AddXmlForInsert(xElement, "TransactionMaster", "SerialNumber", strAccountSerialNumber, True, False, listColumnNameValue)
                    Else
                        where = " SerialNumber= " & objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber")
                        clsXmlUtility.AddXmlForUpdate(xElement, "TransactionMaster", listColumnNameValue, where, "", False)
                        'delete contains first clear RefMaster,TransactionChild then insert all Narration, rate all details  
                        clsXmlUtility.AddXmlForDelete(xElement, "RefMaster", where)
                        clsXmlUtility.AddXmlForDelete(xElement, "TransactionChild", where)
                    End If
                    ' Kept for the InsertUpdateDelete call at the end of the bill, because
                    ' iRowNumber has moved past this row by then.
                    iCreateLocationID = objectDataTable.Rows(iRowNumber).Item("CreateLocationID")
                    iLocationID = objectDataTable.Rows(iRowNumber).Item("LocationID")
                    iModifyLocationID = objectDataTable.Rows(iRowNumber).Item("ModifyLocationID")
                    ' Reset for each bill. Set below to the first payment account reached and used
                    ' as the contra of the ledger, tax, round-off and charge lines.
                    iAccountID = 0
                    ' Makes sure a bill posts its sales ledger line once, either inside the
                    ' payment loop or in the block after it.
                    Dim bSMRoundOffEntry As Boolean = False
                    If iTransactionEntry = TransactionEntry.Sale Or iTransactionEntry = TransactionEntry.SaleReturn Or iTransactionEntry = TransactionEntry.SaleOrder Then
                        Dim SalePayRowCounter As Integer = 0
                        ' Running total of this bill's payments; a sale order posts the full total
                        ' as its advance.
                        dblAmount = 0
                        While SalePayRowCounter < SalePaymentRows.Count
                            iContraID = SalePaymentRows(SalePayRowCounter).Item("AccountID")
                            dAmount = SalePaymentRows(SalePayRowCounter).Item("Amount")
                            dblAmount += dAmount
                            ' Sale and sale order: a positive payment gets 43 (debit to the
                            ' payment account) and a negative one 42; a sale return swaps these.
                            ' For example, a sale paid 100 in cash gives 43 with Dr 100, and a
                            ' sale return refunding 100 in cash gives 42 with Cr 100.
                            iToBy = IIf(dAmount > 0, IIf(iTransactionEntry = TransactionEntry.Sale Or iTransactionEntry = TransactionEntry.SaleOrder, 43, 42), IIf(iTransactionEntry = TransactionEntry.Sale Or iTransactionEntry = TransactionEntry.SaleOrder, 42, 43))
                            ' The contra for payment lines is the sales ledger, or account 9 for a
                            ' sale order, matching the Ledger column of that query.
                            iLedgerID = IIf(iTransactionEntry = TransactionEntry.SaleOrder, 9, objectDataTable.Rows(iRowNumber).Item("Ledger"))
                            dblDrAmt = IIf(iToBy = 43, Math.Abs(dAmount), 0)
                            dblCrAmt = IIf(iToBy = 42, Math.Abs(dAmount), 0)
                            Select Case SalePaymentRows(SalePayRowCounter).Item("MOPTypeID")
                                ' Plain payments post one line to the payment mode's account. A
                                ' row whose mode has no account is skipped with Continue While,
                                ' which also skips the ledger block further down for that row, so
                                ' the ledger line waits for the next row.
                                Case MopType.Cash, MopType.CreditCard, MopType.CRMPointRedeem
                                    If iContraID = 0 Then
                                        SalePayRowCounter += 1
                                        Continue While
                                    End If
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, iContraID, iLedgerID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                ' Credit note and order adjustment payments also record a bill
                                ' reference: adjusting payments use AgainstRef, issued notes use
                                ' NewRef.
                                Case MopType.CreditNoteIssued, MopType.CreditNoteAdjusted, MopType.SalesOrderAdjust
                                    If iContraID = 0 Then
                                        SalePayRowCounter += 1
                                        Continue While
                                    End If
                                    Dim iRefType As RefType = IIf(SalePaymentRows(SalePayRowCounter).Item("MOPTypeID") = MopType.CreditNoteAdjusted Or SalePaymentRows(SalePayRowCounter).Item("MOPTypeID") = MopType.SalesOrderAdjust, RefType.AgainstRef, RefType.NewRef)
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, iContraID, iLedgerID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                    ' When the payment has no reference name, one is generated
                                    ' from the voucher serial with the prefix CRN/, for example
                                    ' CRN/57 for serial 57. The BillReference passed is not used
                                    ' for the name in that case.
                                    If SalePaymentRows(SalePayRowCounter).Item("RefName") = "" Then
                                        InsertIntoRef(objectDataTable.Rows(iRowNumber).Item("BillReference"), objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iContraID, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, iRefType, iToBy, dblDrAmt, dblCrAmt, True, "CRN/", , strAccountSerialNumber)
                                    Else
                                        InsertIntoRef(SalePaymentRows(SalePayRowCounter).Item("RefName"), objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iContraID, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, iRefType, iToBy, dblDrAmt, dblCrAmt, False, , , strAccountSerialNumber)
                                    End If

                                ' A credit sale posts to the customer's account from the bill row,
                                ' not to the payment mode's account. It opens a NewRef under
                                ' BillReference when the bill has one.
                                Case MopType.CreditSale
                                    iContraID = objectDataTable.Rows(iRowNumber).Item("AccountID")
                                    If iContraID = 0 Then
                                        SalePayRowCounter += 1
                                        Continue While
                                    End If
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, iContraID, iLedgerID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                    If objectDataTable.Rows(iRowNumber).Item("BillReference") <> "" Then
                                        InsertIntoRef(objectDataTable.Rows(iRowNumber).Item("BillReference"), objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iContraID, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, RefType.NewRef, iToBy, dblDrAmt, dblCrAmt, , , , strAccountSerialNumber)
                                    End If
                                ' Prepaid and other types post no payment line, but iContraID
                                ' still holds this row's account and can become iAccountID below.
                                Case MopType.Prepaid
                                Case Else
                            End Select
                            ' The first account reached becomes the contra for the rest of this
                            ' bill's lines.
                            If iAccountID = 0 Then iAccountID = iContraID
                            ' bSMRoundOffEntry makes sure the sales ledger entry is posted once
                            ' per bill, on the first payment row. A sale order posts on the last
                            ' payment row, when dblAmount holds every payment. The same block after
                            ' the loop is then skipped.
                            If Not bSMRoundOffEntry And (iTransactionEntry <> TransactionEntry.SaleOrder Or SalePayRowCounter = SalePaymentRows.Count - 1) Then
                                ' Reads the option for separate other discount and charges entries
                                ' from this bill's option XML; Val turns an empty or missing value
                                ' into 0.
                                iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.SeparateEntryforOtherDiscAndChgs))
                                If iTransactionEntry <> TransactionEntry.SaleOrder Then
                                    If iOptionResult = OptionResult.Yes Or iOptionResult = OptionResult.True Then
                                        dOtherDiscAmt = objectDataTable.Rows(iRowNumber).Item("OtherDiscount")
                                        dOtherChargesAmt = objectDataTable.Rows(iRowNumber).Item("OtherCharges")
                                        dblRoundOffAmt = objectDataTable.Rows(iRowNumber).Item("RoundOffAmt")
                                    End If
                                    ' The sales ledger amount is the bill net of tax. For example,
                                    ' BillAmount 1180 with TaxTotal 180 gives 1000. The separate
                                    ' discount is then added and the charges and round-off are
                                    ' subtracted.
                                    dAmount = objectDataTable.Rows(iRowNumber).Item("BillAmount") - objectDataTable.Rows(iRowNumber).Item("TaxTotal")
                                End If
                                dAmount += dOtherDiscAmt - dOtherChargesAmt - dblRoundOffAmt
                                'Transfer Data for Sale Party Name
                                If iTransactionEntry = TransactionEntry.Sale Then
                                    ' A positive net credits the sales ledger (42) against
                                    ' iAccountID; a negative net debits its absolute value (43).
                                    If dAmount > 0 Then
                                        InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 42, objectDataTable.Rows(iRowNumber).Item("Ledger"), iAccountID, 0, dAmount, strAccountSerialNumber)
                                    Else
                                        InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 43, objectDataTable.Rows(iRowNumber).Item("Ledger"), iAccountID, Math.Abs(dAmount), 0, strAccountSerialNumber)
                                    End If
                                ElseIf iTransactionEntry = TransactionEntry.SaleOrder Then
                                    'Transfer Data for SaleOrder Party Name
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 42, 9, iAccountID, 0, dblAmount, strAccountSerialNumber)
                                    ' A new sale order generates its advance reference as AdvSO/
                                    ' followed by the generated serial. An already posted order
                                    ' rebuilds the same name from its stored serial, for example
                                    ' AdvSO/120 for serial 120, so the name stays the same each
                                    ' time the bill is posted again.
                                    If objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber") = 0 Then
                                        InsertIntoRef("", objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 9, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, RefType.NewRef, 42, 0, dblAmount, True, "AdvSO/", , strAccountSerialNumber)
                                    Else
                                        InsertIntoRef("AdvSO/" & CStr(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber")), objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 9, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, RefType.NewRef, 42, 0, dblAmount, False, , , strAccountSerialNumber)
                                    End If
                                ElseIf iTransactionEntry = TransactionEntry.SaleReturn Then
                                    'Transfer Data for SaleReturn Party Name
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 43, objectDataTable.Rows(iRowNumber).Item("Ledger"), iAccountID, dAmount, 0, strAccountSerialNumber)
                                End If
                                ' Set only after a posting, so rows skipped with Continue While
                                ' leave it False.
                                bSMRoundOffEntry = True
                            End If
                            SalePayRowCounter += 1
                            If SalePayRowCounter > SalePaymentRows.Count Then Exit While
                        End While
                    End If

                    ' Computes the same net amount again for the blocks below. The purchase branch
                    ' overwrites dAmount again before using it.
                    iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.SeparateEntryforOtherDiscAndChgs))
                    If iTransactionEntry <> TransactionEntry.SaleOrder Then
                        If iOptionResult = OptionResult.Yes Or iOptionResult = OptionResult.True Then
                            dOtherDiscAmt = objectDataTable.Rows(iRowNumber).Item("OtherDiscount")
                            dOtherChargesAmt = objectDataTable.Rows(iRowNumber).Item("OtherCharges")
                            dblRoundOffAmt = objectDataTable.Rows(iRowNumber).Item("RoundOffAmt")
                        End If
                        dAmount = objectDataTable.Rows(iRowNumber).Item("BillAmount") - objectDataTable.Rows(iRowNumber).Item("TaxTotal")
                    End If
                    dAmount += dOtherDiscAmt - dOtherChargesAmt - dblRoundOffAmt

                    ' Purchase example with BillAmount 1180, TaxTotal 180 and one tax row of 180:
                    ' the supplier gets Cr 1180 against the ledger, the ledger gets Dr 1000
                    ' against the supplier, and the tax account gets Dr 180 against the supplier,
                    ' so debits and credits both total 1180. A purchase return swaps every side.
                    If iTransactionEntry = TransactionEntry.Purchase Or iTransactionEntry = TransactionEntry.PurchaseReturn Then
                        dAmount = objectDataTable.Rows(iRowNumber).Item("BillAmount")
                        ' Supplier side: a positive purchase credits the supplier (42) and a
                        ' positive return debits it (43); negative bills swap the sides.
                        iToBy = IIf(dAmount > 0, IIf(iTransactionEntry = TransactionEntry.Purchase, 42, 43), IIf(iTransactionEntry = TransactionEntry.Purchase, 43, 42))
                        dblDrAmt = IIf(iToBy = 43, Math.Abs(dAmount), 0)
                        dblCrAmt = IIf(iToBy = 42, Math.Abs(dAmount), 0)

                        InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, objectDataTable.Rows(iRowNumber).Item("AccountID"), objectDataTable.Rows(iRowNumber).Item("Ledger"), dblDrAmt, dblCrAmt, strAccountSerialNumber)
                        ' Marks the purchase bill to be sent, even if all its later lines turn out
                        ' to be zero.
                        bAccountChild = True
                        ' A SupplierRef opens a NewRef on the supplier account for the full bill
                        ' amount, on the same side as the supplier line.
                        Dim strSupplierRef As String = objectDataTable.Rows(iRowNumber).Item("SupplierRef")
                        If strSupplierRef <> "" Then
                            dAmount = objectDataTable.Rows(iRowNumber).Item("BillAmount")
                            iToBy = IIf(dAmount > 0, IIf(iTransactionEntry = TransactionEntry.Purchase, 42, 43), IIf(iTransactionEntry = TransactionEntry.Purchase, 43, 42))
                            dblDrAmt = IIf(iToBy = 43, Math.Abs(dAmount), 0)
                            dblCrAmt = IIf(iToBy = 42, Math.Abs(dAmount), 0)
                            InsertIntoRef(strSupplierRef, objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), objectDataTable.Rows(iRowNumber).Item("AccountID"), objectDataTable.Rows(iRowNumber).Item("VoucherDate"), RefType.NewRef, iToBy, dblDrAmt, dblCrAmt, , , , strAccountSerialNumber)
                        End If
                        ' The ledger line takes the bill net of tax, on the opposite side from the
                        ' supplier line.
                        dAmount = objectDataTable.Rows(iRowNumber).Item("BillAmount") - objectDataTable.Rows(iRowNumber).Item("TaxTotal")
                        dAmount += dOtherDiscAmt - dOtherChargesAmt - dblRoundOffAmt

                        iToBy = IIf(dAmount > 0, IIf(iTransactionEntry = TransactionEntry.Purchase, 43, 42), IIf(iTransactionEntry = TransactionEntry.Purchase, 42, 43))
                        dblDrAmt = IIf(iToBy = 43, Math.Abs(dAmount), 0)
                        dblCrAmt = IIf(iToBy = 42, Math.Abs(dAmount), 0)
                        InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, objectDataTable.Rows(iRowNumber).Item("Ledger"), objectDataTable.Rows(iRowNumber).Item("AccountID"), dblDrAmt, dblCrAmt, strAccountSerialNumber)
                        ' Walks every row of this bill and posts its tax line; a bill without tax
                        ' has a single row with TaxAmt 0, which InsertIntoAccountChild drops. VB's
                        ' And evaluates both operands, so the Exit Do below is what keeps this
                        ' condition from reading a row past the end.
                        Do While (dblBillSerialNumber = objectDataTable.Rows(iRowNumber).Item("SerialNumber")) And (iRowNumber < objectDataTable.Rows.Count)
                            ' Purchase tax is debited and return tax credited, whatever the sign
                            ' of TaxAmt, because the absolute value is used.
                            iToBy = IIf(iTransactionEntry = TransactionEntry.Purchase, 43, 42)
                            dblDrAmt = IIf(iToBy = 43, Math.Abs(objectDataTable.Rows(iRowNumber).Item("TaxAmt")), 0)
                            dblCrAmt = IIf(iToBy = 42, Math.Abs(objectDataTable.Rows(iRowNumber).Item("TaxAmt")), 0)
                            ' Both branches give the supplier AccountID, since this loop runs only
                            ' for purchase kinds.
                            iContraID = IIf(iTransactionEntry = TransactionEntry.Purchase Or iTransactionEntry = TransactionEntry.PurchaseReturn, objectDataTable.Rows(iRowNumber).Item("AccountID"), "")
                            InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, objectDataTable.Rows(iRowNumber).Item("TaxAccount"), iContraID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                            iRowNumber += 1
                            If iRowNumber >= objectDataTable.Rows.Count Then Exit Do
                        Loop
                        ' After the tax loop, iRowNumber points past this bill, so these lines
                        ' read its last row at iRowNumber - 1. Other charges go to the account set
                        ' in the option, or to 13 when none is set.
                        If dOtherChargesAmt > 0 Then
                            iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.OtherChargesAccount))
                            If iOptionResult = 0 Then iOptionResult = 13
                            iToBy = IIf(iTransactionEntry = TransactionEntry.Purchase, 43, 42)
                            dblDrAmt = IIf(iToBy = 43, Math.Abs(dOtherChargesAmt), 0)
                            dblCrAmt = IIf(iToBy = 42, Math.Abs(dOtherChargesAmt), 0)
                            InsertIntoAccountChild(objectDataTable.Rows(iRowNumber - 1).Item("AccountSerialNumber"), iToBy, iOptionResult, objectDataTable.Rows(iRowNumber - 1).Item("AccountID"), dblDrAmt, dblCrAmt, strAccountSerialNumber)
                        End If
                        ' Round-off goes to the option account or to 14. On a purchase, a positive
                        ' amount is debited against the supplier and a negative one credited
                        ' against the ledger; a return swaps the sides.
                        If dblRoundOffAmt <> 0 Then
                            iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.RoundOffAccount))
                            If iOptionResult = 0 Then iOptionResult = 14
                            iToBy = IIf(dblRoundOffAmt > 0, IIf(iTransactionEntry = TransactionEntry.Purchase, 43, 42), IIf(iTransactionEntry = TransactionEntry.Purchase, 42, 43))
                            dblDrAmt = IIf(iToBy = 43, Math.Abs(dblRoundOffAmt), 0)
                            dblCrAmt = IIf(iToBy = 42, Math.Abs(dblRoundOffAmt), 0)
                            iContraID = IIf(dblRoundOffAmt > 0, objectDataTable.Rows(iRowNumber - 1).Item("AccountID"), objectDataTable.Rows(iRowNumber - 1).Item("Ledger"))
                            InsertIntoAccountChild(objectDataTable.Rows(iRowNumber - 1).Item("AccountSerialNumber"), iToBy, iOptionResult, iContraID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                        End If
                        ' Other discount goes to the option account or to 12. It is credited on a
                        ' purchase and debited on a return, in both cases against the ledger.
                        If dOtherDiscAmt > 0 Then
                            iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.OtherDiscountAccount))
                            If iOptionResult = 0 Then iOptionResult = 12
                            iToBy = IIf(iTransactionEntry = TransactionEntry.Purchase, 42, 43)
                            dblDrAmt = IIf(iToBy = 43, Math.Abs(dOtherDiscAmt), 0)
                            dblCrAmt = IIf(iToBy = 42, Math.Abs(dOtherDiscAmt), 0)
                            InsertIntoAccountChild(objectDataTable.Rows(iRowNumber - 1).Item("AccountSerialNumber"), iToBy, iOptionResult, objectDataTable.Rows(iRowNumber - 1).Item("Ledger"), dblDrAmt, dblCrAmt, strAccountSerialNumber)
                        End If
                    Else
                        If iTransactionEntry = TransactionEntry.Sale Or iTransactionEntry = TransactionEntry.SaleReturn Or iTransactionEntry = TransactionEntry.SaleOrder Then
                            ' A sale with no payment account reached takes its ledger as the
                            ' contra instead.
                            If iAccountID = 0 Then iAccountID = objectDataTable.Rows(iRowNumber).Item("Ledger")
                            ' This path runs only when the payment loop posted no ledger entry,
                            ' for example when the bill had no payment rows.
                            If Not bSMRoundOffEntry Then
                                If iTransactionEntry = TransactionEntry.Sale Then
                                    If dAmount > 0 Then
                                        InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 42, objectDataTable.Rows(iRowNumber).Item("Ledger"), iAccountID, 0, dAmount, strAccountSerialNumber)
                                    Else
                                        InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 43, objectDataTable.Rows(iRowNumber).Item("Ledger"), iAccountID, Math.Abs(dAmount), 0, strAccountSerialNumber)
                                    End If
                                ElseIf iTransactionEntry = TransactionEntry.SaleOrder Then
                                    ' When the loop saw no payment rows, dblAmount is 0.
                                    ' InsertIntoAccountChild then adds no line, while
                                    ' InsertIntoRef still writes the reference, since it checks
                                    ' only the name.
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 42, 9, iAccountID, 0, dblAmount, strAccountSerialNumber)
                                    If objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber") = 0 Then
                                        InsertIntoRef("", objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 9, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, RefType.NewRef, 42, 0, dblAmount, True, "AdvSO/", , strAccountSerialNumber)
                                    Else
                                        InsertIntoRef("AdvSO/" & CStr(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber")), objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 9, objectDataTable.Rows(iRowNumber).Item("VoucherDate").ToString, RefType.NewRef, 42, 0, dblAmount, False, , , strAccountSerialNumber)
                                    End If
                                ElseIf iTransactionEntry = TransactionEntry.SaleReturn Then
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 43, objectDataTable.Rows(iRowNumber).Item("Ledger"), iAccountID, dAmount, 0, strAccountSerialNumber)
                                End If
                            End If
                            ' Discount, round-off and charge lines apply to sales and sale returns
                            ' only.
                            If iTransactionEntry <> TransactionEntry.SaleOrder Then
                                If dOtherDiscAmt > 0 Then
                                    iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.OtherDiscountAccount))
                                    If iOptionResult = 0 Then iOptionResult = 12
                                    ' Discount is debited on a sale and credited on a return,
                                    ' against the ledger, with 12 as the account when the option
                                    ' is empty.
                                    iToBy = IIf(iTransactionEntry = TransactionEntry.Sale, 43, 42)
                                    dblDrAmt = IIf(iToBy = 43, Math.Abs(dOtherDiscAmt), 0)
                                    dblCrAmt = IIf(iToBy = 42, Math.Abs(dOtherDiscAmt), 0)
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, iOptionResult, objectDataTable.Rows(iRowNumber).Item("Ledger"), dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                End If
                                'Add code for Including  Round Off Option
                                If dblRoundOffAmt <> 0 Then
                                    iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.RoundOffAccount))
                                    If iOptionResult = 0 Then iOptionResult = 14
                                    ' Positive round-off on a sale is credited against the payment
                                    ' account and negative round-off debited against the ledger; a
                                    ' return swaps the sides.
                                    iToBy = IIf(dblRoundOffAmt > 0, IIf(iTransactionEntry = TransactionEntry.Sale, 42, 43), IIf(iTransactionEntry = TransactionEntry.Sale, 43, 42))
                                    dblDrAmt = IIf(iToBy = 43, Math.Abs(dblRoundOffAmt), 0)
                                    dblCrAmt = IIf(iToBy = 42, Math.Abs(dblRoundOffAmt), 0)
                                    iContraID = IIf(dblRoundOffAmt > 0, iAccountID, objectDataTable.Rows(iRowNumber).Item("Ledger"))
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, iOptionResult, iContraID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                End If
                                If dOtherChargesAmt > 0 Then
                                    iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.OtherChargesAccount))
                                    If iOptionResult = 0 Then iOptionResult = 13
                                    ' Charges are credited on a sale and debited on a return,
                                    ' against the payment account, with 13 as the account when the
                                    ' option is empty.
                                    iToBy = IIf(iTransactionEntry = TransactionEntry.Sale, 42, 43)
                                    dblDrAmt = IIf(iToBy = 43, Math.Abs(dOtherChargesAmt), 0)
                                    dblCrAmt = IIf(iToBy = 42, Math.Abs(dOtherChargesAmt), 0)
                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, iOptionResult, iAccountID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                End If
                            End If
                            ' Tip example: TIPAmount 50 paid by MOPID 3 credits 50 to the
                            ' TIPAccountID option account, or to account 10 when that is unset,
                            ' against the account ModeOfPayment gives for MOPID 3. A lookup that
                            ' finds nothing becomes 0 through Val.
                            If (objectDataTable.Rows(iRowNumber).Item("TIPAmount") > 0) Then
                                iOptionResult = Val(GetOptionData(GLOBAL_HashTable(HTKey.VoucherOption), OptionID.TIPAccountID))
                                iContraID = Val(ReturnIDDesc("ModeOfPayment", "AccountID", "MOPID", objectDataTable.Rows(iRowNumber).Item("TIPMOP"), True))
                                If iOptionResult = 0 Then iOptionResult = Const_TIPAccount
                                InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), 42, iOptionResult, iContraID, 0, objectDataTable.Rows(iRowNumber).Item("TIPAmount"), strAccountSerialNumber)
                            End If
                            ' Tax rows of the bill. Sale orders post no tax, but still move
                            ' iRowNumber across their rows so the next pass starts at the next
                            ' bill. The loop runs at least once per bill, which is what sets
                            ' bAccountChild for sale kinds.
                            Do While (dblBillSerialNumber = objectDataTable.Rows(iRowNumber).Item("SerialNumber")) And (iRowNumber < objectDataTable.Rows.Count)
                                If iTransactionEntry <> TransactionEntry.SaleOrder Then
                                    ' And binds tighter than Or, so the test reads SaleReturn Or
                                    ' (Sale And TaxAmt < 0). Return tax and negative sale tax are
                                    ' debited (43) and other sale tax is credited (42); for
                                    ' example, sale tax of 18 gives Cr 18.
                                    iToBy = IIf(iTransactionEntry = TransactionEntry.SaleReturn Or iTransactionEntry = TransactionEntry.Sale And objectDataTable.Rows(iRowNumber).Item("TaxAmt") < 0, 43, 42)
                                    dblDrAmt = IIf(iToBy = 43, Math.Abs(objectDataTable.Rows(iRowNumber).Item("TaxAmt")), 0)
                                    dblCrAmt = IIf(iToBy = 42, Math.Abs(objectDataTable.Rows(iRowNumber).Item("TaxAmt")), 0)
                                    iContraID = iAccountID

                                    InsertIntoAccountChild(objectDataTable.Rows(iRowNumber).Item("AccountSerialNumber"), iToBy, objectDataTable.Rows(iRowNumber).Item("TaxAccount"), iContraID, dblDrAmt, dblCrAmt, strAccountSerialNumber)
                                End If
                                bAccountChild = True
                                iRowNumber += 1
                                If iRowNumber >= objectDataTable.Rows.Count Then Exit Do
                            Loop
                        End If
                    End If
                    ' The row before iRowNumber is the bill's last row. For a new voucher, the
                    ' header row is updated with the generated key, so the next run takes the
                    ' update path for this bill.
                    If objectDataTable.Rows(iRowNumber - 1).Item("AccountSerialNumber") = 0 Then
                        listColumnNameValue.Add(New ColumnNameValue("AccountSerialNumber", strAccountSerialNumber, True))
                        where = " SerialNumber= " & objectDataTable.Rows(iRowNumber - 1).Item("SerialNumber")
                        clsXmlUtility.AddXmlForUpdate(xElement, strHeaderTable, listColumnNameValue, where, "", False)
                    End If

                    ' The batch is sent once per bill with that bill's location IDs; a bill
                    ' without account lines is dropped by clearing xElement.
                    If Not bAccountChild Then
                        xElement = Nothing
                    Else
                        clsDataAccess.InsertUpdateDelete(xElement, False, CType(-1, MLExportImportDataType), iCreateLocationID, iModifyLocationID, iLocationID, iLocationID, "", "", False, False, True, 600)
                    End If
                    ' Reset for the next bill.
                    bAccountChild = False
                    If iRowNumber > objectDataTable.Rows.Count Then Exit Do
                    iBillCounter += 1
                Loop
            End If
            objectDataTable = Nothing


        Catch ex1 As Exception
            ' Any exception ends the transfer for this kind and is logged with its message. Bills
            ' already sent stay posted and the remaining ones are not attempted.
            frmTransfer.CreateLog("Error in Trnsfering " & iTransactionEntry.ToString & " related Account --- " & ex1.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Appends one TransactionChild line to the current batch, and drops the line when both amounts
    ''' are zero. SerialNumber 0 means the voucher is new, so the line links to it through the key
    ''' name strAccountSerial; otherwise the stored serial is used directly. Callers pass one amount
    ''' and 0 for the other, with iToBy chosen to match.
    ''' </summary>
    Public Sub InsertIntoAccountChild(ByVal SerialNumber As Double, ByVal iToBy As Integer, ByVal iAccountID As Integer, ByVal iContraID As Integer, ByVal DrAmt As Double, ByVal CrAmt As Double, Optional ByVal strAccountSerial As String = "AccountSerialNumber")
        If (Math.Abs(DrAmt) + Math.Abs(CrAmt)) = 0 Then Exit Sub
        If SerialNumber = 0 Then
            listColumnNameValue.Add(New ColumnNameValue("SerialNumber", strAccountSerial, True))
        Else
            listColumnNameValue.Add(New ColumnNameValue("SerialNumber", SerialNumber))
        End If
        listColumnNameValue.Add(New ColumnNameValue("ToBy", iToBy))
        listColumnNameValue.Add(New ColumnNameValue("AccountID", iAccountID))
        listColumnNameValue.Add(New ColumnNameValue("ContraID", iContraID))
        listColumnNameValue.Add(New ColumnNameValue("DebitAmount", DrAmt))
        listColumnNameValue.Add(New ColumnNameValue("CreditAmount", CrAmt))
        clsXmlUtility.AddXmlForInsert(xElement, "TransactionChild", "SrlNo", "", True, listColumnNameValue)

    End Sub

    ''' <summary>
    ''' Returns True only when TransactionMaster holds no rows; a result set without a row also
    ''' gives False. Uses the connection string stored under HTKey.ConnectionString, which must be
    ''' set before the call.
    ''' </summary>
    Public Function CheckAccountsData() As Boolean
        Dim strsql As String = ""
        Dim dsRecordCount As New DataSet
        strsql = "SELECT count(*) from TransactionMaster"
        dsRecordCount = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strsql)
        If dsRecordCount.Tables(0).Rows.Count > 0 Then
            ' The count comes back as an object and is read through ToString and CDbl; any count
            ' above 0 gives False.
            If CDbl(dsRecordCount.Tables(0).Rows(0).Item(0).ToString) = 0 Then Return True Else Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Appends one RefMaster row to the current batch, but only when a name is given or
    ''' bGenerateRef asks for one; with neither, nothing is written. The reference name is strRef as
    ''' given, or, when bGenerateRef is set, it is built from the voucher serial: for a new voucher
    ''' from the key name with the prefix and suffix, and for a posted one from the prefix followed
    ''' by the serial.
    ''' </summary>
    Public Sub InsertIntoRef(ByVal strRef As String, ByVal dblAccountSerialNumber As Double, ByVal iAccountID As Integer, ByVal strRefDate As String, ByVal iRefType As RefType, ByVal iToBy As Integer, ByVal dblDrAmt As Double, ByVal dblCrAmt As Double, Optional ByVal bGenerateRef As Boolean = False, Optional ByVal strPrefix As String = "", Optional ByVal strSuffix As String = "", Optional ByVal strAccountSerial As String = "AccountSerialNumber")
        If strRef <> "" Or bGenerateRef Then
            If dblAccountSerialNumber = 0 Then
                listColumnNameValue.Add(New ColumnNameValue("SerialNumber", strAccountSerial, True))
            Else
                listColumnNameValue.Add(New ColumnNameValue("SerialNumber", dblAccountSerialNumber))
            End If
            listColumnNameValue.Add(New ColumnNameValue("AccountID", iAccountID))
            listColumnNameValue.Add(New ColumnNameValue("RefDate", strRefDate))
            listColumnNameValue.Add(New ColumnNameValue("RefType", iRefType))
            If bGenerateRef Then
                If strPrefix <> "" Or strSuffix <> "" Then
                    If dblAccountSerialNumber = 0 Then
                        listColumnNameValue.Add(New ColumnNameValue("RefName", strAccountSerial, True, strPrefix, strSuffix))
                    Else
                        ' For example, the prefix AdvSO/ with serial 120 gives AdvSO/120;
                        ' strSuffix is not part of this name.
                        listColumnNameValue.Add(New ColumnNameValue("RefName", strPrefix & dblAccountSerialNumber))
                    End If
                Else
                    If dblAccountSerialNumber = 0 Then
                        listColumnNameValue.Add(New ColumnNameValue("RefName", strAccountSerial, True))
                    Else
                        ' With neither a prefix nor a suffix, the name is the serial number
                        ' itself.
                        listColumnNameValue.Add(New ColumnNameValue("RefName", dblAccountSerialNumber))
                    End If
                End If
            Else
                listColumnNameValue.Add(New ColumnNameValue("RefName", strRef))
            End If
            listColumnNameValue.Add(New ColumnNameValue("ToBy", iToBy))
            listColumnNameValue.Add(New ColumnNameValue("DebitAmount", dblDrAmt))
            listColumnNameValue.Add(New ColumnNameValue("CreditAmount", dblCrAmt))

            clsXmlUtility.AddXmlForInsert(xElement, "RefMaster", "SrlNo", "", True, listColumnNameValue)
        End If
    End Sub

    ''' <summary>
    ''' Finds one option value in option XML. Each child element's local name is read with Val from
    ''' its sixth character on, so a name ending in 806 matches OptionID 806, and trailing
    ''' non-digits are ignored. The last matching child wins. Empty, Nothing or malformed XML, and a
    ''' name shorter than five characters, raise an exception that is caught and returned as an
    ''' empty string, which callers turn into 0 with Val.
    ''' </summary>
    Public Function GetOptionData(ByVal strXML As String, ByVal iOptionID As OptionID) As String
        Dim strRet As String = ""
        Try
            Dim xOptions As XElement = XElement.Parse(strXML)
            Dim ChildNode As XElement
            For Each ChildNode In xOptions.Elements()
                If Val(ChildNode.Name.LocalName.Substring(5)) = iOptionID Then strRet = ChildNode.Value
            Next
            ' Clears only the tree parsed here; the string held in GLOBAL_HashTable is left as it
            ' was.
            xOptions.RemoveAll()
            Return strRet
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of a single-condition SELECT as text, or an empty
    ''' string when nothing matches or a checked table or field is missing. With bCheckTableField
    ''' set, the output field must exist unless it is COUNT(*), and the input field must exist
    ''' unless it is numeric. For example, ModeOfPayment, AccountID, MOPID and 3 run SELECT
    ''' AccountID AS Result FROM ModeOfPayment WHERE MOPID = '3'.
    ''' </summary>
    Function ReturnIDDesc(ByVal strTableName As String, ByVal strOutputField As String, ByVal strInputField As String, ByVal strCriteria As String, Optional ByVal bCheckTableField As Boolean = True) As String
        Dim dsOutput As New DataSet
        Dim strQuery As String = ""
        Dim retString As String = ""
        If bCheckTableField Then
            ' Each check is a separate query, so a checked lookup makes up to three database
            ' calls.
            If Not CheckTableOrFieldInData(strTableName, strOutputField) And strOutputField <> "COUNT(*)" Then Return retString
            If Not CheckTableOrFieldInData(strTableName, strInputField) And Not IsNumeric(strInputField) Then Return retString
        End If
        ' The criterion is quoted, with embedded single quotes doubled so that a'b becomes a''b;
        ' the table and field names go in as given.
        strQuery = "SELECT " & strOutputField & " AS Result FROM " & strTableName & " WHERE " & strInputField & " = '" & Replace(strCriteria, "'", "''") & "'"
        dsOutput = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)
        If dsOutput.Tables(0).Rows.Count > 0 Then retString = dsOutput.Tables(0).Rows(0).Item(0).ToString
        Return retString
    End Function


    ''' <summary>
    ''' Asks the database whether a table, or a field in a table, exists, using the clsSQL queries
    ''' with TableName and FieldName parameters, and returns True when the query returns any row. If
    ''' anything throws, the empty Catch leaves the function's return value at its Boolean default,
    ''' False.
    ''' </summary>
    Public Function CheckTableOrFieldInData(ByVal strTableName As String, Optional ByVal strFieldName As String = "") As Boolean
        Try
            Dim dsExist As New DataSet
            Dim strQuery As String = ""
            Dim m_list As New List(Of SqlParameter)

            clsUtility.AddInputParameter(m_list, "TableName", strTableName)

            ' An empty field name checks for the table alone.
            If strFieldName = "" Then
                dsExist = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.CheckTableInData, m_list)
            Else
                clsUtility.AddInputParameter(m_list, "FieldName", strFieldName)
                dsExist = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.CheckFieldInTable, m_list)
            End If

            If dsExist.Tables(0).Rows.Count > 0 Then
                CheckTableOrFieldInData = True 'Table/Field exist in Data
            Else
                CheckTableOrFieldInData = False 'Table/Field not exist in Data
            End If
            dsExist.Clear()
        Catch ex As Exception

        End Try
    End Function

End Module

-- FR6 template: the schema and the fixed rows of a new target database.
-- SQLite dialect (sqlite3 3.40). Declared types are SQL Server type names; text columns compare
-- case-insensitively (COLLATE NOCASE); dates are text 'yyyy-MM-dd HH:mm:ss'; bit is 0/1.
-- Ids that inserts leave out are INTEGER PRIMARY KEY. Unique keys where the code retries on
-- "duplicate key" are named table constraints. Rows with IsFixed = 1 survive the master deletes.

-- ---------------------------------------------------------------------------------------------
-- Server, numbering and options
-- ---------------------------------------------------------------------------------------------

CREATE TABLE Server (
    ServerClient nvarchar(10) COLLATE NOCASE NOT NULL,
    DatabaseVersion int NOT NULL DEFAULT 0,
    LocationID int NOT NULL DEFAULT 1
);

CREATE TABLE AutoNumber (
    TableName nvarchar(50) COLLATE NOCASE NOT NULL,
    FieldName nvarchar(50) COLLATE NOCASE NOT NULL,
    LastNumber int NOT NULL DEFAULT 0,
    CONSTRAINT PK_AutoNumber PRIMARY KEY (TableName, FieldName)
);

CREATE TABLE FormatMaster (
    FormatID int NOT NULL,
    FormatType nvarchar(20) COLLATE NOCASE NOT NULL,
    CONSTRAINT PK_FormatMaster PRIMARY KEY (FormatID)
);

CREATE TABLE OptionChild (
    OptionID INTEGER PRIMARY KEY,
    OptionTypeID int NOT NULL,
    OptionData ntext COLLATE NOCASE
);

CREATE TABLE VoucherMaster (
    VoucherID int NOT NULL,
    VoucherName nvarchar(50) COLLATE NOCASE NOT NULL,
    VoucherTypeID int NOT NULL,
    VoucherOptionID int NOT NULL DEFAULT 0,
    StartingNumber int NOT NULL DEFAULT 1,
    Prefix nvarchar(20) COLLATE NOCASE NOT NULL DEFAULT '',
    NumberSystemID int NOT NULL DEFAULT 17,
    CONSTRAINT PK_VoucherMaster PRIMARY KEY (VoucherID)
);

CREATE TABLE InboxData (
    ID decimal(18,4) NOT NULL,
    InboxXML ntext COLLATE NOCASE,
    CONSTRAINT PK_InboxData PRIMARY KEY (ID)
);

CREATE TABLE OutBoxData (
    ID decimal(18,4) NOT NULL,
    OutBoxXML ntext COLLATE NOCASE,
    LocationID int DEFAULT 1,
    IsResponse bit NOT NULL DEFAULT 0,
    IsUploaded bit NOT NULL DEFAULT 0,
    CONSTRAINT PK_OutBoxData PRIMARY KEY (ID)
);

CREATE TABLE Activitylog (
    ActivityID INTEGER PRIMARY KEY,
    ActivityDate datetime,
    Description nvarchar(500) COLLATE NOCASE
);

CREATE TABLE SessionMaster (
    SessionID nvarchar(10) COLLATE NOCASE NOT NULL,
    UserID int,
    LoginTime datetime,
    CONSTRAINT PK_SessionMaster PRIMARY KEY (SessionID)
);

-- Tables only read by UpdateAutoNumber (Select cast(max(..) as int)).
CREATE TABLE RestKOT (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    CONSTRAINT PK_RestKOT PRIMARY KEY (SerialNumber)
);

CREATE TABLE CustomerFeedback (
    FeedbackId int NOT NULL,
    CustomerID nvarchar(10) COLLATE NOCASE,
    CONSTRAINT PK_CustomerFeedback PRIMARY KEY (FeedbackId)
);

CREATE TABLE CustomerPointRedeem (
    RedeemID int NOT NULL,
    CustomerID nvarchar(10) COLLATE NOCASE,
    CONSTRAINT PK_CustomerPointRedeem PRIMARY KEY (RedeemID)
);

-- ---------------------------------------------------------------------------------------------
-- Locations, places, users
-- ---------------------------------------------------------------------------------------------

CREATE TABLE CountryMaster (
    CountryID INTEGER PRIMARY KEY,
    CountryName nvarchar(100) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE StateMaster (
    StateID INTEGER PRIMARY KEY,
    StateName nvarchar(100) COLLATE NOCASE,
    CountryID int,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE CityMaster (
    CityID INTEGER PRIMARY KEY,
    CityName nvarchar(100) COLLATE NOCASE,
    StateID int,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE LocationMaster (
    LocationID INTEGER PRIMARY KEY,
    LocationName nvarchar(100) COLLATE NOCASE,
    PrintName nvarchar(100) COLLATE NOCASE,
    CompanyName nvarchar(100) COLLATE NOCASE DEFAULT '',
    LocationCode nvarchar(3) COLLATE NOCASE,
    Address1 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Address2 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Address3 nvarchar(200) COLLATE NOCASE DEFAULT '',
    CityID int DEFAULT 1,
    StateID int DEFAULT 1,
    PinCode nvarchar(20) COLLATE NOCASE DEFAULT '',
    Phone nvarchar(50) COLLATE NOCASE DEFAULT '',
    Email nvarchar(100) COLLATE NOCASE DEFAULT '',
    Remarks nvarchar(500) COLLATE NOCASE DEFAULT '',
    CSTNo nvarchar(50) COLLATE NOCASE DEFAULT '',
    VATNo nvarchar(50) COLLATE NOCASE DEFAULT '',
    ServiceTaxNo nvarchar(50) COLLATE NOCASE DEFAULT '',
    PANNO nvarchar(50) COLLATE NOCASE DEFAULT '',
    FinancialYear datetime,
    BookBegin datetime,
    CONSTRAINT UQ_LocationMaster_LocationName UNIQUE (LocationName)
);

CREATE TABLE CurrencyMaster (
    CurrencyID INTEGER PRIMARY KEY,
    CurrencyName nvarchar(50) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE OPOSMaster (
    OPOSID INTEGER PRIMARY KEY,
    OPOSName nvarchar(100) COLLATE NOCASE,
    LocationID int NOT NULL DEFAULT 1
);

CREATE TABLE DesignationMaster (
    DesignationID int NOT NULL,
    DesignationName nvarchar(50) COLLATE NOCASE,
    BackDays int DEFAULT 1,
    PostDays int DEFAULT 1,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT PK_DesignationMaster PRIMARY KEY (DesignationID)
);

CREATE TABLE DesignationChild (
    DesignationID int NOT NULL,
    ApplicationID int NOT NULL,
    ApplicationWeight int DEFAULT 0
);

CREATE TABLE UserMaster (
    UserID INTEGER PRIMARY KEY,
    UserName nvarchar(15) COLLATE NOCASE,
    PrintName nvarchar(50) COLLATE NOCASE,
    Password nvarchar(15) COLLATE NOCASE DEFAULT '',
    DesignationID int DEFAULT 1,
    OptionID int DEFAULT 3,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_UserMaster_UserName UNIQUE (UserName)
);

-- ---------------------------------------------------------------------------------------------
-- Accounts
-- ---------------------------------------------------------------------------------------------

CREATE TABLE GroupMaster (
    GroupID INTEGER PRIMARY KEY,
    GroupName nvarchar(100) COLLATE NOCASE,
    ParentGroupID int,
    GroupTypeID int,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_GroupMaster_GroupName UNIQUE (GroupName)
);

CREATE TABLE CostCenterMaster (
    CostCenterID INTEGER PRIMARY KEY,
    CostCenterName nvarchar(100) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_CostCenterMaster_CostCenterName UNIQUE (CostCenterName)
);

CREATE TABLE AccountMaster (
    AccountID INTEGER PRIMARY KEY,
    AccountName nvarchar(100) COLLATE NOCASE,
    GroupID int DEFAULT 1,
    CountryID int DEFAULT 1,
    StateID int DEFAULT 1,
    CityID int DEFAULT 1,
    Address1 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Address2 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Address3 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Phone nvarchar(50) COLLATE NOCASE DEFAULT '',
    Email nvarchar(100) COLLATE NOCASE DEFAULT '',
    Website nvarchar(100) COLLATE NOCASE DEFAULT '',
    CreditDays int DEFAULT 0,
    CostCenter int DEFAULT 1,
    BillWiseDetail bit NOT NULL DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_AccountMaster_AccountName UNIQUE (AccountName)
);

CREATE TABLE TransactionMaster (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    SessionID nvarchar(10) COLLATE NOCASE DEFAULT '',
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_TransactionMaster PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_TransactionMaster_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE TransactionChild (
    SrlNo INTEGER PRIMARY KEY,
    SerialNumber decimal(18,4) NOT NULL,
    ToBy int,
    AccountID int,
    CostCenterID int DEFAULT 1,
    ContraID int,
    DebitAmount money DEFAULT 0,
    CreditAmount money DEFAULT 0,
    ReconciliationDate datetime
);

CREATE TABLE RefMaster (
    SrlNo INTEGER PRIMARY KEY,
    SerialNumber decimal(18,4) NOT NULL,
    AccountID int,
    ToBy int,
    RefType int DEFAULT 0,
    RefName nvarchar(100) COLLATE NOCASE DEFAULT '',
    RefDate datetime,
    DebitAmount money DEFAULT 0,
    CreditAmount money DEFAULT 0
);

CREATE TABLE ModeOfPayment (
    MOPID INTEGER PRIMARY KEY,
    MOPName nvarchar(50) COLLATE NOCASE,
    MOPTypeID int DEFAULT 1,
    AccountID int DEFAULT 1,
    CustomerInfo bit NOT NULL DEFAULT 0,
    DocumentNumber bit NOT NULL DEFAULT 0,
    BankName bit NOT NULL DEFAULT 0,
    CRMPoints decimal(18,4) DEFAULT 0,
    CONSTRAINT UQ_ModeOfPayment_MOPName UNIQUE (MOPName)
);

CREATE TABLE ModeOfPaymentChild (
    MOPID int NOT NULL,
    DenominationName nvarchar(50) COLLATE NOCASE,
    DenominationValue decimal(18,4) DEFAULT 0,
    DenominationPicture nvarchar(255) COLLATE NOCASE DEFAULT ''
);

-- ---------------------------------------------------------------------------------------------
-- Customers, sales people, CRM
-- ---------------------------------------------------------------------------------------------

CREATE TABLE CustomerTypeMaster (
    CustomerTypeID INTEGER PRIMARY KEY,
    CustomerTypeName nvarchar(50) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE PriceListMaster (
    PriceListID INTEGER PRIMARY KEY,
    PriceListName nvarchar(50) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE CardTypeMaster (
    CardTypeID INTEGER PRIMARY KEY,
    CardTypeName nvarchar(50) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_CardTypeMaster_CardTypeName UNIQUE (CardTypeName)
);

CREATE TABLE SchemeMaster (
    SchemeID INTEGER PRIMARY KEY,
    SchemeName nvarchar(50) COLLATE NOCASE,
    SchemeCode int DEFAULT 1,
    WeekDay int DEFAULT 0,
    FromDateTime datetime,
    ToDateTime datetime,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_SchemeMaster_SchemeName UNIQUE (SchemeName)
);

CREATE TABLE CustomerMaster (
    CustomerID nvarchar(10) COLLATE NOCASE NOT NULL,
    SalutationID int DEFAULT 82,
    FirstName nvarchar(50) COLLATE NOCASE,
    LastName nvarchar(100) COLLATE NOCASE DEFAULT '',
    CompanyName nvarchar(100) COLLATE NOCASE DEFAULT '',
    CardID nvarchar(30) COLLATE NOCASE DEFAULT '',
    CustomerTypeID int DEFAULT 1,
    CardTypeID int DEFAULT 1,
    AccountID int DEFAULT 2,
    LinkID nvarchar(10) COLLATE NOCASE DEFAULT '',
    PriceListID int DEFAULT 1,
    CityID int DEFAULT 1,
    StateID int DEFAULT 1,
    CountryID int DEFAULT 1,
    BirthDate smalldatetime,
    AnniversaryDate smalldatetime,
    SpouseName nvarchar(100) COLLATE NOCASE DEFAULT '',
    Address1 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Address2 nvarchar(200) COLLATE NOCASE DEFAULT '',
    Address3 nvarchar(200) COLLATE NOCASE DEFAULT '',
    PinCode nvarchar(20) COLLATE NOCASE DEFAULT '',
    Phone nvarchar(50) COLLATE NOCASE DEFAULT '',
    Mobile nvarchar(50) COLLATE NOCASE DEFAULT '',
    Fax nvarchar(50) COLLATE NOCASE DEFAULT '',
    Email nvarchar(100) COLLATE NOCASE DEFAULT '',
    Website nvarchar(100) COLLATE NOCASE DEFAULT '',
    Remarks nvarchar(500) COLLATE NOCASE DEFAULT '',
    POSRemarks nvarchar(500) COLLATE NOCASE DEFAULT '',
    CardIssueDate datetime,
    OpeningPoint decimal(18,4) DEFAULT 0,
    AllowCreditSale bit NOT NULL DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT PK_CustomerMaster PRIMARY KEY (CustomerID),
    CONSTRAINT UQ_CustomerMaster_FirstName UNIQUE (FirstName)
);

CREATE TABLE PrincipalCompanyMaster (
    PrincipalCompanyID INTEGER PRIMARY KEY,
    PrincipalCompanyName nvarchar(100) COLLATE NOCASE,
    CONSTRAINT UQ_PrincipalCompanyMaster_PrincipalCompanyName UNIQUE (PrincipalCompanyName)
);

CREATE TABLE SalesPersonMaster (
    SalesPersonID INTEGER PRIMARY KEY,
    SalesPersonName nvarchar(100) COLLATE NOCASE,
    SalesPersonInitial nvarchar(20) COLLATE NOCASE DEFAULT '',
    CommissionPercent decimal(18,4) DEFAULT 0,
    CommissionValue money DEFAULT 0,
    CONSTRAINT UQ_SalesPersonMaster_SalesPersonName UNIQUE (SalesPersonName)
);

-- ---------------------------------------------------------------------------------------------
-- Inventory masters
-- ---------------------------------------------------------------------------------------------

CREATE TABLE WarehouseMaster (
    WarehouseID INTEGER PRIMARY KEY,
    WarehouseName nvarchar(100) COLLATE NOCASE,
    PrintName nvarchar(100) COLLATE NOCASE DEFAULT '',
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_WarehouseMaster_WarehouseName UNIQUE (WarehouseName)
);

CREATE TABLE BrandMaster (
    BrandID INTEGER PRIMARY KEY,
    BrandName nvarchar(100) COLLATE NOCASE,
    PrincipalCompanyID int DEFAULT 1,
    Commission decimal(18,4) DEFAULT 0,
    AreaAllotted decimal(18,4) DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_BrandMaster_BrandName UNIQUE (BrandName)
);

CREATE TABLE DepartmentMaster (
    DepartmentID INTEGER PRIMARY KEY,
    DepartmentName nvarchar(100) COLLATE NOCASE,
    AreaAllotted decimal(18,4) DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_DepartmentMaster_DepartmentName UNIQUE (DepartmentName)
);

CREATE TABLE ProductGroupMaster (
    ProductGroupID INTEGER PRIMARY KEY,
    ProductGroupName nvarchar(100) COLLATE NOCASE,
    DepartmentID int DEFAULT 1,
    AreaAllotted decimal(18,4) DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_ProductGroupMaster_ProductGroupName UNIQUE (ProductGroupName)
);

CREATE TABLE MatrixMaster (
    MatrixID INTEGER PRIMARY KEY,
    MatrixName nvarchar(100) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE MatrixListMaster (
    DataID INTEGER PRIMARY KEY,
    DataName nvarchar(100) COLLATE NOCASE,
    ListID int,
    CONSTRAINT UQ_MatrixListMaster_DataName UNIQUE (DataName, ListID)
);

CREATE TABLE SizeMaster (
    SizeID INTEGER PRIMARY KEY,
    SizeName nvarchar(50) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE TaxMaster (
    TaxID INTEGER PRIMARY KEY,
    TaxName nvarchar(25) COLLATE NOCASE,
    TaxValue decimal(18,4) DEFAULT 0,
    IncludeInRate bit NOT NULL DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_TaxMaster_TaxName UNIQUE (TaxName)
);

CREATE TABLE TaxChild (
    TaxID int NOT NULL,
    AccountID int NOT NULL,
    TaxValue decimal(18,4) DEFAULT 0,
    UserInputValue decimal(18,4) DEFAULT 0
);

CREATE TABLE TaxTypeMaster (
    TaxTypeID INTEGER PRIMARY KEY,
    TaxTypeName nvarchar(50) COLLATE NOCASE
);

CREATE TABLE SubGroupMaster (
    SubGroupID INTEGER PRIMARY KEY,
    SubGroupName nvarchar(100) COLLATE NOCASE,
    ProductGroupID int DEFAULT 1,
    MatrixID int DEFAULT 1,
    Commission decimal(18,4) DEFAULT 0,
    TaxIDSale int DEFAULT 1,
    AreaAllotted decimal(18,4) DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_SubGroupMaster_SubGroupName UNIQUE (SubGroupName)
);

CREATE TABLE UnitMaster (
    UnitID INTEGER PRIMARY KEY,
    UnitName nvarchar(50) COLLATE NOCASE,
    FormalName nvarchar(100) COLLATE NOCASE DEFAULT '',
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_UnitMaster_UnitName UNIQUE (UnitName)
);

CREATE TABLE RateTypeMaster (
    RateTypeID INTEGER PRIMARY KEY,
    RateTypeName nvarchar(50) COLLATE NOCASE,
    CONSTRAINT UQ_RateTypeMaster_RateTypeName UNIQUE (RateTypeName)
);

-- The unique keys' names carry the column names: the retry at frmTransfer.ColorProductMasters.vb tells a
-- duplicate UPCEAN from a duplicate ProductName by the text of the message.
CREATE TABLE ProductMaster (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    ProductName nvarchar(100) COLLATE NOCASE,
    PrintName nvarchar(100) COLLATE NOCASE DEFAULT '',
    UPCEAN nvarchar(30) COLLATE NOCASE,
    BrandID int DEFAULT 1,
    SubGroupID int DEFAULT 1,
    ProductGroupID int DEFAULT 1,
    DepartmentID int DEFAULT 1,
    MatrixID int DEFAULT 1,
    TaxIDSale int DEFAULT 1,
    UnitID int DEFAULT 1,
    PrintBarcode bit NOT NULL DEFAULT 0,
    Picture1 nvarchar(255) COLLATE NOCASE DEFAULT '',
    Picture2 nvarchar(255) COLLATE NOCASE DEFAULT '',
    ReOrderLevel decimal(18,4) DEFAULT 0,
    SafetyLevel decimal(18,4) DEFAULT 0,
    ReOrderQuantity decimal(18,4) DEFAULT 0,
    MinimumOrderQuantity decimal(18,4) DEFAULT 0,
    ProductDiscount decimal(18,4) DEFAULT 0,
    AskQuantity bit NOT NULL DEFAULT 0,
    AskRate bit NOT NULL DEFAULT 0,
    ProductMessage nvarchar(255) COLLATE NOCASE DEFAULT '',
    UseFIFO bit NOT NULL DEFAULT 0,
    StandardSalePrice money DEFAULT 0,
    StandardCostPrice money DEFAULT 0,
    UserDefinedCode nvarchar(30) COLLATE NOCASE DEFAULT '',
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT PK_ProductMaster PRIMARY KEY (ProductID),
    CONSTRAINT UQ_ProductMaster_ProductName UNIQUE (ProductName),
    CONSTRAINT UQ_ProductMaster_UPCEAN UNIQUE (UPCEAN)
);

-- frmTransfer.ProductChildUserLayoutMasters.vb:157 recognises a repeated child by "PRIMARY KEY" and this name.
CREATE TABLE ProductChildMaster (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    ChildID nvarchar(10) COLLATE NOCASE NOT NULL,
    ProductChildID nvarchar(40) COLLATE NOCASE NOT NULL,
    AccountID int DEFAULT 1,
    MatrixID int DEFAULT 0,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    MatrixListID1 int DEFAULT 0,
    MatrixListID2 int DEFAULT 0,
    Field1 nvarchar(100) COLLATE NOCASE DEFAULT '',
    SellingPrice money DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    PurchaseRate money DEFAULT 0,
    MinusPercent decimal(18,4) DEFAULT 0,
    PlusPercent decimal(18,4) DEFAULT 0,
    MRP money DEFAULT 0,
    Markup decimal(18,4) DEFAULT 0,
    Margin decimal(18,4) DEFAULT 0,
    Discount decimal(18,4) DEFAULT 0,
    CONSTRAINT PK_ProductChildMaster_1 PRIMARY KEY (ProductChildID)
);

CREATE TABLE ProductRecipeMaster (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    RecipeQuantity decimal(18,4) DEFAULT 0,
    RecipeProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    Quantity decimal(18,4) DEFAULT 1
);

-- ---------------------------------------------------------------------------------------------
-- Restaurant masters and layouts
-- ---------------------------------------------------------------------------------------------

CREATE TABLE ForcedQuestionMaster (
    ForcedQuestionID INTEGER PRIMARY KEY,
    ForcedQuestionName nvarchar(100) COLLATE NOCASE,
    EnforceAnswer int DEFAULT 0,
    NoOfChoice int DEFAULT 0,
    Answer1 nvarchar(100) COLLATE NOCASE DEFAULT '',
    Answer2 nvarchar(100) COLLATE NOCASE DEFAULT '',
    Answer3 nvarchar(100) COLLATE NOCASE DEFAULT '',
    Answer4 nvarchar(100) COLLATE NOCASE DEFAULT '',
    Answer5 nvarchar(100) COLLATE NOCASE DEFAULT '',
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE CancellationReasonMaster (
    CancellationReasonID INTEGER PRIMARY KEY,
    CancellationReasonName nvarchar(100) COLLATE NOCASE,
    ReduceInventory bit NOT NULL DEFAULT 0,
    PrintOnReceipt bit NOT NULL DEFAULT 0,
    PrintOnKOT bit NOT NULL DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0,
    CONSTRAINT UQ_CancellationReasonMaster_CancellationReasonName UNIQUE (CancellationReasonName)
);

CREATE TABLE RestMenuMaster (
    MenuID INTEGER PRIMARY KEY,
    MenuName nvarchar(100) COLLATE NOCASE,
    MenuColor int DEFAULT 0,
    MenuItemColor int DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE RestMenuChild (
    MenuID int NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    Rate money DEFAULT 0,
    KotPrinter int DEFAULT 1,
    ForcedQuestionID1 int DEFAULT 0,
    ForcedQuestionID2 int DEFAULT 0,
    ModifierID int DEFAULT 0,
    AskPrice bit NOT NULL DEFAULT 0,
    AskQty bit NOT NULL DEFAULT 0,
    MaxQty int DEFAULT 0
);

CREATE TABLE RestModifierMaster (
    ModifierID INTEGER PRIMARY KEY,
    ModifierName nvarchar(100) COLLATE NOCASE,
    ModifierColor int DEFAULT 0,
    ModifierItemColor int DEFAULT 0,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE RestModifierChild (
    ModifierID int NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    Rate money DEFAULT 0,
    KotPrinter int DEFAULT 1
);

CREATE TABLE LayoutMaster (
    LayoutID INTEGER PRIMARY KEY,
    LayoutName nvarchar(100) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

CREATE TABLE LayoutChild (
    LayoutID int NOT NULL,
    Position int NOT NULL,
    TableName nvarchar(50) COLLATE NOCASE,
    IsFixed bit NOT NULL DEFAULT 0
);

-- ---------------------------------------------------------------------------------------------
-- Purchase side. SubTotal, TaxTotal and RoundOffAmt are read (balancing updates, postings)
-- but not written by the transfers: SubTotal and TaxTotal follow the lines (triggers below the
-- sale side), RoundOffAmt keeps its default 0 until a transfer's update.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE PurchaseOrderHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    AccountID int DEFAULT 1,
    SupplierRef nvarchar(30) COLLATE NOCASE DEFAULT '',
    SupplierRefDate datetime,
    DueDate datetime,
    OtherDiscount money DEFAULT 0,
    OtherCharges money DEFAULT 0,
    BillAmount money DEFAULT 0,
    SubTotal money DEFAULT 0,
    TaxTotal money DEFAULT 0,
    RoundOffAmt money DEFAULT 0,
    PurchaseAccountID int DEFAULT 4,
    AccountSerialNumber decimal(18,4) DEFAULT 0,
    IsOpening bit NOT NULL DEFAULT 0,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_PurchaseOrderHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_PurchaseOrderHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE PurchaseOrderDetail (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    Quantity decimal(18,4) DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    SellingRate money DEFAULT 0,
    WarehouseID int DEFAULT 1,
    TaxID int DEFAULT 1,
    TaxRate decimal(18,4) DEFAULT 0,
    IncludeInRate bit NOT NULL DEFAULT 0,
    TaxID1 int DEFAULT 0,
    TaxRate1 decimal(18,4) DEFAULT 0,
    TaxAmount1 money DEFAULT 0,
    TaxID2 int DEFAULT 0,
    TaxRate2 decimal(18,4) DEFAULT 0,
    TaxAmount2 money DEFAULT 0,
    TaxID3 int DEFAULT 0,
    TaxRate3 decimal(18,4) DEFAULT 0,
    TaxAmount3 money DEFAULT 0,
    TaxID4 int DEFAULT 0,
    TaxRate4 decimal(18,4) DEFAULT 0,
    TaxAmount4 money DEFAULT 0
);

CREATE TABLE PurchaseHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    AccountID int DEFAULT 1,
    SupplierRef nvarchar(30) COLLATE NOCASE DEFAULT '',
    SupplierRefDate datetime,
    DueDate datetime,
    POSerialNumber decimal(18,4) DEFAULT 0,
    OtherDiscount money DEFAULT 0,
    OtherCharges money DEFAULT 0,
    BillAmount money DEFAULT 0,
    SubTotal money DEFAULT 0,
    TaxTotal money DEFAULT 0,
    RoundOffAmt money DEFAULT 0,
    PurchaseAccountID int DEFAULT 4,
    AccountSerialNumber decimal(18,4) DEFAULT 0,
    IsOpening bit NOT NULL DEFAULT 0,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_PurchaseHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_PurchaseHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE PurchaseDetail (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    Quantity decimal(18,4) DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    SellingRate money DEFAULT 0,
    WarehouseID int DEFAULT 1,
    TaxID int DEFAULT 1,
    TaxRate decimal(18,4) DEFAULT 0,
    IncludeInRate bit NOT NULL DEFAULT 0,
    TaxID1 int DEFAULT 0,
    TaxRate1 decimal(18,4) DEFAULT 0,
    TaxAmount1 money DEFAULT 0,
    TaxID2 int DEFAULT 0,
    TaxRate2 decimal(18,4) DEFAULT 0,
    TaxAmount2 money DEFAULT 0,
    TaxID3 int DEFAULT 0,
    TaxRate3 decimal(18,4) DEFAULT 0,
    TaxAmount3 money DEFAULT 0,
    TaxID4 int DEFAULT 0,
    TaxRate4 decimal(18,4) DEFAULT 0,
    TaxAmount4 money DEFAULT 0,
    POSerialNumber decimal(18,4) DEFAULT 0,
    DiscPercent decimal(18,4) DEFAULT 0
);

CREATE TABLE PurchaseReturnHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    AccountID int DEFAULT 1,
    SupplierRef nvarchar(30) COLLATE NOCASE DEFAULT '',
    POSerialNumber decimal(18,4) DEFAULT 0,
    OtherDiscount money DEFAULT 0,
    OtherCharges money DEFAULT 0,
    BillAmount money DEFAULT 0,
    SubTotal money DEFAULT 0,
    TaxTotal money DEFAULT 0,
    RoundOffAmt money DEFAULT 0,
    PurchaseAccountID int DEFAULT 4,
    AccountSerialNumber decimal(18,4) DEFAULT 0,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_PurchaseReturnHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_PurchaseReturnHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE PurchaseReturnDetail (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    Quantity decimal(18,4) DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    SellingRate money DEFAULT 0,
    WarehouseID int DEFAULT 1,
    TaxID int DEFAULT 1,
    TaxRate decimal(18,4) DEFAULT 0,
    IncludeInRate bit NOT NULL DEFAULT 0,
    TaxID1 int DEFAULT 0,
    TaxRate1 decimal(18,4) DEFAULT 0,
    TaxAmount1 money DEFAULT 0,
    TaxID2 int DEFAULT 0,
    TaxRate2 decimal(18,4) DEFAULT 0,
    TaxAmount2 money DEFAULT 0,
    TaxID3 int DEFAULT 0,
    TaxRate3 decimal(18,4) DEFAULT 0,
    TaxAmount3 money DEFAULT 0,
    TaxID4 int DEFAULT 0,
    TaxRate4 decimal(18,4) DEFAULT 0,
    TaxAmount4 money DEFAULT 0,
    POSerialNumber decimal(18,4) DEFAULT 0,
    DiscPercent decimal(18,4) DEFAULT 0
);

-- ---------------------------------------------------------------------------------------------
-- Sale side. Each Payment table has a foreign key to its Header: the transfers log a payment
-- whose bill did not come across by the FOREIGN KEY message (frmTransfer.SaleOrders.vb, frmTransfer.SaleReturns.vb).
-- ---------------------------------------------------------------------------------------------

CREATE TABLE SaleOrderHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    LayoutID int DEFAULT 1,
    DateTimeIn datetime,
    CustomerID nvarchar(10) COLLATE NOCASE DEFAULT '00001',
    LinkCustomerID nvarchar(10) COLLATE NOCASE DEFAULT '1',
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    BillReference nvarchar(50) COLLATE NOCASE DEFAULT '',
    OtherCharges money DEFAULT 0,
    OtherDiscount money DEFAULT 0,
    BillAmount money DEFAULT 0,
    SubTotal money DEFAULT 0,
    TaxTotal money DEFAULT 0,
    RoundOffAmt money DEFAULT 0,
    IsPrinted int DEFAULT 0,
    AccountSerialNumber decimal(18,4) DEFAULT 0,
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_SaleOrderHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_SaleOrderHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE SaleOrderDetail (
    SerialNumber decimal(18,4) NOT NULL,
    SaleType int DEFAULT 0,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    ModifierProductID nvarchar(20) COLLATE NOCASE DEFAULT '',
    Quantity decimal(18,4) DEFAULT 0,
    MRP money DEFAULT 0,
    SaleRate money DEFAULT 0,
    Remarks nvarchar(200) COLLATE NOCASE DEFAULT '',
    ProductTypeID int DEFAULT 50,
    TaxID int DEFAULT 1,
    TaxRate decimal(18,4) DEFAULT 0,
    IncludeInRate bit NOT NULL DEFAULT 0,
    TaxID1 int DEFAULT 0,
    TaxRate1 decimal(18,4) DEFAULT 0,
    TaxAmount1 money DEFAULT 0,
    TaxID2 int DEFAULT 0,
    TaxRate2 decimal(18,4) DEFAULT 0,
    TaxAmount2 money DEFAULT 0,
    TaxID3 int DEFAULT 0,
    TaxRate3 decimal(18,4) DEFAULT 0,
    TaxAmount3 money DEFAULT 0,
    TaxID4 int DEFAULT 0,
    TaxRate4 decimal(18,4) DEFAULT 0,
    TaxAmount4 money DEFAULT 0,
    DiscountProduct decimal(18,4) DEFAULT 0,
    DiscountManual decimal(18,4) DEFAULT 0,
    DiscountFinal decimal(18,4) DEFAULT 0,
    FinalSaleRate money DEFAULT 0,
    SalesPersonID int DEFAULT 1
);

CREATE TABLE SaleOrderPayment (
    SerialNumber decimal(18,4) NOT NULL,
    MOPID int DEFAULT 1,
    Amount money DEFAULT 0,
    TenderAmount money DEFAULT 0,
    ReturnAmount money DEFAULT 0,
    DocumentNo nvarchar(50) COLLATE NOCASE DEFAULT '',
    BankName nvarchar(50) COLLATE NOCASE DEFAULT '',
    RefName nvarchar(50) COLLATE NOCASE DEFAULT '',
    CONSTRAINT FK_SaleOrderPayment_SaleOrderHeader FOREIGN KEY (SerialNumber) REFERENCES SaleOrderHeader (SerialNumber) ON DELETE CASCADE
);

CREATE TABLE SaleHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    LayoutID int DEFAULT 1,
    DateTimeIn datetime,
    CustomerID nvarchar(10) COLLATE NOCASE DEFAULT '00001',
    LinkCustomerID nvarchar(10) COLLATE NOCASE DEFAULT '1',
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    BillReference nvarchar(50) COLLATE NOCASE DEFAULT '',
    OtherCharges money DEFAULT 0,
    OtherDiscount money DEFAULT 0,
    BillAmount money DEFAULT 0,
    SubTotal money DEFAULT 0,
    TaxTotal money DEFAULT 0,
    RoundOffAmt money DEFAULT 0,
    CRMPoints decimal(18,4) DEFAULT 0,
    CRMPointsToParent decimal(18,4) DEFAULT 0,
    IsPrinted int DEFAULT 0,
    SaleAccountID int DEFAULT 3,
    AccountSerialNumber decimal(18,4) DEFAULT 0,
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_SaleHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_SaleHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);
CREATE TABLE SaleDetail (
    SerialNumber decimal(18,4) NOT NULL,
    SaleType int DEFAULT 0,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    ModifierProductID nvarchar(20) COLLATE NOCASE DEFAULT '',
    Quantity decimal(18,4) DEFAULT 0,
    MRP money DEFAULT 0,
    SaleRate money DEFAULT 0,
    Remarks nvarchar(200) COLLATE NOCASE DEFAULT '',
    ProductTypeID int DEFAULT 50,
    TaxID int DEFAULT 1,
    TaxRate decimal(18,4) DEFAULT 0,
    IncludeInRate bit DEFAULT 0,
    TaxID1 int DEFAULT 0,
    TaxRate1 decimal(18,4) DEFAULT 0,
    TaxAmount1 money DEFAULT 0,
    TaxID2 int DEFAULT 0,
    TaxRate2 decimal(18,4) DEFAULT 0,
    TaxAmount2 money DEFAULT 0,
    TaxID3 int DEFAULT 0,
    TaxRate3 decimal(18,4) DEFAULT 0,
    TaxAmount3 money DEFAULT 0,
    TaxID4 int DEFAULT 0,
    TaxRate4 decimal(18,4) DEFAULT 0,
    TaxAmount4 money DEFAULT 0,
    DiscountProduct decimal(18,4) DEFAULT 0,
    DiscountManual decimal(18,4) DEFAULT 0,
    DiscountFinal decimal(18,4) DEFAULT 0,
    FinalSaleRate money DEFAULT 0,
    SalesPersonID int DEFAULT 1,
    WarehouseID int DEFAULT 1
);
CREATE TABLE SalePayment (
    SerialNumber decimal(18,4) NOT NULL,
    MOPID int DEFAULT 1,
    Amount money DEFAULT 0,
    TenderAmount money DEFAULT 0,
    ReturnAmount money DEFAULT 0,
    DocumentNo nvarchar(50) COLLATE NOCASE DEFAULT '',
    BankName nvarchar(50) COLLATE NOCASE DEFAULT '',
    RefName nvarchar(50) COLLATE NOCASE DEFAULT '',
    IsTIP bit DEFAULT 0,
    CONSTRAINT FK_SalePayment_SaleHeader FOREIGN KEY (SerialNumber) REFERENCES SaleHeader (SerialNumber) ON DELETE CASCADE
);

CREATE TABLE SaleReturnHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    LayoutID int DEFAULT 1,
    DateTimeIn datetime,
    CustomerID nvarchar(10) COLLATE NOCASE DEFAULT '00001',
    LinkCustomerID nvarchar(10) COLLATE NOCASE DEFAULT '1',
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    BillReference nvarchar(50) COLLATE NOCASE DEFAULT '',
    OtherCharges money DEFAULT 0,
    OtherDiscount money DEFAULT 0,
    BillAmount money DEFAULT 0,
    SubTotal money DEFAULT 0,
    TaxTotal money DEFAULT 0,
    RoundOffAmt money DEFAULT 0,
    CRMPoints decimal(18,4) DEFAULT 0,
    CRMPointsToParent decimal(18,4) DEFAULT 0,
    IsPrinted int DEFAULT 0,
    SaleAccountID int DEFAULT 3,
    AccountSerialNumber decimal(18,4) DEFAULT 0,
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_SaleReturnHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_SaleReturnHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);
CREATE TABLE SaleReturnDetail (
    SerialNumber decimal(18,4) NOT NULL,
    SaleType int DEFAULT 0,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    ModifierProductID nvarchar(20) COLLATE NOCASE DEFAULT '',
    Quantity decimal(18,4) DEFAULT 0,
    MRP money DEFAULT 0,
    SaleRate money DEFAULT 0,
    Remarks nvarchar(200) COLLATE NOCASE DEFAULT '',
    ProductTypeID int DEFAULT 50,
    TaxID int DEFAULT 1,
    TaxRate decimal(18,4) DEFAULT 0,
    IncludeInRate bit DEFAULT 0,
    TaxID1 int DEFAULT 0,
    TaxRate1 decimal(18,4) DEFAULT 0,
    TaxAmount1 money DEFAULT 0,
    TaxID2 int DEFAULT 0,
    TaxRate2 decimal(18,4) DEFAULT 0,
    TaxAmount2 money DEFAULT 0,
    TaxID3 int DEFAULT 0,
    TaxRate3 decimal(18,4) DEFAULT 0,
    TaxAmount3 money DEFAULT 0,
    TaxID4 int DEFAULT 0,
    TaxRate4 decimal(18,4) DEFAULT 0,
    TaxAmount4 money DEFAULT 0,
    DiscountProduct decimal(18,4) DEFAULT 0,
    DiscountManual decimal(18,4) DEFAULT 0,
    DiscountFinal decimal(18,4) DEFAULT 0,
    FinalSaleRate money DEFAULT 0,
    SalesPersonID int DEFAULT 1,
    WarehouseID int DEFAULT 1
);
CREATE TABLE SaleReturnPayment (
    SerialNumber decimal(18,4) NOT NULL,
    MOPID int DEFAULT 1,
    Amount money DEFAULT 0,
    TenderAmount money DEFAULT 0,
    ReturnAmount money DEFAULT 0,
    DocumentNo nvarchar(50) COLLATE NOCASE DEFAULT '',
    BankName nvarchar(50) COLLATE NOCASE DEFAULT '',
    RefName nvarchar(50) COLLATE NOCASE DEFAULT '',
    IsTIP bit DEFAULT 0,
    CONSTRAINT FK_SaleReturnPayment_SaleReturnHeader FOREIGN KEY (SerialNumber) REFERENCES SaleReturnHeader (SerialNumber) ON DELETE CASCADE
);

-- A bill's totals follow its lines: TaxTotal is the sum of the lines' tax amounts (the postings
-- balance with it). On the purchase side SubTotal is the sum of quantity times cost, so that
-- BillAmount = SubTotal + TaxTotal + OtherCharges - OtherDiscount (the balancing updates); on
-- the sale side it is the lines' amounts with their tax, so that RoundOffAmt = BillAmount -
-- SubTotal is the round-off (a rate that includes its tax carries it already).

CREATE TRIGGER PurchaseOrderDetail_Totals AFTER INSERT ON PurchaseOrderDetail BEGIN
    UPDATE PurchaseOrderHeader SET SubTotal = (SELECT SUM(Quantity * PurchaseCost) FROM PurchaseOrderDetail WHERE SerialNumber = NEW.SerialNumber),
        TaxTotal = (SELECT SUM(TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4) FROM PurchaseOrderDetail WHERE SerialNumber = NEW.SerialNumber)
    WHERE SerialNumber = NEW.SerialNumber;
END;

CREATE TRIGGER PurchaseDetail_Totals AFTER INSERT ON PurchaseDetail BEGIN
    UPDATE PurchaseHeader SET SubTotal = (SELECT SUM(Quantity * PurchaseCost) FROM PurchaseDetail WHERE SerialNumber = NEW.SerialNumber),
        TaxTotal = (SELECT SUM(TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4) FROM PurchaseDetail WHERE SerialNumber = NEW.SerialNumber)
    WHERE SerialNumber = NEW.SerialNumber;
END;

CREATE TRIGGER PurchaseReturnDetail_Totals AFTER INSERT ON PurchaseReturnDetail BEGIN
    UPDATE PurchaseReturnHeader SET SubTotal = (SELECT SUM(Quantity * PurchaseCost) FROM PurchaseReturnDetail WHERE SerialNumber = NEW.SerialNumber),
        TaxTotal = (SELECT SUM(TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4) FROM PurchaseReturnDetail WHERE SerialNumber = NEW.SerialNumber)
    WHERE SerialNumber = NEW.SerialNumber;
END;

CREATE TRIGGER SaleOrderDetail_Totals AFTER INSERT ON SaleOrderDetail BEGIN
    UPDATE SaleOrderHeader SET SubTotal = (SELECT SUM(Quantity * FinalSaleRate + CASE WHEN IncludeInRate = 1 THEN 0 ELSE TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4 END) FROM SaleOrderDetail WHERE SerialNumber = NEW.SerialNumber),
        TaxTotal = (SELECT SUM(TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4) FROM SaleOrderDetail WHERE SerialNumber = NEW.SerialNumber)
    WHERE SerialNumber = NEW.SerialNumber;
END;

CREATE TRIGGER SaleDetail_Totals AFTER INSERT ON SaleDetail BEGIN
    UPDATE SaleHeader SET SubTotal = (SELECT SUM(Quantity * FinalSaleRate + CASE WHEN IncludeInRate = 1 THEN 0 ELSE TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4 END) FROM SaleDetail WHERE SerialNumber = NEW.SerialNumber),
        TaxTotal = (SELECT SUM(TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4) FROM SaleDetail WHERE SerialNumber = NEW.SerialNumber)
    WHERE SerialNumber = NEW.SerialNumber;
END;

CREATE TRIGGER SaleReturnDetail_Totals AFTER INSERT ON SaleReturnDetail BEGIN
    UPDATE SaleReturnHeader SET SubTotal = (SELECT SUM(Quantity * FinalSaleRate + CASE WHEN IncludeInRate = 1 THEN 0 ELSE TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4 END) FROM SaleReturnDetail WHERE SerialNumber = NEW.SerialNumber),
        TaxTotal = (SELECT SUM(TaxAmount1 + TaxAmount2 + TaxAmount3 + TaxAmount4) FROM SaleReturnDetail WHERE SerialNumber = NEW.SerialNumber)
    WHERE SerialNumber = NEW.SerialNumber;
END;

-- ---------------------------------------------------------------------------------------------
-- Stock vouchers
-- ---------------------------------------------------------------------------------------------

CREATE TABLE PhysicalStockHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    WarehouseID int DEFAULT 1,
    CompareID int DEFAULT 75,
    StatusID int DEFAULT 127,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_PhysicalStockHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_PhysicalStockHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE PhysicalStockDetail (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    Quantity decimal(18,4) DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    SaleRate money DEFAULT 0
);

CREATE TABLE ProdConsHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    CreateLocationID int DEFAULT 1,
    LocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_ProdConsHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_ProdConsHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE ProdConsDetail (
    SerialNumber decimal(18,4) NOT NULL,
    IsProduction int DEFAULT 0,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    Quantity decimal(18,4) DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    SellingRate money DEFAULT 0,
    WarehouseID int DEFAULT 1
);

CREATE TABLE StockTransferHeader (
    SerialNumber decimal(18,4) NOT NULL,
    VoucherDate datetime,
    VchIDPrefix nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchIDYMD nvarchar(20) COLLATE NOCASE DEFAULT '',
    VchNumber bigint DEFAULT 0,
    VoucherID int,
    Narration nvarchar(500) COLLATE NOCASE DEFAULT '',
    FromLocationID int DEFAULT 1,
    FromWarehouseID int DEFAULT 1,
    ToLocationID int DEFAULT 1,
    ToWarehouseID int DEFAULT 1,
    CreateLocationID int DEFAULT 1,
    ModifyLocationID int DEFAULT 1,
    UserID int DEFAULT 1,
    CONSTRAINT PK_StockTransferHeader PRIMARY KEY (SerialNumber),
    CONSTRAINT UQ_StockTransferHeader_VchID UNIQUE (VoucherID, VchIDPrefix, VchIDYMD, VchNumber)
);

CREATE TABLE StockTransferDetail (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    LocationCode nvarchar(3) COLLATE NOCASE DEFAULT '001',
    Quantity decimal(18,4) DEFAULT 0,
    PurchaseCost money DEFAULT 0,
    FromLocationID int DEFAULT 1,
    FromWarehouseID int DEFAULT 1,
    ToLocationID int DEFAULT 1,
    ToWarehouseID int DEFAULT 1
);

-- =============================================================================================
-- Fixed rows
-- =============================================================================================

-- FindDatabases lists a database only when its Server table has a 'Server' or 'Client' row;
-- CheckFr6CountData reads LocationID from OPOSMaster cross Server.
INSERT INTO Server (ServerClient, DatabaseVersion, LocationID) VALUES ('Server', 300, 1);

-- Voucher numbering: FormatID values are the OptionResult numbers Yearly, Monthly, Daily.
INSERT INTO FormatMaster (FormatID, FormatType) VALUES (17, 'Yearly');
INSERT INTO FormatMaster (FormatID, FormatType) VALUES (18, 'Monthly');
INSERT INTO FormatMaster (FormatID, FormatType) VALUES (19, 'Daily');

-- Voucher options read by TransferDataToAccount through GetOptionData: each child element is
-- named by five letters and the option number. 806 SeparateEntryforOtherDiscAndChgs = 58 (No),
-- 800 OtherDiscountAccount = 12, 802 OtherChargesAccount = 13, 804 RoundOffAccount = 14,
-- 395 TIPAccountID = 10. OptionTypeID: 77 sales, 79 purchase, 80 purchase return,
-- 128 sales return, 139 sale order.
INSERT INTO OptionChild (OptionID, OptionTypeID, OptionData) VALUES (1, 79, '<Options><Field806>58</Field806><Field800>12</Field800><Field802>13</Field802><Field804>14</Field804></Options>');
INSERT INTO OptionChild (OptionID, OptionTypeID, OptionData) VALUES (2, 80, '<Options><Field806>58</Field806><Field800>12</Field800><Field802>13</Field802><Field804>14</Field804></Options>');
INSERT INTO OptionChild (OptionID, OptionTypeID, OptionData) VALUES (3, 77, '<Options><Field806>58</Field806><Field800>12</Field800><Field802>13</Field802><Field804>14</Field804><Field395>10</Field395></Options>');
INSERT INTO OptionChild (OptionID, OptionTypeID, OptionData) VALUES (4, 128, '<Options><Field806>58</Field806><Field800>12</Field800><Field802>13</Field802><Field804>14</Field804><Field395>10</Field395></Options>');
INSERT INTO OptionChild (OptionID, OptionTypeID, OptionData) VALUES (5, 139, '<Options><Field806>58</Field806><Field800>12</Field800><Field802>13</Field802><Field804>14</Field804></Options>');

-- Vouchers. The transfers write these VoucherIDs as constants: 3 and 5 (dues, receipts,
-- credit notes), 6 (adjusted credit notes), 8 opening stock, 9 physical stock, 10 production,
-- 11 purchase order, 12 purchase, 13 purchase return, 14 sale order, 16 sale, 17 sale return,
-- 18 stock transfer. Old account vouchers are matched by VoucherName ('Opening' becomes
-- 'Opening Balance'), and 3 and 4 are then turned into 5. VoucherTypeID follows the
-- VoucherType enumeration.
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (1, 'Contra', 1, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (2, 'Payment', 6, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (3, 'Cash Receipt', 5, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (4, 'Bank Receipt', 5, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (5, 'Receipt', 5, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (6, 'Journal', 4, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (7, 'Opening Balance', 17, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (8, 'Opening Stock', 16, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (9, 'Physical Stock', 7, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (10, 'Production', 8, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (11, 'Purchase Order', 9, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (12, 'Purchase', 10, 1);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (13, 'Purchase Return', 11, 2);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (14, 'Sale Order', 12, 5);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (15, 'Counter Sale', 13, 3);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (16, 'Sale', 13, 3);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (17, 'Sale Return', 14, 4);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (18, 'Stock Transfer', 15, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (19, 'Credit Note', 2, 0);
INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID, VoucherOptionID) VALUES (20, 'Debit Note', 3, 0);

-- One row for each TableName/FieldName the program numbers or resets (UpdateAutoNumber,
-- GenerateSerialNumber).
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('TransactionMaster', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('PurchaseOrderHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('PurchaseHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('PurchaseReturnHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('SaleOrderHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('SaleHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('SaleReturnHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('StockTransferHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('PhysicalStockHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('ProdConsHeader', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('RestKOT', 'SerialNumber', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('OutBoxData', 'ID', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('CustomerFeedback', 'FeedbackId', 0);
INSERT INTO AutoNumber (TableName, FieldName, LastNumber) VALUES ('CustomerPointRedeem', 'RedeemID', 0);

-- Places. '[None]' is the name ReturnFieldIdFromFR6 looks for when a name is empty.
INSERT INTO CountryMaster (CountryID, CountryName, IsFixed) VALUES (1, '[None]', 1);
INSERT INTO StateMaster (StateID, StateName, CountryID, IsFixed) VALUES (1, '[None]', 1, 1);
INSERT INTO CityMaster (CityID, CityName, StateID, IsFixed) VALUES (1, '[None]', 1, 1);

INSERT INTO LocationMaster (LocationID, LocationName, PrintName, CompanyName, LocationCode, CityID, StateID, FinancialYear, BookBegin)
    VALUES (1, 'Head Office', 'Head Office', '', '001', 1, 1, '2026-04-01 00:00:00', '2026-04-01 00:00:00');
INSERT INTO CurrencyMaster (CurrencyID, CurrencyName, IsFixed) VALUES (1, 'Local Currency', 1);
INSERT INTO OPOSMaster (OPOSID, OPOSName, LocationID) VALUES (1, '[None]', 1);

INSERT INTO DesignationMaster (DesignationID, DesignationName, BackDays, PostDays, IsFixed) VALUES (1, 'Administrator', 999, 999, 1);
INSERT INTO DesignationChild (DesignationID, ApplicationID, ApplicationWeight) VALUES (1, 1, 1);
INSERT INTO DesignationChild (DesignationID, ApplicationID, ApplicationWeight) VALUES (1, 2, 1);
INSERT INTO DesignationChild (DesignationID, ApplicationID, ApplicationWeight) VALUES (1, 3, 1);
INSERT INTO UserMaster (UserID, UserName, PrintName, Password, DesignationID, OptionID, IsFixed) VALUES (1, 'Admin', 'Admin', '', 1, 3, 1);

-- Account groups: 1-4 are the primary groups (the old GroupType becomes ParentGroupID);
-- 8 takes the customer accounts made by TransferReceipt.
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (1, 'Assets', 1, 1, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (2, 'Liabilities', 2, 2, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (3, 'Income', 3, 3, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (4, 'Expenses', 4, 4, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (5, 'Current Assets', 1, 1, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (6, 'Cash-in-Hand', 5, 1, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (7, 'Bank Accounts', 5, 1, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (8, 'Sundry Debtors', 5, 1, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (9, 'Sundry Creditors', 2, 2, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (10, 'Duties & Taxes', 2, 2, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (11, 'Sales Accounts', 3, 3, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (12, 'Purchase Accounts', 4, 4, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (13, 'Indirect Income', 3, 3, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (14, 'Indirect Expenses', 4, 4, 1);
INSERT INTO GroupMaster (GroupID, GroupName, ParentGroupID, GroupTypeID, IsFixed) VALUES (15, 'Stock-in-Hand', 5, 1, 1);

INSERT INTO CostCenterMaster (CostCenterID, CostCenterName, IsFixed) VALUES (1, '[None]', 1);

-- Ledgers the code writes as constants: 1 fallback and cash, 2 customers (CustomerMaster,
-- dues), 3 sale fallback, 4 purchase fallback, 9 sale order advance ('SO Adjust'), 10 tip,
-- 12 other discount, 13 other charges, 14 round off, 51 credit notes, 52 opening stock.
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (1, 'Cash', 6, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, BillWiseDetail, IsFixed) VALUES (2, 'Due From Customer', 8, 1, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (3, 'Sales', 11, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (4, 'Purchase', 12, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (5, 'Prepaid Card', 9, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (6, 'Sales Return', 11, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (7, 'Purchase Return', 12, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (8, 'Discount Received', 13, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, BillWiseDetail, IsFixed) VALUES (9, 'Advance Against Sale Order', 9, 1, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (10, 'Tips', 9, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (11, 'Credit Card Receivable', 5, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (12, 'Discount Allowed', 14, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (13, 'Other Charges', 13, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (14, 'Round Off', 14, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, BillWiseDetail, IsFixed) VALUES (51, 'Credit Note Issued', 9, 1, 1);
INSERT INTO AccountMaster (AccountID, AccountName, GroupID, IsFixed) VALUES (52, 'Opening Stock', 15, 1);

-- Payment mode 1 is the fallback for every unmatched old mode (ISNULL(M6.MOPID, 1)).
INSERT INTO ModeOfPayment (MOPID, MOPName, MOPTypeID, AccountID) VALUES (1, 'Cash', 1, 1);

INSERT INTO CustomerTypeMaster (CustomerTypeID, CustomerTypeName, IsFixed) VALUES (1, '[None]', 1);
INSERT INTO PriceListMaster (PriceListID, PriceListName, IsFixed) VALUES (1, '[None]', 1);
INSERT INTO CardTypeMaster (CardTypeID, CardTypeName, IsFixed) VALUES (1, '[None]', 1);
INSERT INTO PrincipalCompanyMaster (PrincipalCompanyID, PrincipalCompanyName) VALUES (1, '[None]');
INSERT INTO SalesPersonMaster (SalesPersonID, SalesPersonName) VALUES (1, '[None]');
-- Customer '00001' is the fallback customer (ISNULL(C6.CustomerID, '00001')); new customers
-- start at '00002'.
INSERT INTO CustomerMaster (CustomerID, SalutationID, FirstName, LastName, CardID, CustomerTypeID, CardTypeID, AccountID, LinkID, PriceListID, CityID, StateID, CountryID, IsFixed)
    VALUES ('00001', 82, 'Cash Customer', '', '00001', 1, 1, 2, '00001', 1, 1, 1, 1, 1);

INSERT INTO WarehouseMaster (WarehouseID, WarehouseName, PrintName, IsFixed) VALUES (1, '[None]', '[None]', 1);
INSERT INTO BrandMaster (BrandID, BrandName, PrincipalCompanyID, IsFixed) VALUES (1, '[None]', 1, 1);
INSERT INTO DepartmentMaster (DepartmentID, DepartmentName, IsFixed) VALUES (1, '[None]', 1);
INSERT INTO ProductGroupMaster (ProductGroupID, ProductGroupName, DepartmentID, IsFixed) VALUES (1, '[None]', 1, 1);
INSERT INTO SubGroupMaster (SubGroupID, SubGroupName, ProductGroupID, MatrixID, TaxIDSale, IsFixed) VALUES (1, '[None]', 1, 1, 1, 1);
INSERT INTO MatrixMaster (MatrixID, MatrixName, IsFixed) VALUES (1, '[None]', 1);
INSERT INTO TaxMaster (TaxID, TaxName, TaxValue, IncludeInRate, IsFixed) VALUES (1, '[None]', 0, 0, 1);
INSERT INTO UnitMaster (UnitID, UnitName, FormalName, IsFixed) VALUES (1, 'Nos', 'Numbers', 1);

-- Bills are written with LayoutID 1.
INSERT INTO LayoutMaster (LayoutID, LayoutName, IsFixed) VALUES (1, 'Default', 1);

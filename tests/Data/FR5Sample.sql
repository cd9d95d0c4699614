-- Sample source (FR5) database for the tests. SQLite dialect (sqlite3 3.40).
-- Declared types are SQL Server type names; text columns compare case-insensitively;
-- dates are text 'yyyy-MM-dd HH:mm:ss'. TempID -1 marks a live row, 1 a deleted one.
-- Flags that the transfers paste unquoted into SQL text are int, not bit.
-- Transactions are dated inside 2026-01-01 .. 2026-06-30, except TransactionMaster 5 and
-- PurchaseHeader 205.0001 (2025-12-10). Names that the template already holds: group
-- 'Sundry Debtors' and 'Sundry Creditors', accounts 'Cash', 'Sales', 'Purchase', payment mode
-- 'Cash', unit 'Nos', user 'Admin'. MemoIDs come as 'A/B/C/n', 'n' and 'OPENING'.

-- ---------------------------------------------------------------------------------------------
-- Company, server, printers
-- ---------------------------------------------------------------------------------------------

CREATE TABLE Server (
    ServerClient nvarchar(10) COLLATE NOCASE NOT NULL,
    DatabaseVersion int NOT NULL
);
INSERT INTO Server VALUES ('Server', 215);

CREATE TABLE CompanyMaster (
    CompanyCode nvarchar(4) COLLATE NOCASE NOT NULL PRIMARY KEY,
    CompanyName nvarchar(100) COLLATE NOCASE,
    UseMultiLocation bit,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    Address1 nvarchar(200) COLLATE NOCASE,
    Address2 nvarchar(200) COLLATE NOCASE,
    PinCode nvarchar(20) COLLATE NOCASE,
    Phone nvarchar(50) COLLATE NOCASE,
    Email nvarchar(100) COLLATE NOCASE,
    PanNo nvarchar(50) COLLATE NOCASE,
    CSTNo nvarchar(50) COLLATE NOCASE,
    FinancialYear datetime,
    BookBegin datetime
);
INSERT INTO CompanyMaster VALUES ('0001', 'Sample Traders', 0, '0001', '1 Main Road', 'Market Area', '100001', '555-0100', 'info@example.com', 'PAN0001', 'CST0001', '2026-01-01 00:00:00', '2026-01-01 00:00:00');

CREATE TABLE sysPrinterMaster (
    PrinterID int NOT NULL PRIMARY KEY,
    PrinterName nvarchar(100) COLLATE NOCASE
);
INSERT INTO sysPrinterMaster VALUES (1, 'Kitchen Printer'), (2, 'Bar Printer');

-- ---------------------------------------------------------------------------------------------
-- Master set 1
-- ---------------------------------------------------------------------------------------------

CREATE TABLE RateType (
    RateTypeID int NOT NULL PRIMARY KEY,
    RateTypeName nvarchar(50) COLLATE NOCASE
);
INSERT INTO RateType VALUES (1, '[NONE]'), (2, 'Retail'), (3, 'Wholesale');

CREATE TABLE CRMSchemeMaster (
    SchemeID int NOT NULL PRIMARY KEY,
    SchemeName nvarchar(100) COLLATE NOCASE,
    DateFrom datetime,
    DateTo datetime,
    TempID int
);
INSERT INTO CRMSchemeMaster VALUES
    (1, 'Summer Offer', '2026-04-01 00:00:00', '2026-06-30 00:00:00', -1),
    (2, 'Festival Offer', '2026-02-01 00:00:00', '2026-02-28 00:00:00', -1),
    (3, 'Old Offer', '2025-01-01 00:00:00', '2025-01-31 00:00:00', 1);

CREATE TABLE TaxTypeMaster (
    TaxTypeID int NOT NULL PRIMARY KEY,
    TaxTypeName nvarchar(50) COLLATE NOCASE
);
INSERT INTO TaxTypeMaster VALUES (1, 'VAT'), (2, 'Service Tax');

CREATE TABLE SizeMaster (
    SizeID int NOT NULL PRIMARY KEY,
    SizeName nvarchar(50) COLLATE NOCASE
);
INSERT INTO SizeMaster VALUES (1, '[NONE]'), (2, 'Small'), (3, 'Large');

CREATE TABLE Color (
    ColorID int NOT NULL PRIMARY KEY,
    ColorName nvarchar(50) COLLATE NOCASE
);
INSERT INTO Color VALUES (1, '[NONE]'), (2, 'Red'), (3, 'Blue');

CREATE TABLE CostCentre (
    CentreID int NOT NULL PRIMARY KEY,
    CostCentreName nvarchar(100) COLLATE NOCASE,
    TempID int
);
INSERT INTO CostCentre VALUES (1, '[NONE]', -1), (2, 'Store', -1), (3, 'Office', -1), (4, 'Warehouse Desk', -1);

CREATE TABLE CRMCardType (
    CardType int NOT NULL PRIMARY KEY,
    CardName nvarchar(50) COLLATE NOCASE,
    TempID int
);
INSERT INTO CRMCardType VALUES (1, 'Silver', -1), (2, 'Gold', -1);

CREATE TABLE StateMaster (
    StateID int NOT NULL PRIMARY KEY,
    StateName nvarchar(100) COLLATE NOCASE,
    CountryName nvarchar(100) COLLATE NOCASE
);
INSERT INTO StateMaster VALUES (1, '[NONE]', '[NONE]'), (2, 'North State', 'Northland'), (3, 'South State', 'Northland');

CREATE TABLE CityMaster (
    CityID int NOT NULL PRIMARY KEY,
    CityName nvarchar(100) COLLATE NOCASE,
    StateID int
);
INSERT INTO CityMaster VALUES (1, '[NONE]', 1), (2, 'Alpha City', 2), (3, 'Beta Town', 3);

-- GroupType 1-4 is the primary group; GroupChild gives a parent group.
CREATE TABLE GroupMaster (
    GroupCode int NOT NULL PRIMARY KEY,
    GroupDescription nvarchar(100) COLLATE NOCASE,
    GroupType int,
    TempID int
);
INSERT INTO GroupMaster VALUES
    (1, 'Sundry Debtors', 1, -1),
    (2, 'Local Suppliers', 2, -1),
    (3, 'Sundry Creditors', 2, -1),
    (4, 'Shop Expenses', 4, -1),
    (5, 'Closed Group', 4, 1);

CREATE TABLE GroupChild (
    GroupCode int NOT NULL,
    ParentGroupCode int
);
INSERT INTO GroupChild VALUES (2, 3), (4, 0);

CREATE TABLE WarehouseMaster (
    WarehouseID nvarchar(4) COLLATE NOCASE NOT NULL PRIMARY KEY,
    WarehouseName nvarchar(100) COLLATE NOCASE,
    PrintName nvarchar(100) COLLATE NOCASE,
    Address1 nvarchar(200) COLLATE NOCASE,
    Address2 nvarchar(200) COLLATE NOCASE,
    Address3 nvarchar(200) COLLATE NOCASE,
    City nvarchar(100) COLLATE NOCASE,
    PinCode nvarchar(20) COLLATE NOCASE,
    State nvarchar(100) COLLATE NOCASE,
    Phone nvarchar(50) COLLATE NOCASE,
    OtherInformation nvarchar(200) COLLATE NOCASE,
    CSTNo nvarchar(50) COLLATE NOCASE,
    VATNo nvarchar(50) COLLATE NOCASE,
    LSTNo nvarchar(50) COLLATE NOCASE,
    TempID int
);
INSERT INTO WarehouseMaster VALUES
    ('0001', 'Main Store', 'Main Store', '1 Main Road', '', '', 'Alpha City', '100001', 'North State', '555-0100', '', 'CST1', 'VAT1', 'LST1', -1),
    ('0002', 'Back Store', 'Back Store', '2 Side Road', '', '', NULL, '100002', NULL, '555-0101', '', '', '', '', -1),
    ('0003', '[NONE]', '[NONE]', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, -1);

-- ---------------------------------------------------------------------------------------------
-- Master set 2
-- ---------------------------------------------------------------------------------------------

CREATE TABLE AccountMaster (
    AccountCode int NOT NULL PRIMARY KEY,
    Name nvarchar(100) COLLATE NOCASE,
    CityID int,
    StateID int,
    Country nvarchar(100) COLLATE NOCASE,
    GCode int,
    add1 nvarchar(200) COLLATE NOCASE,
    add2 nvarchar(200) COLLATE NOCASE,
    add3 nvarchar(200) COLLATE NOCASE,
    Phone_O nvarchar(50) COLLATE NOCASE,
    Email nvarchar(100) COLLATE NOCASE,
    Website nvarchar(100) COLLATE NOCASE,
    CreditDays int,
    costcenterR int,
    BillWiseDetails int,
    TempID int
);
INSERT INTO AccountMaster VALUES
    (1, 'Cash', NULL, NULL, NULL, 1, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, 0, -1),
    (2, 'Sales', NULL, NULL, NULL, 4, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, 0, -1),
    (3, 'Purchase', NULL, NULL, NULL, 4, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, 0, -1),
    (4, 'Acme Supplies', 2, 2, 'Northland', 2, '5 Trade Street', 'Unit 2', '', '555-0200', 'acme@example.com', '', 30, 2, 1, -1),
    (5, 'Beta Wholesale', 3, 3, 'Northland', 3, '9 Market Lane', '', '', '555-0300', '', '', 15, 0, 1, -1),
    (6, 'VAT Payable', NULL, NULL, NULL, 3, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, 0, -1),
    (7, 'City Bank', 2, 2, 'Northland', 1, 'Bank Street', '', '', '', '', '', 0, NULL, 0, -1),
    (8, 'John Carter', 2, 2, 'Northland', 1, '12 Elm Street', '', '', '555-0400', '', '', 0, NULL, 1, -1),
    (9, 'Gamma Traders', NULL, NULL, NULL, 9, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, 0, -1);

CREATE TABLE ModeOfPayment (
    ModeOfPaymentID int NOT NULL PRIMARY KEY,
    ModeOfPaymentName nvarchar(50) COLLATE NOCASE,
    AccountCode int,
    isCustomerInfoReq int,
    isDocNoReq int,
    IsBankNameReq int,
    CRMPoints decimal(18,4)
);
INSERT INTO ModeOfPayment VALUES (1, 'Cash', 1, 0, 0, 0, 0), (2, 'Card', 7, 0, 1, 1, 0), (3, 'SO Adjust', 1, 0, 0, 0, 0),
    (5, 'Cheque', 1, 0, 1, 1, 0);

CREATE TABLE ModeOfPaymentChild (
    ModeOfPaymentId int NOT NULL,
    DenominationName nvarchar(50) COLLATE NOCASE,
    DenominationValue decimal(18,4),
    DenominationPicture nvarchar(255) COLLATE NOCASE
);
INSERT INTO ModeOfPaymentChild VALUES (1, 'Hundred', 100, ''), (1, 'Fifty', 50, ''),
    (5, 'Leaf', 1, '');

-- Category 4 customer, 2 principal company, 32 sales person.
CREATE TABLE Entity (
    EntityCode int NOT NULL PRIMARY KEY,
    Category int,
    Name nvarchar(100) COLLATE NOCASE,
    Company nvarchar(100) COLLATE NOCASE,
    CardID nvarchar(30) COLLATE NOCASE,
    Title nvarchar(20) COLLATE NOCASE,
    CardType int,
    AccountCode int,
    CityID int,
    StateID int,
    Country nvarchar(100) COLLATE NOCASE,
    DOB datetime,
    DOA datetime,
    SpouseName nvarchar(100) COLLATE NOCASE,
    Add1 nvarchar(200) COLLATE NOCASE,
    Add2 nvarchar(200) COLLATE NOCASE,
    Add3 nvarchar(200) COLLATE NOCASE,
    PinCode nvarchar(20) COLLATE NOCASE,
    Phone_O nvarchar(50) COLLATE NOCASE,
    MobileNo nvarchar(50) COLLATE NOCASE,
    Fax nvarchar(50) COLLATE NOCASE,
    Email nvarchar(100) COLLATE NOCASE,
    Website nvarchar(100) COLLATE NOCASE,
    OtherInfo nvarchar(200) COLLATE NOCASE,
    SaleNotes nvarchar(200) COLLATE NOCASE,
    Today datetime,
    Commission decimal(18,4),
    CommissionValue money
);
INSERT INTO Entity VALUES
    (1, 4, 'John Carter', 'Carter & Sons', 'C001', 'Mr.', 2, 8, 2, 2, 'Northland', '1980-05-15 00:00:00', '2005-11-20 00:00:00', 'Ann Carter', '12 Elm Street', '', '', '100001', '555-0400', '555-0401', '', 'john@example.com', '', '', '', '2026-01-02 00:00:00', 0, 0),
    (2, 4, 'Mary Stone', '', 'C002', 'Mrs.', 1, NULL, 3, 3, 'Northland', '1975-03-03 00:00:00', '1999-06-06 00:00:00', '', '4 Oak Avenue', '', '', '100002', '', '555-0501', '', '', '', '', '', '2026-01-03 00:00:00', 0, 0),
    (3, 2, 'Global Brands Ltd', '', 'PC01', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, '', '', '', '', '', '', '', '', '', '', '', '', '2026-01-01 00:00:00', 0, 0),
    (4, 2, 'Prime Foods', '', 'PC02', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, '', '', '', '', '', '', '', '', '', '', '', '', '2026-01-01 00:00:00', 0, 0),
    (5, 32, 'Sam Seller', '', 'SP01', 'SS', NULL, NULL, NULL, NULL, NULL, NULL, NULL, '', '', '', '', '', '', '', '', '', '', '', '', '2026-01-01 00:00:00', 2, 0),
    (6, 32, 'Tina Trader', '', 'SP02', 'TT', NULL, NULL, NULL, NULL, NULL, NULL, NULL, '', '', '', '', '', '', '', '', '', '', '', '', '2026-01-01 00:00:00', 1.5, 10),
    (7, 4, 'Bob Late', '', 'C003', 'Mr.', 1, NULL, NULL, NULL, NULL, '1985-07-04 00:00:00', '2095-01-01 00:00:00', '', '', '', '', '', '', '', '', '', '', '', '', '2026-01-04 00:00:00', 0, 0),
    (8, 4, 'Ann Early', '', 'C004', 'Mrs.', 1, NULL, NULL, NULL, NULL, NULL, '2090-06-01 00:00:00', '', '', '', '', '', '', '', '', '', '', '', '', '2026-01-05 00:00:00', 0, 0);

CREATE TABLE CRMPointRedeem (
    EntityCode int NOT NULL,
    PointsRedeemed decimal(18,4),
    TempID int
);
INSERT INTO CRMPointRedeem VALUES (1, 10, -1), (2, 5, -1);

CREATE TABLE brand (
    BrandID int NOT NULL PRIMARY KEY,
    BrandName nvarchar(100) COLLATE NOCASE,
    EntityCode int,
    Commission decimal(18,4),
    AreaAllotted decimal(18,4)
);
INSERT INTO brand VALUES (1, '[NONE]', NULL, NULL, NULL), (2, 'Sunny', 3, 0, 0), (3, 'Fresh', 4, 1, 0);

CREATE TABLE MatrixMaster (
    Id int NOT NULL PRIMARY KEY,
    MatrixDescription nvarchar(100) COLLATE NOCASE,
    TempID int
);
INSERT INTO MatrixMaster VALUES (1, '[NONE]', -1), (2, 'Size-Colour', -1);

CREATE TABLE Department (
    DepartmentID int NOT NULL PRIMARY KEY,
    DepartmentName nvarchar(100) COLLATE NOCASE,
    AreaAllotted decimal(18,4)
);
INSERT INTO Department VALUES (1, '[NONE]', 0), (2, 'Grocery', 0), (3, 'Clothing', 0);

CREATE TABLE ProductGroup (
    GroupID int NOT NULL PRIMARY KEY,
    GroupName nvarchar(100) COLLATE NOCASE,
    DepartmentID int,
    AreaAllotted decimal(18,4)
);
INSERT INTO ProductGroup VALUES (1, '[NONE]', 1, 0), (2, 'Beverages', 2, 0), (3, 'Shirts', 3, 0);

-- A negative TaxValue means the tax is included in the rate.
CREATE TABLE TaxMaster (
    TaxID int NOT NULL PRIMARY KEY,
    TaxName nvarchar(50) COLLATE NOCASE,
    TaxValue decimal(18,4),
    TempID int
);
INSERT INTO TaxMaster VALUES (1, '[NONE]', 0, -1), (2, 'VAT 5%', 5, -1), (3, 'VAT 12.5% Incl', -12.5, -1);

-- The transfer reads TaxValue and UserInputValue by position (tc.* columns 3 and 4).
CREATE TABLE TaxChild (
    TaxChildID int NOT NULL PRIMARY KEY,
    TaxID int,
    AccountCode int,
    TaxValue decimal(18,4),
    UserInputValue decimal(18,4)
);
INSERT INTO TaxChild VALUES (1, 2, 6, 5, 5), (2, 3, 6, -12.5, 12.5);

-- DisplayAtPOS: character n is '1' when the group shows on menu or modifier n.
CREATE TABLE SubGroup (
    SubGroupID int NOT NULL PRIMARY KEY,
    SubGroupName nvarchar(100) COLLATE NOCASE,
    GroupID int,
    MatrixID int,
    TaxID int,
    Commission decimal(18,4),
    AreaAllotted decimal(18,4),
    DisplayAtPOS nvarchar(20) COLLATE NOCASE
);
INSERT INTO SubGroup VALUES
    (1, '[NONE]', 1, 1, 1, 0, 0, '000'),
    (2, 'Soft Drinks', 2, 1, 2, 0, 0, '110'),
    (3, 'Formal Shirts', 3, 2, 3, NULL, 0, '010'),
    (4, 'Caps', 0, 0, NULL, 0, 0, '000');

CREATE TABLE Units (
    UnitID int NOT NULL PRIMARY KEY,
    UnitName nvarchar(50) COLLATE NOCASE
);
INSERT INTO Units VALUES (1, 'Nos'), (2, 'Kg');

-- ---------------------------------------------------------------------------------------------
-- Master set 3
-- ---------------------------------------------------------------------------------------------

CREATE TABLE ProductMaster (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL PRIMARY KEY,
    ProductDescription nvarchar(100) COLLATE NOCASE,
    PrintDescription nvarchar(100) COLLATE NOCASE,
    BrandID int,
    DepartmentID int,
    MatrixID int,
    GroupID int,
    SubGroupID int,
    TaxID int,
    UnitID int,
    UPCEAN nvarchar(30) COLLATE NOCASE,
    PrintBarcode int,
    Picture1 nvarchar(255) COLLATE NOCASE,
    Picture2 nvarchar(255) COLLATE NOCASE,
    ReOrderLevel decimal(18,4),
    SafetyLevel decimal(18,4),
    ReOrderQuantity decimal(18,4),
    MinOrderQuantity decimal(18,4),
    Discount decimal(18,4),
    AskPrice int,
    AskQuantity int,
    ProductRemarks nvarchar(255) COLLATE NOCASE,
    UseFIFO int,
    SalePrice money,
    UserDefinedCode nvarchar(30) COLLATE NOCASE,
    DisplayAtPOS nvarchar(20) COLLATE NOCASE,
    PrinterID int,
    ModifierID int,
    ForcedQuestion1ID int,
    ForcedQuestion2ID int
);
INSERT INTO ProductMaster VALUES
    ('P001', 'Cola 500ml', 'Cola', 2, 2, 1, 2, 2, 2, 1, '8900001', 1, '', '', 5, 2, 10, 1, 0, 0, 0, 'Chilled', 0, 40, 'COLA', '110', 1, 1, 1, 0),
    ('P002', 'Lemon Soda', 'Lemon Soda', 3, 2, 1, 2, 2, 2, 1, '8900002', 1, '', '', 5, 2, 10, 1, 0, 0, 1, '', 0, 28, 'SODA', '100', 2, 1, 0, 0),
    ('P003', 'White Shirt', 'White Shirt', 2, 3, 2, 3, 3, 3, 1, '8900003', 0, '', '', 2, 1, 5, 1, 5, 1, 0, '', 1, 300, 'SHIRT', '010', 0, 0, 0, 0),
    ('P004', 'Basmati Rice', NULL, 3, 2, 1, 2, 2, 2, 2, NULL, 0, '', '', 0, 0, 0, 0, 0, 0, 0, '', 0, 90, 'RICE', '000', 0, 0, 0, 0),
    ('P010', 'Orange Juice', NULL, 3, NULL, 1, 2, 2, 2, 2, '8900001', 0, '', '', 0, 0, 0, 0, 0, 0, 0, '', 0, 20, '', '000', 0, 0, 0, 0),
    ('P011', 'Lemon Soda', 'Soda Tin', 3, NULL, 1, 2, 2, 2, 2, '8900011', 0, '', '', 0, 0, 0, 0, 0, 0, 0, '', 0, 25, '', '000', 0, 0, 0, 0);

CREATE TABLE ProductTypeMaster (
    ProductTypeID int NOT NULL PRIMARY KEY,
    ProductTypeName nvarchar(50) COLLATE NOCASE
);
INSERT INTO ProductTypeMaster VALUES (0, 'Normal'), (1, 'Service');

-- OptimiseFR5 rebuilds ProductChild from these property rows (ID: 12 product type, 19 sale
-- price, 13 cost, 27 account, 26 warehouse, 10 text, 8 size, 9 colour; not evaluated:
-- 28 purchase price, 29 minus %, 30 plus %, 15 MRP, 16 markup, 17 margin, 18 discount).
CREATE TABLE ProductChildDetailEval (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    ChildID nvarchar(10) COLLATE NOCASE NOT NULL,
    ProductChildID nvarchar(30) COLLATE NOCASE,
    ID int NOT NULL,
    PropertyValue nvarchar(100) COLLATE NOCASE
);
INSERT INTO ProductChildDetailEval VALUES
    ('P001', '001', NULL, 12, '0'), ('P001', '001', NULL, 19, '40.00'), ('P001', '001', NULL, 13, '30.00'),
    ('P001', '001', NULL, 27, '4'), ('P001', '001', NULL, 26, '0001'), ('P001', '001', NULL, 10, 'Batch A'),
    ('P002', '001', NULL, 19, '28.00'), ('P002', '001', NULL, 13, '20.00'), ('P002', '001', NULL, 26, '0001'),
    ('P003', '001', NULL, 19, '300.00'), ('P003', '001', NULL, 13, '200.00'), ('P003', '001', NULL, 27, '5'),
    ('P003', '001', NULL, 8, '2.00'), ('P003', '001', NULL, 9, '3.00');

CREATE TABLE ProductChildDetailNotEval (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    ChildID nvarchar(10) COLLATE NOCASE NOT NULL,
    ProductChildID nvarchar(30) COLLATE NOCASE,
    ID int NOT NULL,
    PropertyValue nvarchar(100) COLLATE NOCASE
);
INSERT INTO ProductChildDetailNotEval VALUES
    ('P001', '001', NULL, 28, '30'), ('P001', '001', NULL, 15, '45'), ('P001', '001', NULL, 16, '33.33'),
    ('P003', '001', NULL, 28, '200'), ('P003', '001', NULL, 15, '350'), ('P003', '001', NULL, 18, '5');

-- Filled by OptimiseFR5; the rows below are what it makes from the property rows above.
CREATE TABLE ProductChild (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    ChildID nvarchar(10) COLLATE NOCASE NOT NULL,
    ProductChildID nvarchar(30) COLLATE NOCASE,
    ProductTypeID int,
    SalePrice decimal(18,4),
    PurchaseCost decimal(18,4),
    AccountID int,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    Field1 nvarchar(100) COLLATE NOCASE,
    Field2 nvarchar(100) COLLATE NOCASE,
    Field3 nvarchar(100) COLLATE NOCASE,
    Field4 nvarchar(100) COLLATE NOCASE,
    Field5 nvarchar(100) COLLATE NOCASE,
    PurchasePrice decimal(18,4),
    MinusPercent decimal(18,4),
    PlusPercent decimal(18,4),
    MaxRetailPrice decimal(18,4),
    MarkUp decimal(18,4),
    Margin decimal(18,4),
    Discount decimal(18,4),
    MatrixID int
);
INSERT INTO ProductChild VALUES
    ('P001', '001', 'P001001', 0, 40, 30, 4, '0001', '', '', 'Batch A', '', '', 30, 0, 0, 45, 33.33, 0, 0, 1),
    ('P002', '001', 'P002001', 0, 28, 20, 0, '0001', '', '', '', '', '', 0, 0, 0, 0, 0, 0, 0, 1),
    ('P003', '001', 'P003001', 0, 300, 200, 5, '0001', 'Small', 'Blue', '', '', '', 200, 0, 0, 350, 0, 0, 5, 2);

CREATE TABLE Designation (
    DesignationID int NOT NULL PRIMARY KEY,
    DesignationName nvarchar(50) COLLATE NOCASE,
    BackDays int,
    PostDays int
);
INSERT INTO Designation VALUES (1, 'Administrator', 999, 999), (2, 'Cashier', 10, 5), (3, 'Manager', NULL, NULL);

-- LoginName becomes the new PrintName, which the transactions' OperatorCode is matched to.
CREATE TABLE UserMaster (
    UserID int NOT NULL PRIMARY KEY,
    UserDescription nvarchar(50) COLLATE NOCASE,
    LoginName nvarchar(50) COLLATE NOCASE,
    UPassword nvarchar(50) COLLATE NOCASE,
    DesignationID int
);
INSERT INTO UserMaster VALUES (1, 'Admin', 'Admin', 'admin', 1), (2, 'Clerk One', 'CLERK1', 'pw1', 2), (3, 'Clerk Two', 'CLERK2', 'pw2', 3);

CREATE TABLE RestCancellationReason (
    CancellationReasonID int NOT NULL PRIMARY KEY,
    CancellationReasonDescription nvarchar(100) COLLATE NOCASE,
    ReduceInventory int,
    PrintOnReceipt int,
    PrintOnKOT int
);
INSERT INTO RestCancellationReason VALUES (1, '[NONE]', 0, 0, 0), (2, 'Customer Left', 0, 1, 1), (3, 'Wrong Order', 1, 1, 1);

CREATE TABLE RestForcedQuestionMaster (
    ForcedQuestionID int NOT NULL PRIMARY KEY,
    ForcedQuestionName nvarchar(100) COLLATE NOCASE,
    EnforceAnAnswer int,
    NumberOfChoices int
);
INSERT INTO RestForcedQuestionMaster VALUES (1, 'With Ice?', 1, 1), (2, 'Gift Wrap?', 0, 1);

CREATE TABLE RestForcedQuestionChild (
    ForcedQuestionID int NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE
);
INSERT INTO RestForcedQuestionChild VALUES (1, 'P001'), (1, 'P002'), (2, 'P003'), (2, 'P004'), (2, 'P005'), (2, 'P006'), (2, 'P007'), (2, 'P008');

CREATE TABLE RestTableMaster (
    TableId int NOT NULL PRIMARY KEY,
    TableName nvarchar(50) COLLATE NOCASE
);
INSERT INTO RestTableMaster VALUES (1, 'Hall'), (2, 'Terrace');

-- Read by position: RM.TableId, RM.TableName, RC.* puts Table1..Table10 at 4..13.
CREATE TABLE RestTableChild (
    TableId int NOT NULL,
    RowNo int NOT NULL,
    Table1 nvarchar(20) COLLATE NOCASE,
    Table2 nvarchar(20) COLLATE NOCASE,
    Table3 nvarchar(20) COLLATE NOCASE,
    Table4 nvarchar(20) COLLATE NOCASE,
    Table5 nvarchar(20) COLLATE NOCASE,
    Table6 nvarchar(20) COLLATE NOCASE,
    Table7 nvarchar(20) COLLATE NOCASE,
    Table8 nvarchar(20) COLLATE NOCASE,
    Table9 nvarchar(20) COLLATE NOCASE,
    Table10 nvarchar(20) COLLATE NOCASE
);
INSERT INTO RestTableChild VALUES
    (1, 1, 'H1', 'H2', '', 'H4', '', '', '', '', '', ''),
    (2, 1, 'T1', 'T2', '', '', '', '', '', '', '', '');

CREATE TABLE RestModifier (
    ModifierID int NOT NULL PRIMARY KEY,
    ModifierName nvarchar(100) COLLATE NOCASE,
    GroupID int
);
INSERT INTO RestModifier VALUES (1, 'Extra Ice', 2), (2, 'No Sugar', 2);

CREATE TABLE RestMenu (
    MenuID int NOT NULL PRIMARY KEY,
    MenuName nvarchar(100) COLLATE NOCASE,
    MenuColorId int,
    MenuItemColorId int,
    GroupID int
);
INSERT INTO RestMenu VALUES (1, 'Drinks', 255, 0, 2), (2, 'Apparel', 0, 65280, 3);

CREATE TABLE productRecipe (
    ProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    RecipeProductID nvarchar(20) COLLATE NOCASE NOT NULL,
    Qty decimal(18,4),
    RateTypeID int
);
INSERT INTO productRecipe VALUES ('P002', 'P001', 0.5, 2), ('P002', 'P003', 1, 2), ('P003', 'P009', 1, 2), ('P009', 'P001', 1, 2);

-- ---------------------------------------------------------------------------------------------
-- Accounts transactions. 'Opening' becomes 'Opening Balance'; 'Cash Receipt' is the new
-- voucher 3, written as 5. Vouchers 3, 4, 10 and 11 are not transferred here.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE VoucherMaster (
    VoucherID int NOT NULL PRIMARY KEY,
    VoucherName nvarchar(50) COLLATE NOCASE
);
INSERT INTO VoucherMaster VALUES
    (1, 'Payment'), (2, 'Receipt'), (3, 'Sale'), (4, 'Purchase'), (5, 'Journal'), (6, 'Contra'),
    (7, 'Opening'), (8, 'Cash Receipt'), (10, 'Sale Return'), (11, 'Purchase Return');

CREATE TABLE TransactionMaster (
    SerialNumber int NOT NULL PRIMARY KEY,
    VoucherDate datetime,
    VoucherNumber int,
    VoucherID int,
    Narration nvarchar(500) COLLATE NOCASE,
    TempID int,
    CompanyCode nvarchar(4) COLLATE NOCASE
);
INSERT INTO TransactionMaster VALUES
    (1, '2026-01-05 00:00:00', 1, 1, 'Rent paid', -1, '0001'),
    (2, '2026-02-10 00:00:00', 1, 2, 'Received from John Carter', -1, '0001'),
    (3, '2026-01-01 00:00:00', 1, 7, 'Opening balances', -1, '0001'),
    (4, '2026-03-15 00:00:00', 2, 8, 'Advance received', -1, '0001'),
    (5, '2025-12-10 00:00:00', 2, 1, 'Paid before the range', -1, '0001'),
    (6, '2026-03-20 00:00:00', 3, 1, 'Cancelled payment', 1, '0001');

-- ToBy 1 is the debit side.
CREATE TABLE TransactionChild (
    SerialNumber int NOT NULL,
    SerialNo int NOT NULL PRIMARY KEY,
    MasterSno int,
    ToBy int,
    AccountCode int,
    ContraCode int,
    CostCentreCode int,
    DebitAmount money,
    CreditAmount money,
    ReconciliationDate datetime,
    TempID int
);
INSERT INTO TransactionChild VALUES
    (1, 1, 1, 1, 4, 1, 2, 500, 0, NULL, -1),
    (1, 2, 1, 2, 1, 4, 2, 0, 500, NULL, -1),
    (2, 3, 2, 1, 1, 8, 1, 300, 0, NULL, -1),
    (2, 4, 2, 2, 8, 1, 1, 0, 300, '2026-02-12 00:00:00', -1),
    (3, 5, 3, 1, 1, 5, 1, 1000, 0, NULL, -1),
    (3, 6, 3, 2, 5, 1, 1, 0, 1000, NULL, -1),
    (4, 7, 4, 1, 1, 8, 3, 200, 0, NULL, -1),
    (4, 8, 4, 2, 8, 1, 3, 0, 200, NULL, -1),
    (5, 9, 5, 1, 4, 1, 1, 50, 0, NULL, -1),
    (5, 10, 5, 2, 1, 4, 1, 0, 50, NULL, -1),
    (6, 11, 6, 1, 4, 1, 1, 70, 0, NULL, 1),
    (6, 12, 6, 2, 1, 4, 1, 0, 70, NULL, 1);

-- RefType 1-4 become 44-47.
CREATE TABLE RefChild (
    SerialNo int NOT NULL PRIMARY KEY,
    SerialNumber int,
    RefType int,
    RefName nvarchar(100) COLLATE NOCASE,
    RefDate datetime,
    MasterVNo int,
    AccountCode int,
    ToBy int,
    DrAmt money,
    CrAmt money,
    TempID int
);
INSERT INTO RefChild VALUES
    (1, 1, 2, 'SL/26/C/1', '2026-02-10 00:00:00', 2, 8, 2, 0, 300, -1),
    (2, 2, 3, 'ADV-1', '2026-03-15 00:00:00', 4, 8, 2, 0, 200, -1),
    (3, 3, 3, 'OLD-1', '2026-03-20 00:00:00', 6, 4, 1, 70, 0, 1),
    (4, 4, 1, 'ADV-2', '2026-03-15 00:00:00', 4, 8, 1, NULL, 0, -1);

-- ---------------------------------------------------------------------------------------------
-- Purchase orders, purchases, purchase returns. SerialNumber is n.wwww, wwww the warehouse.
-- SupplierCode and AccountCode are old account codes; TaxCode1-4 too.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE PurchaseOrderHeader (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    VoucherNumber int,
    MemoDate datetime,
    SupplierCode int,
    AccountCode int,
    BillNo nvarchar(50) COLLATE NOCASE,
    BillDate datetime,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO PurchaseOrderHeader VALUES
    (101.0001, 'PO/26/C/1', 1, '2026-01-10 00:00:00', 4, 3, 'Q-1', '2026-01-10 00:00:00', '0001', 'CLERK1', '0001', -1),
    (102.0001, '2', 2, '2026-02-15 00:00:00', 5, 3, 'Q-2', '2026-02-15 00:00:00', '0001', 'CLERK2', '0001', -1),
    (101.0002, 'PO/3', 3, '2026-01-20 00:00:00', 4, 3, 'Q-3', '2026-01-20 00:00:00', '0002', 'CLERK1', '0001', -1);

CREATE TABLE PurchaseOrderDetail (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Quantity decimal(18,4),
    CostPrice money,
    SellingPrice money,
    TempID int
);
INSERT INTO PurchaseOrderDetail VALUES
    (101.0001, 'P001', '001', 10, 30, 40, -1),
    (101.0001, 'P002', '001', 5, 20, 28, -1),
    (102.0001, 'P003', '001', 4, 200, 300, -1),
    (101.0002, 'P002', '001', 2, 40, 56, -1);

CREATE TABLE PurchaseOrderFooter (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    BillDiscount decimal(18,4),
    OtherDiscount decimal(18,4),
    PackingCharges money,
    Tax1 money,
    Tax2 money,
    OtherCharges money,
    RoundOff money,
    RoundOffAmount money,
    TaxID int,
    TaxRate decimal(18,4),
    TaxAmount money,
    TaxCode1 int,
    TaxCode2 int,
    TaxCode3 int,
    TaxCode4 int,
    TaxRate1 decimal(18,4),
    TaxRate2 decimal(18,4),
    TaxRate3 decimal(18,4),
    TaxRate4 decimal(18,4),
    TaxAmount1 money,
    TaxAmount2 money,
    TaxAmount3 money,
    TaxAmount4 money,
    BillDiscountAmount money,
    OtherDiscountAmount money,
    DueDate datetime,
    TempID int
);
INSERT INTO PurchaseOrderFooter VALUES
    (101.0001, 0, 0, 0, 0, 0, 0, 0, 420, 2, 5, 20, 6, NULL, NULL, NULL, 5, 0, 0, 0, 20, 0, 0, 0, 0, 0, '2026-02-10 00:00:00', -1),
    (102.0001, 0, 0, 0, 0, 0, 0, 0, 840, 2, 5, 40, 6, NULL, NULL, NULL, 5, 0, 0, 0, 40, 0, 0, 0, 0, 0, NULL, -1),
    (101.0002, 0, 0, 0, 0, 0, 0, 0, 90, 3, -12.5, 10, 6, NULL, NULL, NULL, 12.5, 0, 0, 0, 10, 0, 0, 0, 0, 0, NULL, -1);

CREATE TABLE PurchaseHeader (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    VoucherNumber int,
    MemoDate datetime,
    SupplierCode int,
    AccountCode int,
    BillNo nvarchar(50) COLLATE NOCASE,
    BillDate datetime,
    ChallanNo nvarchar(50) COLLATE NOCASE,
    ChallanDate datetime,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    RecordDate datetime,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO PurchaseHeader VALUES
    (201.0001, 'PU/26/C/1', 1, '2026-01-12 00:00:00', 4, 3, 'INV-A1', '2026-01-12 00:00:00', 'CH-1', '2026-01-12 00:00:00', '0001', 'CLERK1', '2026-01-12 00:00:00', '0001', -1),
    (202.0001, 'OPENING', 0, '2026-01-01 00:00:00', 5, 3, 'OPEN', '2026-01-01 00:00:00', '', '2026-01-01 00:00:00', '0001', 'Admin', '2026-01-01 00:00:00', '0001', -1),
    (203.0001, '7', 7, '2026-03-05 00:00:00', 5, 3, 'INV-B7', '2026-03-05 00:00:00', '', NULL, '0001', 'CLERK2', '2026-03-05 00:00:00', '0001', -1),
    (204.0001, '8', 8, '2026-03-06 00:00:00', 5, 3, 'INV-B8', '2026-03-06 00:00:00', '', NULL, '0001', 'CLERK2', '2026-03-06 00:00:00', '0001', 1),
    (205.0001, '9', 9, '2025-12-10 00:00:00', 4, 3, 'INV-A0', '2025-12-10 00:00:00', '', NULL, '0001', 'CLERK1', '2025-12-10 00:00:00', '0001', -1),
    (201.0002, 'PB/5', 5, '2026-01-20 00:00:00', 4, 3, 'INV-A2', '2026-01-20 00:00:00', '', NULL, '0002', 'CLERK1', '2026-01-20 00:00:00', '0001', -1);

CREATE TABLE PurchaseDetail (
    SerialNumber decimal(18,4) NOT NULL,
    SrlNo int NOT NULL PRIMARY KEY,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Quantity decimal(18,4),
    WarehouseID nvarchar(4) COLLATE NOCASE,
    CostPrice money,
    SellingPrice money,
    Remarks nvarchar(200) COLLATE NOCASE,
    POSerial decimal(18,4),
    ExemptedPurchaseValue money,
    TempID int
);
INSERT INTO PurchaseDetail VALUES
    (201.0001, 1, 'P001', '001', 20, '0001', 30, 40, '', 101.0001, 0, -1),
    (201.0001, 2, 'P002', '001', 10, '0001', 20, 28, '', 101.0001, 0, -1),
    (202.0001, 3, 'P003', '001', 5, '0001', 200, 300, 'Opening stock', NULL, 0, -1),
    (203.0001, 4, 'P001', '001', 12, '0001', 30, 40, '', NULL, 0, -1),
    (204.0001, 5, 'P002', '001', 1, '0001', 20, 28, '', NULL, 0, 1),
    (205.0001, 6, 'P001', '001', 1, '0001', 30, 40, '', NULL, 0, -1),
    (201.0002, 7, 'P002', '001', 2, '0002', 40, 56, '', NULL, 0, -1);

CREATE TABLE PurchaseFooter (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    RoundOffAmount money,
    IsDeclReq int,
    DueDate datetime,
    TaxID int,
    TaxRate decimal(18,4),
    TaxAmount money,
    TaxCode1 int,
    TaxCode2 int,
    TaxCode3 int,
    TaxCode4 int,
    TaxRate1 decimal(18,4),
    TaxRate2 decimal(18,4),
    TaxRate3 decimal(18,4),
    TaxRate4 decimal(18,4),
    TaxAmount1 money,
    TaxAmount2 money,
    TaxAmount3 money,
    TaxAmount4 money,
    SubTotal money,
    BillDiscountAmount money,
    OtherDiscountAmount money,
    PackingCharges money,
    OtherCharges money,
    BillDiscount decimal(18,4),
    OtherDiscount decimal(18,4),
    TempID int
);
INSERT INTO PurchaseFooter VALUES
    (201.0001, 840, 0, '2026-02-11 00:00:00', 2, 5, 40, 6, NULL, NULL, NULL, 5, 0, 0, 0, 40, 0, 0, 0, 800, 0, 0, 0, 0, 0, 0, -1),
    (202.0001, 1000, 0, NULL, 1, 0, 0, NULL, NULL, NULL, NULL, 0, 0, 0, 0, 0, 0, 0, 0, 1000, 0, 0, 0, 0, 0, 0, -1),
    (203.0001, 378, 0, NULL, 2, 5, 18, 6, NULL, NULL, NULL, 5, 0, 0, 0, 18, 0, 0, 0, 360, 0, 0, 0, 0, 0, 0, -1),
    (204.0001, 21, 0, NULL, 2, 5, 1, 6, NULL, NULL, NULL, 5, 0, 0, 0, 1, 0, 0, 0, 20, 0, 0, 0, 0, 0, 0, 1),
    (205.0001, 31.5, 0, NULL, 2, 5, 1.5, 6, NULL, NULL, NULL, 5, 0, 0, 0, 1.5, 0, 0, 0, 30, 0, 0, 0, 0, 0, 0, -1),
    (201.0002, 90, 0, NULL, 3, -12.5, 10, 6, NULL, NULL, NULL, 12.5, 0, 0, 0, 10, 0, 0, 0, 80, 0, 0, 0, 0, 0, 0, -1);

CREATE TABLE PurchaseHeaderReturn (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    VoucherNumber int,
    MemoDate datetime,
    SupplierCode int,
    AccountCode int,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    RecordDate datetime,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO PurchaseHeaderReturn VALUES
    (301.0001, 'PR/26/C/1', 1, '2026-02-01 00:00:00', 4, 3, '0001', 'CLERK1', '2026-02-01 00:00:00', '0001', -1),
    (302.0001, '2', 2, '2026-03-10 00:00:00', 5, 3, '0001', 'CLERK2', '2026-03-10 00:00:00', '0001', -1),
    (301.0002, 'PR/3', 3, '2026-02-05 00:00:00', 4, 3, '0002', 'CLERK1', '2026-02-05 00:00:00', '0001', -1);

CREATE TABLE PurchaseDetailReturn (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Quantity decimal(18,4),
    CostPrice money,
    ExemptedPurchaseValue money,
    TempID int
);
INSERT INTO PurchaseDetailReturn VALUES
    (301.0001, 'P001', '001', 2, 30, 0, -1),
    (302.0001, 'P003', '001', 1, 200, 0, -1),
    (301.0002, 'P002', '001', 1, 40, 0, -1);

CREATE TABLE PurchaseFooterReturn (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    RoundOffAmount money,
    IsDeclReq int,
    DueDate datetime,
    TaxID int,
    TaxRate decimal(18,4),
    TaxAmount money,
    TaxCode1 int,
    TaxCode2 int,
    TaxCode3 int,
    TaxCode4 int,
    TaxRate1 decimal(18,4),
    TaxRate2 decimal(18,4),
    TaxRate3 decimal(18,4),
    TaxRate4 decimal(18,4),
    TaxAmount1 money,
    TaxAmount2 money,
    TaxAmount3 money,
    TaxAmount4 money,
    SubTotal money,
    BillDiscountAmount money,
    OtherDiscountAmount money,
    PackingCharges money,
    OtherCharges money,
    BillDiscount decimal(18,4),
    OtherDiscount decimal(18,4),
    TempID int
);
INSERT INTO PurchaseFooterReturn VALUES
    (301.0001, 63, 0, NULL, 2, 5, 3, 6, NULL, NULL, NULL, 5, 0, 0, 0, 3, 0, 0, 0, 60, 0, 0, 0, 0, 0, 0, -1),
    (302.0001, 210, 0, NULL, 2, 5, 10, 6, NULL, NULL, NULL, 5, 0, 0, 0, 10, 0, 0, 0, 200, 0, 0, 0, 0, 0, 0, -1),
    (301.0002, 45, 0, NULL, 3, -12.5, 5, 6, NULL, NULL, NULL, 12.5, 0, 0, 0, 5, 0, 0, 0, 40, 0, 0, 0, 0, 0, 0, -1);

-- ---------------------------------------------------------------------------------------------
-- Sale orders, sales and sale returns (the same columns in each family). CustomerCode and
-- SalesPersonID are Entity codes; ModeOfPaymentID is an old payment mode.
-- ---------------------------------------------------------------------------------------------

CREATE TABLE SaleOrderHeader (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    VoucherNumber int,
    MemoDate datetime,
    MemoTime nvarchar(10) COLLATE NOCASE,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    IsPrinted int,
    AccountCode int,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO SaleOrderHeader VALUES
    (401.0001, 'SO/26/C/1', 1, '2026-02-20 00:00:00', '10:30:00', '0001', 1, 2, 'CLERK1', '0001', -1),
    (402.0001, '5', 5, '2026-04-02 00:00:00', '11:00:00', '0001', 0, 2, 'CLERK2', '0001', -1),
    (401.0002, 'SO/7', 7, '2026-02-21 00:00:00', '11:00:00', '0001', 0, 2, 'CLERK1', '0001', -1);

CREATE TABLE SaleOrderDetail (
    SerialNumber decimal(18,4) NOT NULL,
    IsComplimentary int,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Remarks nvarchar(200) COLLATE NOCASE,
    Quantity decimal(18,4),
    MaxRetailPrice money,
    SellingPrice money,
    DiscountAmount money,
    DiscountCRM decimal(18,4),
    DiscountFinal decimal(18,4),
    DiscountManual decimal(18,4),
    DiscountProduct decimal(18,4),
    DiscountProductAmount money,
    FinalSaleAmount money,
    FinalSaleRate money,
    ProductType int,
    SalesPersonCommission money,
    SalesPersonID int,
    TaxAmount1 money,
    TaxAmount2 money,
    TaxAmount3 money,
    TaxAmount4 money,
    TaxAmountFinal money,
    TaxID int,
    TaxCode1 int,
    TaxCode2 int,
    TaxCode3 int,
    TaxCode4 int,
    TaxRate decimal(18,4),
    TaxRate1 decimal(18,4),
    TaxRate2 decimal(18,4),
    TaxRate3 decimal(18,4),
    TaxRate4 decimal(18,4),
    TempID int
);
INSERT INTO SaleOrderDetail VALUES
    (401.0001, 0, 'P001', '001', '', 2, 45, 40, 0, 0, 0, 0, 0, 0, 84, 40, 0, 0, 5, 4, 0, 0, 0, 4, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (402.0001, 0, 'P003', '001', 'Gift', 1, 350, 300, 0, 0, 0, 0, 0, 0, 315, 300, 0, 0, 6, 15, 0, 0, 0, 15, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (401.0002, 0, 'P002', '001', '', 1, 30, 28, 0, 0, 0, 0, 0, 0, 28, 28, 0, 0, 5, 1.4, 0, 0, 0, 1.4, 2, 6, NULL, NULL, NULL, -5, 5, 0, 0, 0, -1);

CREATE TABLE SaleOrderFooter (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    CustomerCode int,
    BillTotal money,
    RoundOffAmount money,
    TenderAmount money,
    BalanceDueReturn money,
    DiscountValue money,
    ParentCustomerCode int,
    SubTotal money,
    CRMBillPoints decimal(18,4),
    TempID int
);
INSERT INTO SaleOrderFooter VALUES
    (401.0001, 1, 84, 84, 100, 16, 0, NULL, 80, 0, -1),
    (402.0001, 2, 315, 315, 315, 0, 0, NULL, 300, 0, -1),
    (401.0002, 1, 28, 28, 28, 0, 0, NULL, 28, 0, -1);

CREATE TABLE SaleOrderPayment (
    SerialNumber decimal(18,4) NOT NULL,
    ModeOfPaymentID int,
    MOPAmount money,
    DocumentNo nvarchar(50) COLLATE NOCASE,
    BankName nvarchar(50) COLLATE NOCASE,
    TempID int
);
INSERT INTO SaleOrderPayment VALUES
    (401.0001, 1, 84, '', '', -1),
    (402.0001, 2, 315, 'CARD-402', 'City Bank', -1),
    (401.0001, 2, 16, 'CARD-401', 'City Bank', -1),
    (401.0002, 1, 28, '', '', -1);

CREATE TABLE SaleHeader (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    VoucherNumber int,
    MemoDate datetime,
    MemoTime nvarchar(10) COLLATE NOCASE,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    IsPrinted int,
    AccountCode int,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO SaleHeader VALUES
    (501.0001, 'SL/26/C/1', 1, '2026-03-01 00:00:00', '12:15:00', '0001', 1, 2, 'CLERK1', '0001', -1),
    (502.0001, '12', 12, '2026-03-02 00:00:00', '16:40:00', '0001', 1, 2, 'CLERK2', '0001', -1),
    (503.0001, '13', 13, '2026-03-03 00:00:00', '09:05:00', '0001', 0, 2, 'CLERK2', '0001', 1);

CREATE TABLE SaleDetail (
    SerialNumber decimal(18,4) NOT NULL,
    IsComplimentary int,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Remarks nvarchar(200) COLLATE NOCASE,
    Quantity decimal(18,4),
    MaxRetailPrice money,
    SellingPrice money,
    Discount decimal(18,4),
    Tax decimal(18,4),
    TaxAmount money,
    DiscountAmount money,
    DiscountCRM decimal(18,4),
    DiscountFinal decimal(18,4),
    DiscountManual decimal(18,4),
    DiscountProduct decimal(18,4),
    DiscountProductAmount money,
    FinalSaleAmount money,
    FinalSaleRate money,
    ProductType int,
    SalesPersonCommission money,
    SalesPersonID int,
    TaxAmount1 money,
    TaxAmount2 money,
    TaxAmount3 money,
    TaxAmount4 money,
    TaxAmountFinal money,
    TaxID int,
    TaxCode1 int,
    TaxCode2 int,
    TaxCode3 int,
    TaxCode4 int,
    TaxRate decimal(18,4),
    TaxRate1 decimal(18,4),
    TaxRate2 decimal(18,4),
    TaxRate3 decimal(18,4),
    TaxRate4 decimal(18,4),
    TempID int
);
INSERT INTO SaleDetail VALUES
    (501.0001, 0, 'P001', '001', '', 3, 45, 40, 0, 5, 6, 0, 0, 0, 0, 0, 0, 126, 40, 0, 0, 5, 6, 0, 0, 0, 6, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (501.0001, 0, 'P002', '001', '', 2, 30, 28, 0, 5, 2.8, 0, 0, 0, 0, 0, 0, 58.8, 28, 0, 0, 5, 2.8, 0, 0, 0, 2.8, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (502.0001, 0, 'P003', '001', '', 1, 350, 300, 0, 5, 15, 0, 0, 0, 0, 0, 0, 315, 300, 0, 0, 6, 15, 0, 0, 0, 15, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (503.0001, 0, 'P001', '001', '', 1, 45, 40, 0, 5, 2, 0, 0, 0, 0, 0, 0, 42, 40, 0, 0, 5, 2, 0, 0, 0, 2, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, 1);

CREATE TABLE SaleFooter (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    CustomerCode int,
    BillTotal money,
    RoundOffAmount money,
    TenderAmount money,
    BalanceDueReturn money,
    DiscountValue money,
    ParentCustomerCode int,
    SubTotal money,
    CRMBillPoints decimal(18,4),
    TempID int
);
INSERT INTO SaleFooter VALUES
    (501.0001, 1, 184.8, 185, 200, 15, 0, NULL, 176, 2, -1),
    (502.0001, 2, 315, 315, 315, 0, 0, NULL, 300, 0, -1),
    (503.0001, 2, 42, 42, 42, 0, 0, NULL, 40, 0, 1);

CREATE TABLE SalePayment (
    SerialNumber decimal(18,4) NOT NULL,
    ModeOfPaymentID int,
    MOPAmount money,
    DocumentNo nvarchar(50) COLLATE NOCASE,
    BankName nvarchar(50) COLLATE NOCASE,
    TempID int
);
INSERT INTO SalePayment VALUES
    (501.0001, 1, 185, '', '', -1),
    (502.0001, 2, 315, 'CARD-502', 'City Bank', -1),
    (503.0001, 1, 42, '', '', 1);

CREATE TABLE SaleHeaderReturn (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    VoucherNumber int,
    MemoDate datetime,
    MemoTime nvarchar(10) COLLATE NOCASE,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    IsPrinted int,
    AccountCode int,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO SaleHeaderReturn VALUES
    (601.0001, 'SR/26/C/1', 1, '2026-03-10 00:00:00', '10:00:00', '0001', 1, 2, 'CLERK1', '0001', -1),
    (602.0001, '3', 3, '2026-04-12 00:00:00', '15:20:00', '0001', 0, 2, 'CLERK2', '0001', -1),
    (601.0002, 'SR/4', 0, '2026-03-11 00:00:00', '11:00:00', '0001', 0, 2, 'CLERK1', '0001', -1),
    (603.0001, '3', 1, '2026-04-13 00:00:00', '12:00:00', '0001', 0, 2, 'CLERK2', '0001', -1);

CREATE TABLE SaleDetailReturn (
    SerialNumber decimal(18,4) NOT NULL,
    IsComplimentary int,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Remarks nvarchar(200) COLLATE NOCASE,
    Quantity decimal(18,4),
    MaxRetailPrice money,
    SellingPrice money,
    Discount decimal(18,4),
    Tax decimal(18,4),
    TaxAmount money,
    DiscountAmount money,
    DiscountCRM decimal(18,4),
    DiscountFinal decimal(18,4),
    DiscountManual decimal(18,4),
    DiscountProduct decimal(18,4),
    DiscountProductAmount money,
    FinalSaleAmount money,
    FinalSaleRate money,
    ProductType int,
    SalesPersonCommission money,
    SalesPersonID int,
    TaxAmount1 money,
    TaxAmount2 money,
    TaxAmount3 money,
    TaxAmount4 money,
    TaxAmountFinal money,
    TaxID int,
    TaxCode1 int,
    TaxCode2 int,
    TaxCode3 int,
    TaxCode4 int,
    TaxRate decimal(18,4),
    TaxRate1 decimal(18,4),
    TaxRate2 decimal(18,4),
    TaxRate3 decimal(18,4),
    TaxRate4 decimal(18,4),
    TempID int
);
INSERT INTO SaleDetailReturn VALUES
    (601.0001, 0, 'P001', '001', 'Damaged', 1, 45, 40, 0, 5, 2, 0, 0, 0, 0, 0, 0, 42, 40, 0, 0, 5, 2, 0, 0, 0, 2, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (602.0001, 0, 'P002', '001', '', 1, 30, 28, 0, 5, 1.4, 0, 0, 0, 0, 0, 0, 29.4, 28, 0, 0, 6, 1.4, 0, 0, 0, 1.4, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1),
    (601.0002, 0, 'P002', '001', '', 1, 30, 28, 0, 5, 1.4, 0, 0, 0, 0, 0, 0, 28, 28, 0, 0, 6, 1.4, 0, 0, 0, 1.4, 2, 6, NULL, NULL, NULL, -5, 5, 0, 0, 0, -1),
    (603.0001, 0, 'P001', '001', '', 1, 45, 40, 0, 5, 2, 0, 0, 0, 0, 0, 0, 42, 40, 0, 0, 5, 2, 0, 0, 0, 2, 2, 6, NULL, NULL, NULL, 5, 5, 0, 0, 0, -1);

CREATE TABLE SaleFooterReturn (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    CustomerCode int,
    BillTotal money,
    RoundOffAmount money,
    TenderAmount money,
    BalanceDueReturn money,
    DiscountValue money,
    ParentCustomerCode int,
    SubTotal money,
    CRMBillPoints decimal(18,4),
    TempID int
);
INSERT INTO SaleFooterReturn VALUES
    (601.0001, 1, 42, 42, 42, 0, 0, NULL, 40, 0, -1),
    (602.0001, 2, 29.4, 29.4, 29.4, 0, 0, NULL, 28, 0, -1),
    (601.0002, 1, 28, 28, 28, 0, 0, NULL, 28, 0, -1),
    (603.0001, 2, 42, 42, 42, 0, 0, NULL, 40, 0, -1);

CREATE TABLE SalePaymentReturn (
    SerialNumber decimal(18,4) NOT NULL,
    ModeOfPaymentID int,
    MOPAmount money,
    DocumentNo nvarchar(50) COLLATE NOCASE,
    BankName nvarchar(50) COLLATE NOCASE,
    TempID int
);
INSERT INTO SalePaymentReturn VALUES
    (601.0001, 1, 42, '', '', -1),
    (602.0001, 1, 29.4, '', '', -1),
    (601.0002, 1, 28, '', '', -1),
    (603.0001, 1, 42, '', '', -1);

-- ---------------------------------------------------------------------------------------------
-- Stock vouchers, dues and credit notes
-- ---------------------------------------------------------------------------------------------

CREATE TABLE PhysicalStockMaster (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    MemoDate datetime,
    WarehouseID nvarchar(4) COLLATE NOCASE,
    Remarks nvarchar(200) COLLATE NOCASE,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO PhysicalStockMaster VALUES
    (701.0001, 'PS/26/C/1', '2026-03-31 00:00:00', '0001', 'March count', 'CLERK1', '0001', -1),
    (702.0001, '2', '2026-04-30 00:00:00', '0001', 'April count', 'CLERK2', '0001', -1);

CREATE TABLE PhysicalStockChild (
    SerialNumber decimal(18,4) NOT NULL,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Quantity decimal(18,4),
    CostPrice money,
    SellingPrice money,
    TempID int
);
INSERT INTO PhysicalStockChild VALUES
    (701.0001, 'P001', '001', 25, 30, 40, -1),
    (701.0001, 'P002', '001', 8, 20, 28, -1),
    (702.0001, 'P003', '001', 4, 200, 300, -1);

-- Remarks 'PRO' is a produced line, 'CON' a consumed one.
CREATE TABLE Production (
    SerialNumber decimal(18,4) NOT NULL,
    MemoID nvarchar(50) COLLATE NOCASE,
    MemoDate datetime,
    ProductionID int,
    IssueMemoID nvarchar(50) COLLATE NOCASE,
    ProductID nvarchar(20) COLLATE NOCASE,
    ChildID nvarchar(10) COLLATE NOCASE,
    Quantity decimal(18,4),
    WarehouseID nvarchar(4) COLLATE NOCASE,
    Remarks nvarchar(20) COLLATE NOCASE,
    UserRemarks nvarchar(200) COLLATE NOCASE,
    CostPrice money,
    SellingPrice money,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    OldMemoID nvarchar(50) COLLATE NOCASE,
    RecordDate datetime,
    RecordTime nvarchar(10) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO Production VALUES
    (801.0001, 'PC/26/C/1', '2026-04-05 00:00:00', 1, '', 'P002', '001', 10, '0001', 'PRO', 'Soda batch', 20, 28, 'CLERK1', '', '2026-04-05 00:00:00', '09:00:00', '0001', -1),
    (801.0001, 'PC/26/C/1', '2026-04-05 00:00:00', 1, '', 'P001', '001', 5, '0001', 'CON', 'Soda batch', 30, 40, 'CLERK1', '', '2026-04-05 00:00:00', '09:00:00', '0001', -1),
    (802.0001, '3', '2026-05-05 00:00:00', 2, '', 'P002', '001', 4, '0001', 'PRO', 'Second batch', 20, 28, 'CLERK2', '', '2026-05-05 00:00:00', '10:00:00', '0001', -1),
    (801.0002, 'PC/2', '2026-04-06 00:00:00', 3, '', 'P002', '001', 2, '0001', 'PRO', 'Small batch', 20, 28, 'CLERK1', '', '2026-04-06 00:00:00', '09:30:00', '0001', -1);

CREATE TABLE TransferMaster (
    SerialNumber decimal(18,4) NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    MemoDate datetime,
    FromWarehouse nvarchar(4) COLLATE NOCASE,
    ToWarehouse nvarchar(4) COLLATE NOCASE,
    Remarks nvarchar(200) COLLATE NOCASE,
    OperatorCode nvarchar(50) COLLATE NOCASE,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO TransferMaster VALUES
    (901.0001, 'ST/26/C/1', '2026-05-10 00:00:00', '0001', '0002', 'To back store', 'CLERK1', '0001', -1),
    (902.0001, '2', '2026-05-20 00:00:00', '0002', '0001', 'Back to main', 'CLERK2', '0001', -1);

CREATE TABLE TransferChild (
    SerialNumber decimal(18,4) NOT NULL,
    ProductId nvarchar(20) COLLATE NOCASE,
    ChildId nvarchar(10) COLLATE NOCASE,
    Quantity decimal(18,4),
    Rate money,
    TempID int
);
INSERT INTO TransferChild VALUES
    (901.0001, 'P001', '001', 6, 30, -1),
    (902.0001, 'P001', '001', 2, 30, -1);

CREATE TABLE DueFromCustomers (
    SerialNo int NOT NULL PRIMARY KEY,
    MemoID nvarchar(50) COLLATE NOCASE,
    MemoDate datetime,
    ReceivedDate datetime,
    DueAmount money,
    ReceivedAmount money,
    ModeOfPaymentID int,
    EntityCode int,
    IsSaleOrder int,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO DueFromCustomers VALUES
    (1, 'SL/26/C/1', '2026-03-01 00:00:00', '2026-03-05 00:00:00', 420, 200, 1, 1, 0, '0001', -1),
    (2, 'SO/26/C/1', '2026-02-20 00:00:00', '2026-02-25 00:00:00', 0, 100, 2, 2, 1, '0001', -1),
    (3, '12', '2026-03-02 00:00:00', NULL, 150, 0, 0, 2, 0, '0001', -1);

CREATE TABLE CreditNote (
    Type int,
    MemoID nvarchar(50) COLLATE NOCASE,
    Amount money,
    Remarks nvarchar(200) COLLATE NOCASE,
    MemoDate datetime,
    UserID int,
    CompanyCode nvarchar(4) COLLATE NOCASE,
    TempID int
);
INSERT INTO CreditNote VALUES
    (1, 'CN/1', 50, 'Issued', '2026-03-12 00:00:00', 1, '0001', -1),
    (1, 'CN/2', 30, 'Adjusted', '2026-03-20 00:00:00', 2, '0001', -1),
    (1, 'CN/0', 20, 'Issued', '2026-03-01 00:00:00', 1, '0001', -1);

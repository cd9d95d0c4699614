Imports DevExpress.XtraEditors

''' <summary>
''' One new migration of the sample: the wizard runs Master Set 1, 2 and 3 in order, and each
''' stage's grid (status image and count of every row) is read when the stage ends.
''' </summary>
Public Class MasterSetRun

    Public Shared ReadOnly Pages As String() = {"wpProcess", "master2", "master3"}
    Public Shared ReadOnly Grids As String() = {"fgFR6m1", "fgFR6m2", "fgFR6m3"}

    Public ReadOnly Target As String = Db.NewName("Masters")
    ''' <summary>Per stage (0 to 2), per grid row from 1: "image count", e.g. "Green 2".</summary>
    Public ReadOnly Rows As New List(Of String())
    ''' <summary>Master Set 1's FR6 line shown beside the FR5 list's Sizemaster.</summary>
    Public ReadOnly SizeLine As String

    Public Sub New()
        Using wizard As New Wizard()
            wizard.StartNewMigration(Target)
            ' A designation the target already has: users of it keep it.
            Db.Query(Target, "insert into DesignationMaster(DesignationID,DesignationName) values(2,'Cashier')")
            For stage As Integer = 0 To 2
                If stage > 0 Then NextStage(wizard, stage)
                Migrate(wizard)
                Rows.Add(GridRows(wizard, Grids(stage)))
            Next
            SizeLine = LineBeside(wizard, "Sizemaster")
        End Using
    End Sub

    ''' <summary>Next to the stage's page.</summary>
    Public Shared Sub NextStage(ByVal wizard As Wizard, ByVal stage As Integer)
        wizard.Click("btnNext")
        Assert.True(wizard.WaitForPage(Pages(stage)), Pages(stage) & " did not show")
    End Sub

    ''' <summary>
    ''' Migrate once it can be pressed: the page's name changes before the wizard's timer shows
    ''' the button, and a press on a hidden button does nothing.
    ''' </summary>
    Public Shared Sub Migrate(ByVal wizard As Wizard)
        Dim button As Button = wizard.Find(Of Button)("Button1")
        Assert.True(wizard.WaitFor(Function() button.CanSelect), "Migrate did not show")
        wizard.Migrate()
    End Sub

    ''' <summary>The FR6 line of Master Set 1 at the place among the visible rows that an FR5 table has.</summary>
    Public Shared Function LineBeside(ByVal wizard As Wizard, ByVal table As String) As String
        Dim fr5 As C1.Win.C1FlexGrid.C1FlexGrid = wizard.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)("fgFR5m1")
        Dim fr6 As C1.Win.C1FlexGrid.C1FlexGrid = wizard.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)("fgFR6m1")
        Dim shown As Func(Of C1.Win.C1FlexGrid.C1FlexGrid, Integer()) = Function(g) wizard.Run(Function() Enumerable.Range(1, g.Rows.Count - 1).Where(Function(r) g.Rows(r).Visible).ToArray())
        Dim place As Integer = Array.FindIndex(shown(fr5), Function(r) wizard.Run(Function() CStr(fr5(r, 1))) = table)
        Return GridRows(wizard, "fgFR6m1")(shown(fr6)(place) - 1)
    End Function

    Public Shared Function GridRows(ByVal wizard As Wizard, ByVal gridName As String) As String()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = wizard.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(gridName)
        Dim count As Integer = wizard.Run(Function() grid.Rows.Count)
        Return Enumerable.Range(1, count - 1).Select(Function(r) wizard.RowStatus(gridName, r) & " " & wizard.Run(Function() CStr(grid(r, 1)))).ToArray()
    End Function

End Class

''' <summary>The master stages of a new migration, a name that already exists, and an existing target.</summary>
Public Class MasterSetTests
    Implements IClassFixture(Of MasterSetRun)

    Private ReadOnly m_Run As MasterSetRun

    Public Sub New(ByVal run As MasterSetRun)
        m_Run = run
    End Sub

    ''' <summary>The rows a query gives, columns joined by "/" and rows by "; ".</summary>
    Private Shared Function Rows(ByVal database As String, ByVal sql As String) As String
        Return String.Join("; ", Db.Query(database, sql).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("/", r.ItemArray.Select(Function(v) v.ToString()))))
    End Function

    <Fact>
    Public Sub MasterSet1CopiesCompanyRateTypesPlacesAndGroups()
        Dim t As String = m_Run.Target
        Assert.Equal({"Green 1", "Green 2", "Green 2", "Green 2", "Green 2", "Green 3", "Green 2", "Green 1", "Green 2", "Green 2", "Green 2"}, m_Run.Rows(0))
        Assert.Equal("Green 2", m_Run.SizeLine)
        Assert.Equal("Sample Traders/1 Main Road/CST0001", Rows(t, "select CompanyName, Address1, CSTNo from LocationMaster where LocationID = 1"))
        Assert.Equal("Retail; Wholesale", Rows(t, "select RateTypeName from RateTypeMaster order by RateTypeID"))
        Assert.Equal("Alpha City/North State/Northland; Beta Town/South State/Northland", Rows(t, "select c.CityName, s.StateName, n.CountryName from CityMaster c join StateMaster s on s.StateID = c.StateID join CountryMaster n on n.CountryID = s.CountryID where c.CityID > 1 order by c.CityID"))
        Assert.Equal("Local Suppliers/Sundry Creditors; Shop Expenses/Shop Expenses", Rows(t, "select g.GroupName, p.GroupName from GroupMaster g join GroupMaster p on p.GroupID = g.ParentGroupID where g.IsFixed = 0 order by g.GroupID"))
    End Sub

    <Fact>
    Public Sub MasterSet2CopiesAccountsCustomersAndProductMasters()
        Dim t As String = m_Run.Target
        Assert.Equal({"Green 9", "Green 4", "Green 3", "Green 9", "Green 2", "Green 1", "Green 2", "Green 2", "Green 2", "Green 2", "Green 3", "Green 2", "Green 2"}, m_Run.Rows(1))
        Assert.Equal("Acme Supplies/Local Suppliers/Alpha City/Store; Beta Wholesale/Sundry Creditors/Beta Town/[None]; VAT Payable/Sundry Creditors/[None]/[None]; City Bank/Sundry Debtors/Alpha City/[None]; John Carter/Sundry Debtors/Alpha City/[None]; Gamma Traders/Assets/[None]/[None]",
                     Rows(t, "select a.AccountName, g.GroupName, c.CityName, m.CostCenterName from AccountMaster a join GroupMaster g on g.GroupID = a.GroupID join CityMaster c on c.CityID = a.CityID join CostCenterMaster m on m.CostCenterID = a.CostCenter where a.IsFixed = 0 order by a.AccountID"))
        Assert.Equal("Cash/Cash; Card/City Bank; SO Adjust/Advance Against Sale Order; Cheque/Cash", Rows(t, "select m.MOPName, a.AccountName from ModeOfPayment m join AccountMaster a on a.AccountID = m.AccountID order by m.MOPID"))
        ' Denominations follow their mode's new id.
        Assert.Equal("Cash/Fifty; Cash/Hundred; Cheque/Leaf", Rows(t, "select m.MOPName, c.DenominationName from ModeOfPaymentChild c join ModeOfPayment m on m.MOPID = c.MOPID order by 1, 2"))
        ' Only an out-of-range date takes the year 2078, and a null one stops no customer.
        Assert.Equal("00004/1985/2078; 00005/1900/2078", Rows(t, "select CustomerID, year(BirthDate), year(AnniversaryDate) from CustomerMaster where CustomerID in ('00004', '00005') order by CustomerID"))
        Assert.Equal("00002/John Carter/Gold/John Carter; 00003/Mary Stone/Silver/Cash; 00004/Bob Late/Silver/Cash; 00005/Ann Early/Silver/Cash", Rows(t, "select c.CustomerID, c.FirstName, k.CardTypeName, a.AccountName from CustomerMaster c join CardTypeMaster k on k.CardTypeID = c.CardTypeID join AccountMaster a on a.AccountID = c.AccountID where c.IsFixed = 0 order by c.CustomerID"))
        Assert.Equal("Soft Drinks/Beverages/Grocery/[None]/VAT 5%; Formal Shirts/Shirts/Clothing/Size-Colour/VAT 12.5% Incl; Caps/[None]/[None]/[None]/[None]",
                     Rows(t, "select s.SubGroupName, g.ProductGroupName, d.DepartmentName, m.MatrixName, x.TaxName from SubGroupMaster s join ProductGroupMaster g on g.ProductGroupID = s.ProductGroupID join DepartmentMaster d on d.DepartmentID = g.DepartmentID join MatrixMaster m on m.MatrixID = s.MatrixID join TaxMaster x on x.TaxID = s.TaxIDSale where s.IsFixed = 0 order by s.SubGroupID"))
    End Sub

    <Fact>
    Public Sub MasterSet3CopiesProductsTablesModifiersAndRecipes()
        Dim t As String = m_Run.Target
        Assert.All(m_Run.Rows(2), Sub(row) Assert.StartsWith("Green ", row))
        Assert.Equal(11, m_Run.Rows(2).Length)
        Assert.Equal({"Green 6", "Green 3", "Green 2", "Green 2"}, m_Run.Rows(2).Take(4))
        ' A null print name or barcode stops no product; a barcode or name that is taken keeps the unit, and the name's retry the barcode.
        Assert.Equal("P004//Kg; P010//Kg; P011/Soda Tin/Kg", Rows(t, "select p.ProductID, p.PrintName, u.UnitName from ProductMaster p join UnitMaster u on u.UnitID = p.UnitID where p.ProductID in ('P004', 'P010', 'P011') order by p.ProductID"))
        Assert.Equal("8900011", Rows(t, "select UPCEAN from ProductMaster where ProductID = 'P011'"))
        Assert.Matches("^P001/Cola 500ml/Sunny/Soft Drinks/VAT 5%; P002/Lemon Soda/Fresh/Soft Drinks/VAT 5%; P003/White Shirt/Sunny/Formal Shirts/VAT 12\.5% Incl; P004/Basmati Rice/Fresh/Soft Drinks/VAT 5%; P010/Orange Juice/Fresh/Soft Drinks/VAT 5%; P011/[0-9A-Z]{5}/Fresh/Soft Drinks/VAT 5%$",
                     Rows(t, "select p.ProductID, p.ProductName, b.BrandName, s.SubGroupName, x.TaxName from ProductMaster p join BrandMaster b on b.BrandID = p.BrandID join SubGroupMaster s on s.SubGroupID = p.SubGroupID join TaxMaster x on x.TaxID = p.TaxIDSale order by p.ProductID"))
        Assert.Equal("P001/Acme Supplies//; P002/Cash//; P003/Beta Wholesale/Small/Blue",
                     Rows(t, "select c.ProductID, a.AccountName, l1.DataName, l2.DataName from ProductChildMaster c join AccountMaster a on a.AccountID = c.AccountID left join MatrixListMaster l1 on l1.DataID = c.MatrixListID1 left join MatrixListMaster l2 on l2.DataID = c.MatrixListID2 order by c.ProductID"))
        ' A menu item takes no earlier item's modifier or forced questions.
        Assert.Equal("Apparel/White Shirt///; Drinks/Cola 500ml/Extra Ice/With Ice?/; Drinks/Lemon Soda/Extra Ice//",
                     Rows(t, "select m.MenuName, p.ProductName, x.ModifierName, q1.ForcedQuestionName, q2.ForcedQuestionName from RestMenuChild c join RestMenuMaster m on m.MenuID = c.MenuID join ProductMaster p on p.ProductID = c.ProductID left join RestModifierMaster x on x.ModifierID = c.ModifierID left join ForcedQuestionMaster q1 on q1.ForcedQuestionID = c.ForcedQuestionID1 left join ForcedQuestionMaster q2 on q2.ForcedQuestionID = c.ForcedQuestionID2 order by 1, 2"))
        ' A forced question with more than five child products goes in.
        Assert.Equal("With Ice?; Gift Wrap?", Rows(t, "select ForcedQuestionName from ForcedQuestionMaster order by ForcedQuestionID"))
        Assert.Equal("Admin/Administrator; Clerk One/Cashier; Clerk Two/Administrator", Rows(t, "select u.UserName, d.DesignationName from UserMaster u join DesignationMaster d on d.DesignationID = u.DesignationID order by u.UserID"))
        Assert.Equal("Hall/1/H1; Hall/2/H2; Hall/4/H4; Terrace/1/T1; Terrace/2/T2", Rows(t, "select m.LayoutName, c.Position, c.TableName from LayoutChild c join LayoutMaster m on m.LayoutID = c.LayoutID order by m.LayoutName, c.Position"))
        Assert.Equal("Extra Ice/Cola 500ml; Extra Ice/Lemon Soda; No Sugar/Cola 500ml", Rows(t, "select m.ModifierName, p.ProductName from RestModifierChild c join RestModifierMaster m on m.ModifierID = c.ModifierID join ProductMaster p on p.ProductID = c.ProductID order by 1, 2"))
        Assert.Equal("Lemon Soda/Cola 500ml; Lemon Soda/White Shirt", Rows(t, "select p.ProductName, r.ProductName from ProductRecipeMaster x join ProductMaster p on p.ProductID = x.ProductID join ProductMaster r on r.ProductID = x.RecipeProductID order by 2"))
    End Sub

    ''' <summary>A rate type whose name the new database already holds goes in under the next RandomNumber name, and the log says so.</summary>
    <Fact>
    Public Sub ANameThatExistsTakesTheNextRandomNumberName()
        Dim target As String = Db.NewName("Dup")
        Dim log As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Migration.log")
        Using wizard As New Wizard()
            wizard.StartNewMigration(target)
            Db.Query(target, "insert into RateTypeMaster(RateTypeName) values('Retail')")
            Dim logged As Integer = If(IO.File.Exists(log), IO.File.ReadAllText(log).Length, 0)
            MasterSetRun.Migrate(wizard)
            Assert.Equal("Green 2", MasterSetRun.GridRows(wizard, "fgFR6m1")(1))
            Assert.Contains("TransferRateTypeMaster -- RateTypeName Change to 00001", IO.File.ReadAllText(log).Substring(logged))
        End Using
        Assert.Equal("Retail; 00001; Wholesale", Rows(target, "select RateTypeName from RateTypeMaster order by RateTypeID"))
    End Sub

    ''' <summary>
    ''' Naming the migrated target again opens the partial migration page; after a date range the
    ''' master stages run green and copy nothing.
    ''' </summary>
    <Fact>
    Public Sub AnExistingTargetTakesADateRangeAndTheMasterStagesCopyNothing()
        Dim counts As Func(Of String) = Function() String.Join(" ", Db.Query(m_Run.Target, "select name from sys.tables order by name").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & "=" & Db.Scalar(m_Run.Target, "select count(*) from " & r(0)).ToString()))
        Dim before As String = counts()
        Assert.Contains("RateTypeMaster=2 ", before)
        Using wizard As New Wizard()
            wizard.OpenServerPage()
            wizard.NameTarget(m_Run.Target)
            Assert.True(wizard.WaitForPage("PartialMigraion", 120), "the partial migration page did not show")
            wizard.Run(Sub()
                           wizard.Find(Of DateEdit)("dtFrom").EditValue = New Date(2026, 1, 1)
                           wizard.Find(Of DateEdit)("DtTo").EditValue = New Date(2026, 6, 30)
                       End Sub)
            MasterSetRun.NextStage(wizard, 0)
            For stage As Integer = 0 To 2
                If stage > 0 Then MasterSetRun.NextStage(wizard, stage)
                MasterSetRun.Migrate(wizard)
                Assert.All(MasterSetRun.GridRows(wizard, MasterSetRun.Grids(stage)), Sub(row) Assert.StartsWith("Green ", row))
            Next
        End Using
        Assert.Equal(before, counts())
    End Sub

End Class

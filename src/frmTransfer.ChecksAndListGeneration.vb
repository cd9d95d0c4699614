Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard
Imports DevExpress.Utils
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Rebuilds the FR5 ProductChild table from the per-property rows in ProductChildDetailEval and
    ''' ProductChildDetailNotEval, which hold one PropertyValue per product child and property ID.
    ''' Everything runs as one SQL batch. Property rows are split by ID into seven FR5PCDE staging
    ''' tables, and text values are trimmed or capped so later conversions succeed. ProductChild is
    ''' then refilled with default values, and each of its columns is set from the matching staging
    ''' table.
    ''' </summary>
    Private Function OptimiseFR5() As Boolean
        Try
            Dim com As SqlCommand
            ' The batch begins by dropping staging tables left by an earlier run that stopped
            ' partway, because SELECT INTO fails when its target table already exists; the same
            ' tables are dropped again at the end. ProductChild is then emptied and refilled with
            ' one row per distinct ProductID and ChildID pair. ProductChildID is written with the
            ' same ProductID + ChildID expression on both detail tables and on ProductChild, so
            ' every later lookup that matches on ProductChildID lines up with the row it fills.
            Dim sqlstr As String

            ' Before any conversion the text is prepared. Replacing '.00' in the ID 8 and 9 values
            ' turns '12.00' into '12', which CONVERT(Int) accepts when size and color names are
            ' looked up. Values longer than 10 characters for IDs 16 to 18 become '9999999.99',
            ' which fits Decimal(10,2). A value longer than 5 characters for ID 29 becomes
            ' '999.99', the largest Decimal(5,2). For example, '1234.5' has six characters and
            ' would overflow MinusPercent, so it is replaced first. Size or color codes with no
            ' match in SizeMaster or Color become NULL.
            sqlstr = "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDECost]')) " &
                               "DROP TABLE FR5PCDECost; " &
                               "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDEText]')) " &
                               "DROP TABLE FR5PCDEText; " &
                               "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDEOther]')) " &
                               "DROP TABLE FR5PCDEOther; " &
                               "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDESize]')) " &
                               "DROP TABLE FR5PCDESize; " &
                               "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDEColor]')) " &
                               "DROP TABLE FR5PCDEColor; " &
                               "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDNECost]')) " &
                               "DROP TABLE FR5PCDNECost; " &
                               "if exists (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[FR5PCDNEText]')) " &
                               "DROP TABLE FR5PCDNEText; " &
                               "delete from ProductChild; " &
                               "UPDATE ProductChildDetailEval SET PropertyValue=replace(PropertyValue,'.00','') where ID=8; " &
                               "UPDATE ProductChildDetailEval SET PropertyValue=replace(PropertyValue,'.00','') where ID=9; " &
                               "UPDATE ProductChildDetailEval SET ProductChildID = ProductID + ChildID; " &
                               "UPDATE ProductChildDetailNotEval SET ProductChildID = ProductID + ChildID; " &
                               "INSERT INTO ProductChild (ProductID, ChildID, ProductChildID, ProductTypeID, " &
                               "SalePrice, PurchaseCost,AccountID, WarehouseID, Field3, Field4, Field5, PurchasePrice, " &
                               "MinusPercent, PlusPercent, MaxRetailPrice,MarkUp, Margin, Discount, MatrixID) " &
                               "SELECT DISTINCT ProductID, ChildID, ProductID+ChildID AS ProductChildID, " &
                               "0, 0, 0, 0, '0001', '', '', '', 0, 0, 0, 0, 0, 0, 0, 0 " &
                               "FROM ProductChildDEtailEval " &
                               "SELECT * INTO FR5PCDECost FROM ProductChildDetailEval " &
                               "WHERE ID=12 OR ID=19 OR ID=13 " &
                               "SELECT * INTO FR5PCDEText FROM ProductChildDetailEval " &
                               "WHERE ID=27 OR ID=26 OR ID=10 " &
                               "SELECT * INTO FR5PCDEOther FROM ProductChildDetailEval " &
                               "WHERE ID=4 OR ID=2 OR ID=5 OR ID=7 " &
                               "SELECT * INTO FR5PCDESize FROM ProductChildDetailEval " &
                               "WHERE ID=8 " &
                               "SELECT * INTO FR5PCDEColor FROM ProductChildDetailEval " &
                               "WHERE ID=9 " &
                               "SELECT * INTO FR5PCDNECost FROM ProductChildDetailNotEval " &
                               "WHERE ID=28 OR ID=29 OR ID=30 " &
                               "SELECT * INTO FR5PCDNEText FROM ProductChildDetailNotEval " &
                               "WHERE ID=15 OR ID=16 OR ID=17 OR ID=18; " &
                               "UPDATE FR5PCDNEText SET PropertyValue = '9999999.99' WHERE LEN(PropertyValue) > 10 AND ID = 16; " &
                               "UPDATE FR5PCDNEText SET PropertyValue = '9999999.99' WHERE LEN(PropertyValue) > 10 AND ID = 17; " &
                               "UPDATE FR5PCDNEText SET PropertyValue = '9999999.99' WHERE LEN(PropertyValue) > 10 AND ID = 18; " &
                               "UPDATE FR5PCDNECost SET PropertyValue = '999.99' WHERE LEN(PropertyValue) > 5 AND ID = 29; " &
                               "UPDATE FR5PCDEColor SET PropertyValue = " &
                               "(SELECT ColorName FROM Color WHERE CONVERT(Int, FR5PCDEColor.PropertyValue) = ColorID); " &
                               "UPDATE FR5PCDESize SET PropertyValue = " &
                               "(SELECT SizeName FROM SizeMaster WHERE CONVERT(Int, FR5PCDESize.PropertyValue) = SizeID); " &
                               "UPDATE ProductChild " &
                               "SET ProductTypeID = (SELECT ISNULL(CONVERT(Int, MAX(PropertyValue)),0) " &
                               "FROM FR5PCDECost WHERE ID = 12 AND ProductChildID = ProductChild.ProductChildID), " &
                               "SalePrice = (SELECT ISNULL(CONVERT(Decimal(13,2), MAX(PropertyValue)),0) " &
                               "FROM FR5PCDECost WHERE ID = 19 AND ProductChildID = ProductChild.ProductChildID), " &
                               "PurchaseCost = (SELECT ISNULL(CONVERT(Decimal(13,2), MAX(PropertyValue)),0) " &
                               "FROM FR5PCDECost WHERE ID = 13 AND ProductChildID = ProductChild.ProductChildID), " &
                               "AccountID = (SELECT ISNULL(CONVERT(Int, MAX(PropertyValue)),0) " &
                               "FROM FR5PCDEText WHERE ID = 27 AND ProductChildID = ProductChild.ProductChildID), " &
                               "WarehouseID = (SELECT ISNULL(MAX(PropertyValue),'0001') FROM FR5PCDEText " &
                               "WHERE ID = 26 AND ProductChildID = ProductChild.ProductChildID), " &
                               "Field1 = (SELECT MAX(PropertyValue) FROM FR5PCDESize " &
                               "WHERE ProductChildID = ProductChild.ProductChildID), " &
                               "Field2 = (SELECT MAX(PropertyValue) FROM FR5PCDEColor " &
                               "WHERE ProductChildID = ProductChild.ProductChildID), " &
                               "Field3 = ISNULL((SELECT MAX(PropertyValue) FROM FR5PCDEText AS PCDE " &
                               "WHERE PCDE.ID = 10 AND ProductChildID = ProductChild.ProductChildID),''), " &
                               "Field4 = '', Field5 = '', " &
                               "PurchasePrice = (SELECT CONVERT(Decimal(13,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNECost AS PCDE WHERE PCDE.ID = 28 AND " &
                               "ProductChildID = ProductChild.ProductChildID), " &
                               "MinusPercent = (SELECT CONVERT(Decimal(5,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNECost AS PCDE WHERE PCDE.ID = 29 AND " &
                               "ProductChildID = ProductChild.ProductChildID), " &
                               "PlusPercent = (SELECT CONVERT(Decimal(5,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNECost AS PCDE WHERE PCDE.ID = 30 AND " &
                               "ProductChildID = ProductChild.ProductChildID), " &
                               "MaxRetailPrice = (SELECT CONVERT(Decimal(13,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNEText AS PCDE WHERE PCDE.ID = 15 AND " &
                               "ProductChildID = ProductChild.ProductChildID), " &
                               "MarkUp = (SELECT CONVERT(Decimal(10,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNEText AS PCDE WHERE PCDE.ID = 16 AND " &
                               "ProductChildID = ProductChild.ProductChildID), " &
                               "Margin = (SELECT CONVERT(Decimal(10,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNEText AS PCDE WHERE PCDE.ID = 17 AND " &
                               "ProductChildID = ProductChild.ProductChildID), " &
                               "Discount = (SELECT CONVERT(Decimal(10,2), ISNULL(MAX(PropertyValue),0)) " &
                               "FROM FR5PCDNEText AS PCDE WHERE PCDE.ID = 18 AND " &
                               "ProductChildID = ProductChild.ProductChildID); " &
                               "UPDATE ProductChild SET Field1 = (SELECT PropertyValue FROM FR5PCDEOther " &
                               "WHERE ID = 4 AND ProductChildID = ProductChild.ProductChildID) WHERE Field1 IS NULL;" &
                               "UPDATE ProductChild SET Field2 = (SELECT PropertyValue FROM FR5PCDEOther " &
                               "WHERE ID = 2 AND ProductChildID = ProductChild.ProductChildID) WHERE Field2 IS NULL; " &
                               "UPDATE ProductChild SET Field1 = (SELECT PropertyValue FROM FR5PCDEOther " &
                               "WHERE ID = 5 AND ProductChildID = ProductChild.ProductChildID) WHERE Field1 IS NULL; " &
                               "UPDATE ProductChild SET Field2 = (SELECT PropertyValue FROM FR5PCDEOther " &
                               "WHERE ID = 7 AND ProductChildID = ProductChild.ProductChildID) WHERE Field2 IS NULL; " &
                               "UPDATE ProductChild SET Field1 = ISNULL(Field1,''), Field2 = ISNULL(Field2,''); " &
                               "UPDATE ProductChild SET MatrixID = " &
                               "(SELECT PM.MatrixID FROM ProductMaster AS PM " &
                               "WHERE ProductChild.ProductID = PM.ProductID); " &
                               "DROP TABLE FR5PCDECost; " &
                               "DROP TABLE FR5PCDEText; " &
                               "DROP TABLE FR5PCDEOther; " &
                               "DROP TABLE FR5PCDESize; " &
                               "DROP TABLE FR5PCDEColor; " &
                               "DROP TABLE FR5PCDNECost; " &
                               "DROP TABLE FR5PCDNEText; "

            ' In the main ProductChild update each column reads MAX(PropertyValue) for its ID and
            ' ProductChildID, so duplicate property rows collapse to one value. A missing property
            ' gives NULL, which ISNULL turns into 0, or into '0001' for WarehouseID and '' for
            ' Field3. Field1 and Field2 come first from the size and color tables. Where those are
            ' NULL, Field1 falls back to ID 4 and then ID 5, and Field2 to ID 2 and then ID 7;
            ' anything still NULL becomes ''. MatrixID is copied from ProductMaster by ProductID.
            com = New SqlCommand(sqlstr, FR5Conn)
            ' Open throws if FR5Conn is already open, so nothing else may hold the shared
            ' connection open when this runs.
            com.Connection.Open()
            ' Zero removes the time limit, so the batch is not cut off at the default 30 seconds.
            com.CommandTimeout = 0
            ' The batch runs without an explicit transaction, so when a statement fails, the
            ' statements before it stay applied. ProductChild can then be left emptied or partly
            ' filled, and any staging tables left behind are removed by the leading drops of the
            ' next run.
            com.ExecuteNonQuery()
            ' This line is reached only when the whole batch succeeded; the catch path does not
            ' close FR5Conn, but it ends the application.
            com.Connection.Close()
        Catch ex As Exception
            ' Any failure is logged, then End terminates the whole application, so no caller
            ' continues after a failed rebuild.
            CreateLog("Optimise Fr5 -- " & ex.Message)
            ' The message box is modal with this form as owner, so End runs only after the user
            ' dismisses it.
            XtraMessageBox.Show(Me, "There is Some Problem with FR5 Database ", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End Try
    End Function
    ''' <summary>
    ''' Reads DatabaseVersion from the Server table through FR5Conn and returns True when it is 215
    ''' or more. Da.Fill opens FR5Conn if it is closed and closes it again afterwards; an already
    ''' open connection is left open.
    ''' </summary>
    Private Function CheckVersion() As Boolean
        Dim Com As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable
        Try
            Dim strSql As String = "Select DatabaseVersion from Server"
            Dt = New DataTable
            Da = New SqlDataAdapter
            Com = New SqlCommand(strSql, FR5Conn)
            Da.SelectCommand = Com
            Da.Fill(Dt)
            ' Only the first row of Server counts. An empty table throws on Rows(0) and a
            ' non-numeric value throws on the comparison; both return False, the same as a version
            ' below 215.
            If Dt.Rows(0)(0) >= 215 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads ServerClient from the same Server table over FR5Conn, and Fill handles the connection
    ''' the same way as in CheckVersion.
    ''' </summary>
    Private Function CheckServer() As Boolean
        Dim Com As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable
        Try

            Dim strSql As String = "Select ServerClient from Server"
            Dt = New DataTable
            Da = New SqlDataAdapter
            Com = New SqlCommand(strSql, FR5Conn)
            Da.SelectCommand = Com
            Da.Fill(Dt)
            ' Compared in lower case, so "Server" and "SERVER" both pass. Any other value, an
            ' empty table or a failed query returns False.
            If Dt.Rows(0)(0).ToString.ToLower = "server" Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the largest value of FieldName in TableName on FR6Conn, cast to int and widened to
    ''' Int64; for example, a maximum of 42 returns 42. A maximum outside the int range makes the
    ''' cast fail, which also returns 1.
    ''' </summary>
    Private Function CheckFr6Data(ByVal TableName As String, ByVal FieldName As String) As Int64
        Dim Com As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable
        Try
            ' The names are pasted unquoted into the SQL text, so they must be plain table and
            ' column names. MAX always yields one row, holding DBNull when the table is empty.
            ' Converting DBNull to Int64 throws, so an empty table returns 1, and so does any
            ' query error.
            Dim strSql As String = "Select cast(max(" & FieldName & ")as int) from " & TableName
            Dt = New DataTable
            Da = New SqlDataAdapter
            Com = New SqlCommand(strSql, FR6Conn)
            Da.SelectCommand = Com
            Da.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Return Dt.Rows(0)(0)
            Else
                Return 1
            End If
        Catch ex As Exception
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' Checks FR6 for both an OPOSMaster row and a Server row and, when both exist, stores the
    ''' first joined row's LocationID in the form field CurrentLocationID.
    ''' </summary>
    Private Function CheckFr6CountData() As Boolean
        Dim Com As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable
        Try
            ' The cross join returns rows only when both OPOSMaster and Server have rows, and
            ' LocationID is read from the first of them.
            Dim strSql As String = "Select * from OPOSMaster,Server"
            Dt = New DataTable
            Da = New SqlDataAdapter
            Com = New SqlCommand(strSql, FR6Conn)
            Da.SelectCommand = Com
            Da.Fill(Dt)
            ' This count test passes for every result. An empty join therefore reaches Rows(0),
            ' which throws, and the method returns False without setting CurrentLocationID.
            If Dt.Rows.Count > -1 Then
                CurrentLocationID = Dt.Rows(0)("LocationID")
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds ProductChild in the old database first, then fills five pairs of side-by-side
    ''' grids, each FR5 grid listing one block of tables, and moves the wizard on.
    ''' </summary>
    Private Sub GenerateList()
        ' ProductChild is rebuilt before any list is drawn, and OptimiseFR5 ends the application
        ' on failure, so the lists below are built only after a successful rebuild.
        OptimiseFR5()
        ' dt is the only table in ds, so ds.Tables(0) and ds.Tables("DataTable") below both refer
        ' to this one scratch table, which every block reuses.
        Dim dc1, dc2, dc3 As DataColumn
        Dim ds As New DataSet("DataSetSample")
        Dim dt As New DataTable("DataTable")
        dc1 = New DataColumn("ID")
        dc1.DataType = GetType(String)
        dc2 = New DataColumn("Table Name")
        dc2.DataType = GetType(String)
        dc3 = New DataColumn("Records")
        dc3.DataType = GetType(Integer)
        dt.Columns.Add(dc1)
        dt.Columns.Add(dc2)
        dt.Columns.Add(dc3)
        ds.Tables.Add(dt)
        ' The order of these calls fixes the grid rows: with the header row at 0, the table added
        ' at position n, counting from 0, sits on row n + 1. TransferCityMaster,
        ' TransferGroupMaster and TransferWarehouseMaster write their counts to rows 9, 10 and 11
        ' of fgFR6m1, which are CityMaster, GroupMaster and warehousemaster here. Inserting or
        ' reordering a row therefore shifts those targets.
        AddGridRow(ds, "CompanyMaster", 0)
        AddGridRow(ds, "RateType", 0)
        AddGridRow(ds, "CRMSchemeMaster", 0)
        AddGridRow(ds, "TaxTypeMaster", 0)
        AddGridRow(ds, "SizeMaster", 0)
        AddGridRow(ds, "CostCentre", 0)
        AddGridRow(ds, "CRMCardType", 0)
        AddGridRow(ds, "statemaster", 0)
        AddGridRow(ds, "CityMaster", 0)
        AddGridRow(ds, "GroupMaster", 1)
        AddGridRow(ds, "warehousemaster", 1)



        ' Each FR5 grid is given 0 and half of Master1.Width, and its FR6 partner is given this
        ' grid's Right edge, so the two grids sit side by side at equal width.
        GridCommonSettings(fgFR5m1, 0, 50, Master1.Width / 2, Master1.Height - 55, 12, 3, ScrollBars.None)
        ' Copy gives the grid its own table. Clearing the shared rows right after leaves the
        ' grid's data intact and starts the next block empty.
        fgFR5m1.DataSource = ds.Tables("DataTable").Copy
        fgFR5m1.Rows(5).Visible = False
        ds.Tables(0).Rows.Clear()
        GridSetting(fgFR5m1)

        ' The FR6 grid gets no DataSource here. The transfer steps fill its column 1 with their
        ' running counts, which is why that column is widened to half the grid and column 0 is
        ' hidden.
        GridCommonSettings(fgFR6m1, fgFR5m1.Right, 50, Master1.Width / 2, Master1.Height - 55, 12, 3, ScrollBars.None)
        GridSetting(fgFR6m1)
        fgFR6m1.Cols(1).Width = fgFR6m1.Width / 2
        fgFR6m1.Cols(0).Visible = False
        ' Hides CostCentre's row, as fgFR5m1 does once its header row is added, so the side-by-side rows stay aligned.
        fgFR6m1.Rows(6).Visible = False
        CreateFooter(Footer1, fgFR5m1)
        AddImageToGrid(fgFR6m1)
        ' Second block, shown in fgFR5m2 and fgFR6m2. TransferModeOfPaymentMaster writes to row 2
        ' and TransferModeOfPaymentChildMaster to row 3, the positions of ModeOfPayment and
        ' ModeOfPaymentChild after accountmaster.
        AddGridRow(ds, "accountmaster", 1)
        AddGridRow(ds, "ModeOfPayment", 0)
        AddGridRow(ds, "ModeOfPaymentChild", 0)
        AddGridRow(ds, "Entity", 0)
        AddGridRow(ds, "brand", 0)
        AddGridRow(ds, "Matrixmaster", 1)
        AddGridRow(ds, "Department", 0)
        AddGridRow(ds, "Productgroup", 0)
        AddGridRow(ds, "Taxmaster", 1)
        AddGridRow(ds, "TaxChild", 0)
        AddGridRow(ds, "Subgroup", 0)
        AddGridRow(ds, "Units", 0)
        AddGridRow(ds, "Color", 0)

        GridCommonSettings(fgFR5m2, 0, 50, Master1.Width / 2, Master1.Height - 55, 13, 3, ScrollBars.None)
        fgFR5m2.DataSource = ds.Tables("DataTable").Copy
        ds.Tables(0).Rows.Clear()
        GridSetting(fgFR5m2)

        GridCommonSettings(fgFR6m2, fgFR5m2.Right, 50, Master1.Width / 2, Master1.Height - 55, 14, 3, ScrollBars.None)
        GridSetting(fgFR6m2)
        fgFR6m2.Cols(1).Width = fgFR6m2.Width / 2
        fgFR6m2.Cols(0).Visible = False
        CreateFooter(Footer2, fgFR5m2)
        AddImageToGrid(fgFR6m2)

        ' Third block. The ProductChild listed here is the table OptimiseFR5 rebuilt at the start
        ' of this method.
        AddGridRow(ds, "ProductMaster", 0)
        AddGridRow(ds, "ProductChild", 0)
        AddGridRow(ds, "UserMaster", 0)
        AddGridRow(ds, "RestCancellationReason", 0)
        AddGridRow(ds, "RestForcedQuestionMaster", 0)
        AddGridRow(ds, "RestForcedQuestionChild", 0)
        AddGridRow(ds, "RestTableMaster", 0)
        AddGridRow(ds, "RestTableChild", 0)
        AddGridRow(ds, "RestModifier", 0)
        AddGridRow(ds, "RestMenu", 0)
        AddGridRow(ds, "productRecipe", 0)

        GridCommonSettings(fgFR5m3, 0, 50, Master1.Width / 2, Master1.Height - 55, 11, 3, ScrollBars.None)
        fgFR5m3.DataSource = ds.Tables("DataTable").Copy
        ds.Tables(0).Rows.Clear()
        GridSetting(fgFR5m3)

        GridCommonSettings(fgFR6m3, fgFR5m3.Right, 50, Master1.Width / 2, Master1.Height - 55, 12, 3, ScrollBars.None)
        GridSetting(fgFR6m3)
        fgFR6m3.Cols(1).Width = fgFR6m3.Width / 2
        fgFR6m3.Cols(0).Visible = False
        CreateFooter(Footer3, fgFR5m3)
        AddImageToGrid(fgFR6m3)

        ' The fourth block and the fifth block below each list fifteen tables, and each block's
        ' rows are cleared from the scratch table before the next block is added.
        AddGridRow(ds, "TransactionMaster", 1)
        AddGridRow(ds, "TransactionChild", 1)
        AddGridRow(ds, "RefChild", 1)
        AddGridRow(ds, "PurchaseOrderHeader", 1)
        AddGridRow(ds, "PurchaseOrderDetail", 1)
        AddGridRow(ds, "PurchaseOrderFooter", 1)
        AddGridRow(ds, "PurchaseHeader", 1)
        AddGridRow(ds, "PurchaseDetail", 1)
        AddGridRow(ds, "PurchaseFooter", 1)
        AddGridRow(ds, "PurchaseHeaderReturn", 1)
        AddGridRow(ds, "PurchaseDetailReturn", 1)
        AddGridRow(ds, "PurchaseFooterReturn", 1)
        AddGridRow(ds, "SaleOrderHeader", 1)
        AddGridRow(ds, "SaleOrderDetail", 1)
        AddGridRow(ds, "SaleOrderFooter", 1)

        GridCommonSettings(fgFR5T, 0, 50, Master1.Width / 2, Master1.Height - 55, 15, 3, ScrollBars.None)
        fgFR5T.DataSource = ds.Tables("DataTable").Copy
        ds.Tables(0).Rows.Clear()
        GridSetting(fgFR5T)

        GridCommonSettings(fgFR6T, fgFR5T.Right, 50, Master1.Width / 2, Master1.Height - 55, 16, 3, ScrollBars.None)
        GridSetting(fgFR6T)
        fgFR6T.Cols(1).Width = fgFR6T.Width / 2
        fgFR6T.Cols(0).Visible = False
        CreateFooter(Footer4, fgFR5T)
        AddImageToGrid(fgFR6T)

        AddGridRow(ds, "SaleOrderPayment", 1)
        AddGridRow(ds, "SaleHeader", 1)
        AddGridRow(ds, "SaleDetail", 1)
        AddGridRow(ds, "SaleFooter", 1)
        AddGridRow(ds, "SalePayment", 1)
        AddGridRow(ds, "SaleHeaderReturn", 1)
        AddGridRow(ds, "SaleDetailReturn", 1)
        AddGridRow(ds, "SaleFooterReturn", 1)
        AddGridRow(ds, "SalePaymentReturn", 1)
        AddGridRow(ds, "PhysicalStockMaster", 1)
        AddGridRow(ds, "PhysicalStockChild", 1)
        AddGridRow(ds, "Production", 1)
        AddGridRow(ds, "TransferMaster", 1)
        AddGridRow(ds, "TransferChild", 1)
        AddGridRow(ds, "DueFromCustomers", 1)

        GridCommonSettings(fgFR5T2, 0, 50, Master1.Width / 2, Master1.Height - 55, 15, 3, ScrollBars.None)
        fgFR5T2.DataSource = ds.Tables("DataTable").Copy
        ds.Tables(0).Rows.Clear()
        GridSetting(fgFR5T2)

        GridCommonSettings(fgFR6T2, fgFR5T2.Right, 50, Master1.Width / 2, Master1.Height - 55, 16, 3, ScrollBars.None)
        GridSetting(fgFR6T2)
        fgFR6T2.Cols(1).Width = fgFR6T2.Width / 2
        fgFR6T2.Cols(0).Visible = False
        CreateFooter(Footer5, fgFR5T2)
        AddImageToGrid(fgFR6T2)

        ' Navigation is enabled only after all five grid pairs are filled. SelectedPageIndex 2 is
        ' set first, but the SelectedPage assignment below decides the page the wizard ends on.
        Master1.AllowNext = True
        Master1.AllowBack = True
        wc1.SelectedPageIndex = 2
        PictureEdit1.Visible = False
        Button1.Visible = True
        ' Records which server and which pair of databases this run used.
        CreateStateLog(vbCrLf _
            & vbCrLf & "ServerName : " & cbServer.Text _
            & vbCrLf & "FR5 DatabaseName : " & m_FR5Data _
            & vbCrLf & "FR6 DatabaseName : " & m_FR6Data _
            & vbCrLf & "------------------------------------------------------------------")
        ' MigrationMode 0 routes through the partial migration page. Any other value hides that
        ' page and goes straight to wpProcess.
        If MigrationMode = 0 Then
            Me.PartialMigraion.Visible = True
            wc1.SelectedPage = PartialMigraion
        Else
            Me.PartialMigraion.Visible = False
            wc1.SelectedPage = wpProcess
        End If
        ' When threadGenerateList is Nothing the Abort call throws; the catch still clears threadGenerateList, so threadGenerateList ends as Nothing
        ' either way.
        Try
            threadGenerateList.Abort()
            threadGenerateList = Nothing
        Catch ex As Exception
            threadGenerateList = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when DeleteFile completes without throwing. A missing file makes DeleteFile
    ''' throw FileNotFoundException, and that, like an IO or permission error, returns False.
    ''' </summary>
    Function DeleteDB(ByVal LocCode As String) As Boolean
        Dim LocationCode As String = LocCode
        Try
            ' With AllDialogs, a user cancelling the delete raises OperationCanceledException, so
            ' a cancel returns False like any other failure. The file goes to the Recycle Bin
            ' rather than being removed outright.
            My.Computer.FileSystem.DeleteFile(
                "C:\Test.txt",
                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs,
                Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

End Class

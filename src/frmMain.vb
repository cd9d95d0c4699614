' Copies master data from one SQL Server database into another through a Windows form. One button
' first empties the target tables and then fills them again from the source, table by table, with
' a single progress bar showing how far each table has got. Both connections are shared fields
' built when the form loads. The nested clsDataAccess class reads through whichever connection it
' is given, but it always deletes and inserts through the target connection, so that connection
' must already be open. Most references are not copied as numbers: each dependent row looks up the
' target's id by matching a name, so parent tables have to be filled before the tables that refer
' to them.
Imports System.Data.SqlClient

Public Class frmMain

    ''' <summary>
    ''' Source connection. Transfer_Proc reads every source table through it, and it is opened only
    ''' for the length of the transfer.
    ''' </summary>
    Shared FR5Conn As SqlConnection
    ''' <summary>
    ''' Target connection. It is Shared so the nested clsDataAccess class can use it directly: every
    ''' delete and insert there runs on it, so it must be open before any of those helpers is
    ''' called.
    ''' </summary>
    Shared FR6Conn As SqlConnection
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Ten slots of which Transfer_Proc uses slots 0 to 5. Slot 0 holds the source rows of the
    ''' current step, and the higher slots hold the per-row queries made inside a loop, mostly name
    ''' lookups in the target. Each slot is set to Nothing once its rows have been used.
    ''' </summary>
    Dim ds(9) As DataSet
    ''' <summary>
    ''' Scratch text for the query of the current step. Every step assigns it before using it, so no
    ''' query text carries over from one step to the next.
    ''' </summary>
    Dim SQLCommString As String = ""

    ''' <summary>
    ''' The default server and database names are put into the boxes first because the connection
    ''' strings built below are read from those boxes.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtFR5Server.Text = "sqlhost.example"
        txtFR6Server.Text = "sqlhost.example"
        txtFR5Data.Text = "FR5Data"
        txtFR6Data.Text = "FR6BlankDB"

        ' The connection strings are built once when the form loads, with the login from the
        ' SqlUser and SqlPassword settings of App.config. Editing the server or database boxes
        ' afterwards does not change where data is read or written.
        FR5Conn = New SqlConnection("data source=" & txtFR5Server.Text & ";initial catalog=" & txtFR5Data.Text & ";uid=" & System.Configuration.ConfigurationManager.AppSettings("SqlUser") & ";pwd=" & System.Configuration.ConfigurationManager.AppSettings("SqlPassword"))
        FR6Conn = New SqlConnection("data source=" & txtFR6Server.Text & ";initial catalog=" & txtFR6Data.Text & ";uid=" & System.Configuration.ConfigurationManager.AppSettings("SqlUser") & ";pwd=" & System.Configuration.ConfigurationManager.AppSettings("SqlPassword"))

        ' The timer is left disabled with a 100 ms interval, so its Tick handler does not fire
        ' unless something enables it.
        With Timer1
            .Enabled = False
            .Interval = 100
        End With
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stamps the time of day into three boxes: before the deletes, between the two phases, and
    ''' after the transfer. The gaps between them give how long each phase took. Transfer_Proc runs
    ''' even when Delete_Proc has reported an error, because both calls are made unconditionally.
    ''' </summary>
    Private Sub cmdTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTransfer.Click
        TextBox1.Text = TimeOfDay
        Delete_Proc()
        TextBox2.Text = TimeOfDay
        Transfer_Proc()
        TextBox3.Text = TimeOfDay
    End Sub

    ''' <summary>
    ''' Clears the target before a transfer so that a run does not leave two copies of the previous
    ''' run's rows. It opens and closes FR6Conn itself, so it can be called while that connection is
    ''' closed.
    ''' </summary>
    Private Sub Delete_Proc()

        Try
            ' DelTableData runs its command on FR6Conn without opening it, so the connection has
            ' to be opened here before the first delete.
            FR6Conn.Open()

            'sequence of deletions is important based on constraints
            clsDataAccess.DelTableData("delete from taxchild")
            clsDataAccess.DelTableData("delete from ProductChildMaster")
            clsDataAccess.DelTableData("delete from RateTypeMaster")
            ' isfixed<>1 leaves the fixed rows in place, so lookups and defaults in Transfer_Proc
            ' can still find them after the clear. Rows whose isfixed is NULL are kept as well,
            ' because the comparison with NULL is not true.
            clsDataAccess.DelTableData("delete from RestMenuMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from RestModifierChild")
            clsDataAccess.DelTableData("delete from RestModifierMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from SchemeMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from TaxTypeMaster")
            clsDataAccess.DelTableData("delete from sizemaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from ForcedQuestionMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from CostCenterMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from CancellationReasonMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from CardTypeMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from sessionmaster")
            ' Location and currency tables keep the row with id 1 instead of testing an isfixed
            ' flag.
            clsDataAccess.DelTableData("delete from locationmaster where locationid<>1")
            clsDataAccess.DelTableData("delete from accountmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from citymaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from statemaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from customermaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from countrymaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from customertypemaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from pricelistmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from currencymaster where currencyid<>1")
            clsDataAccess.DelTableData("delete from warehousemaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from matrixmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from taxmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from unitmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from productmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from brandmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from subgroupmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from productgroupmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from departmentmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from UserMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from DesignationChild")
            clsDataAccess.DelTableData("delete from DesignationMaster where isfixed<>1")
            ' The connection is closed before the message box appears, so it is not held open
            ' while the dialog waits for the user.
            FR6Conn.Close()
            MessageBox.Show("Delete process complete. Press Ok to continue.", "Deleted")
        Catch ex As Exception
            ' A failing delete stops the remaining deletes. The ones already run are not undone,
            ' because no transaction wraps them.
            FR6Conn.Close()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads each source table through FR5Conn and writes to FR6Conn in an order that puts parents
    ''' first. Countries come before states and cities, and those come before accounts. Accounts and
    ''' taxes come before tax children. Brands, groups, departments, subgroups, units, matrices and
    ''' taxes come before products. Products, accounts and matrices come before product children,
    ''' and designations come before users. A later step resolves ids by name in rows that an
    ''' earlier step inserted, so moving a step earlier makes its lookups miss and fall back to
    ''' defaults.
    ''' </summary>
    Private Sub Transfer_Proc()
        Try

            Dim RatetypeRow As DataRow
            Dim RestMenuRow As DataRow
            Dim ModifierRow As DataRow
            Dim TaxTypeRow As DataRow
            Dim SizeRow As DataRow
            Dim ForcedQRow As DataRow
            Dim ForcedQCRow As DataRow
            Dim SchemeRow As DataRow
            ' Reused by every step. In most steps it numbers the rows for the progress bar, and in
            ' the forced-question step it picks the answer slot.
            Dim counter As Integer

            counter = 1

            ' Both connections stay open for the whole run. SqlDataAdapter.Fill leaves an already
            ' open connection open, so the many lookups made through ExecuteDataSet do not reopen
            ' it each time.
            FR5Conn.Open()
            FR6Conn.Open()

            ' Most simple steps follow the same pattern: read the names from the source, leaving
            ' out the placeholder rows named [NONE] or [None], then insert only the name column
            ' into the matching target table.
            SQLCommString = "SELECT RateTypeName FROM RateType " & _
                            "where RateTypeName not in('[NONE]','[None]')"
            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)
            counter = 1
            ' The bar runs from 1 to the row count, and counter is set as each row finishes. With
            ' 3 rows it shows 1, 2 and then 3, so the bar is full on the last row.
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each RatetypeRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into RateTypeMaster(RateTypeName) values(@p0)", RatetypeRow.Item(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            SQLCommString = "SELECT MenuName FROM RestMenu " & _
             "where MenuName not in('[NONE]','[None]')"
            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each RestMenuRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into RestMenuMaster(MenuName) values(@p0)", RestMenuRow.Item(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            SQLCommString = "SELECT ModifierName FROM RestModifier " & _
            "where ModifierName not in('[NONE]','[None]')"
            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each ModifierRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into RestModifierMaster(ModifierName) values(@p0)", ModifierRow.Item(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            SQLCommString = "SELECT SchemeName,DateFrom,DateTo FROM CRMSchemeMaster " & _
            "where SchemeName not in('[NONE]','[None]')"

            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each SchemeRow In ds(0).Tables(0).Rows
                ' The scheme dates are passed through as the source values, so DateFrom and DateTo
                ' land in FromDateTime and ToDateTime without conversion.
                clsDataAccess.InsTableData("insert into SchemeMaster(SchemeName,FromDateTime,ToDateTime) values(@p0,@p1,@p2)", SchemeRow.Item(0).ToString, SchemeRow.Item(1), SchemeRow.Item(2))
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            SQLCommString = "SELECT TaxTypeName FROM TaxTypeMaster " & _
            "where TaxTypeName not in('[NONE]','[None]')"

            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each TaxTypeRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into TaxTypeMaster(TaxTypeName) values(@p0)", TaxTypeRow.Item(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            SQLCommString = "SELECT SizeName FROM SizeMaster " & _
            "where SizeName not in('[NONE]','[None]')"

            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each SizeRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into SizeMaster(SizeName) values(@p0)", SizeRow.Item(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ' Forced questions are read as distinct ids first. The details of each question and
            ' its child products are then fetched one question at a time through a LEFT JOIN.
            SQLCommString = "SELECT DISTINCT ForcedQuestionID	" & _
            "FROM RestForcedQuestionMaster where ForcedQuestionName not in('[NONE]','[None]')"
            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)

            Dim product() As String
            ' Holds up to five product ids for one question; further children are skipped. Each
            ' slot starts as a single space, and only the first two slots are written, as Answer1
            ' and Answer2. For example, children 101 and 205 give "101" and "205", and a single
            ' child 101 gives "101" and " ".
            ReDim product(4)

            ' All five slots are reset for every question, so a question with fewer children never
            ' inherits product ids left over from the question before it.
            For Each ForcedQRow In ds(0).Tables(0).Rows

                product(0) = " "
                product(1) = " "
                product(2) = " "
                product(3) = " "
                product(4) = " "

                SQLCommString = "SELECT rfq.ForcedQuestionID,rfq.ForcedQuestionName,rfq.EnforceAnAnswer,rfq.NumberOfChoices,rfqc.ProductID	" & _
                                "FROM RestForcedQuestionMaster rfq LEFT JOIN RestForcedQuestionChild rfqc ON rfq.ForcedQuestionID=rfqc.ForcedQuestionID where rfq.ForcedQuestionID=@p0"

                ' The question id from the outer row is bound as @p0. Because the join is a LEFT
                ' JOIN, a question with no children still returns one row, and its ProductID is
                ' null.
                ds(1) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn, ForcedQRow.Item(0))

                Dim ForcedQName As String = ""
                Dim EnforceAnAnswer As Integer = 0
                Dim NumberOfChoices As Integer = 0

                ' Name, enforce flag and choice count come from the first joined row. Every row
                ' returned here belongs to the same question, so they all carry the same values.
                If ds(1).Tables(0).Rows.Count > 0 Then
                    ForcedQName = ds(1).Tables(0).Rows(0).Item("ForcedQuestionName")
                    EnforceAnAnswer = ds(1).Tables(0).Rows(0).Item("EnforceAnAnswer")
                    NumberOfChoices = ds(1).Tables(0).Rows(0).Item("NumberOfChoices")
                End If

                counter = 1
                ' Fills the slots in the order the rows arrive. For a question that has no
                ' children, the null ProductID becomes an empty string in the first slot, and the
                ' second slot stays " ".
                For Each ForcedQCRow In ds(1).Tables(0).Rows
                    If counter <= 5 Then product(counter - 1) = ForcedQCRow.Item("ProductID").ToString
                    counter = counter + 1
                Next

                ' Every question gets its own insert, with no check for an existing name in the
                ' target.
                clsDataAccess.InsTableData("insert into ForcedQuestionMaster(ForcedQuestionName,EnforceAnswer,NoOfChoice,Answer1,Answer2) values(@p0,@p1,@p2,@p3,@p4)", ForcedQName, EnforceAnAnswer, NumberOfChoices, product(0), product(1))
                ds(1) = Nothing
            Next
            ds(0) = Nothing


            ' Administrator is left out together with the placeholder rows.
            SQLCommString = "SELECT DesignationID,DesignationName,BackDays,PostDays FROM Designation " & _
             "where DesignationName not in('[NONE]','[None]','Administrator')"
            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)

            Dim DesiRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each DesiRow In ds(0).Tables(0).Rows
                ' Unlike most steps, the source DesignationID is written as it is, so designations
                ' keep their source numbers in the target. Users later find their designation by
                ' name, not by this id.
                clsDataAccess.InsTableData("insert into DesignationMaster(DesignationID,DesignationName,BackDays,PostDays) values(@p0,@p1,@p2,@p3)", DesiRow(0), DesiRow(1).ToString, DesiRow(2), DesiRow(3))
                ProgressBar1.Value = counter
                counter = counter + 1
            Next

            ds(0) = Nothing

            SQLCommString = "SELECT CostCentreName FROM CostCentre " & _
             "where CostCentreName not in('[NONE]','[None]')"
            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)

            Dim costRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each costRow In ds(0).Tables(0).Rows
                ' Cost centres, card types and cancellation reasons are copied the same way: one
                ' insert per source row with no duplicate check. The flag columns are passed
                ' through unchanged.
                clsDataAccess.InsTableData("insert into CostCenterMaster(CostCenterName) values(@p0)", costRow(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next

            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CardName FROM CRMCardType " & _
            "where CardName not in('[NONE]','[None]')", FR5Conn)

            Dim cardtypeRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each cardtypeRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into CardTypeMaster(CardTypeName) values(@p0)", cardtypeRow(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next

            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CancellationReasonDescription,ReduceInventory,PrintOnReceipt,PrintOnKOT FROM RestCancellationReason " & _
             "where CancellationReasonDescription not in('[NONE]','[None]')", FR5Conn)

            Dim cancelRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each cancelRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into CancellationReasonMaster(CancellationReasonName,ReduceInventory,PrintOnReceipt,PrintOnKOT) values(@p0,@p1,@p2,@p3)", cancelRow(0).ToString, cancelRow(1), cancelRow(2), cancelRow(3))
                ProgressBar1.Value = counter
                counter = counter + 1
            Next

            ds(0) = Nothing

            ' Countries are built from the distinct country names found on the source state rows,
            ' so a country that no state uses is not created.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT DISTINCT countryname FROM statemaster " & _
           "where countryname NOT IN('[NONE]','[None]')", FR5Conn)

            Dim countryrow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each countryrow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into countrymaster(CountryName) values(@p0)", countryrow(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("select StateName,CountryName from statemaster where statename not in('[NONE]','[None')", FR5Conn)

            Dim statesRow As DataRow
            Dim TargetCountryRow As DataRow

            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each statesRow In ds(0).Tables(0).Rows
                ' Finds the target country by name and inserts the state once for each row that
                ' matches. A state whose country is not found in the target is skipped. If two
                ' target countries share the name, the state is inserted twice.
                ds(1) = clsDataAccess.ExecuteDataSet("select countryid,countryname from countrymaster where countryname=@p0", FR6Conn, statesRow(1).ToString)
                For Each TargetCountryRow In ds(1).Tables(0).Rows
                    'states
                    clsDataAccess.InsTableData("insert into statemaster(StateName,CountryID) values(@p0,@p1)", statesRow(0).ToString, TargetCountryRow(0))
                Next
                ds(1) = Nothing
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing


            ' The inner join keeps only source cities whose state exists. The state is carried by
            ' name so that it can be matched in the target.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT a.CityId,a.CityName,b.statename FROM CityMaster a JOIN StateMaster b ON a.StateId=b.StateId " & _
            "where cityname not in('[NONE]','[None]')", FR5Conn)

            Dim CityRow As DataRow
            Dim StateRowCity As DataRow

            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each CityRow In ds(0).Tables(0).Rows

                ' A city is inserted under every target state with the same name. A state name
                ' shared by two countries therefore gives the city two rows, one under each state.
                ds(1) = clsDataAccess.ExecuteDataSet("select stateid,statename from statemaster where statename=@p0", FR6Conn, CityRow(2).ToString)
                For Each StateRowCity In ds(1).Tables(0).Rows
                    'cities
                    clsDataAccess.InsTableData("insert into citymaster(CityName,StateID) values(@p0,@p1)", CityRow(1).ToString, StateRowCity(0))
                Next
                ds(1) = Nothing
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing


            ds(0) = clsDataAccess.ExecuteDataSet("SELECT warehousename,printname FROM warehousemaster " & _
            "where warehousename not in('[NONE]','[None]')", FR5Conn)

            Dim warehouseRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count

            For Each warehouseRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into warehousemaster(warehousename,printname) values(@p0,@p1)", warehouseRow(0).ToString, warehouseRow(1).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing


            ' The LEFT JOINs keep accounts that have no city, state or group, and their names then
            ' come back null. Every source account is read, with no placeholder filter on this
            ' query.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT am.AccountCode,am.[Name],am.CityID,am.StateID,am.Country,am.GCode,am.add1,am.add2,am.add3, " & _
            "cm.CityName, sm.stateName, gm.GroupDescription " & _
            "FROM dbo.AccountMaster am LEFT JOIN dbo.CityMaster cm ON am.CityID=cm.CityID LEFT JOIN dbo.StateMaster sm ON am.StateID=sm.StateID " & _
            "LEFT JOIN dbo.GroupMaster gm ON am.GCode=gm.GroupCode", FR5Conn)

            Dim AccountRow As DataRow
            Dim AccountId As Integer
            Dim AccountName As String
            Dim GroupId As Integer
            Dim CountryId As Integer
            Dim StateId As Integer
            Dim CityId As Integer
            Dim Country As String
            Dim GroupName As String
            Dim StateName As String
            Dim CityName As String
            Dim Address1 As String
            Dim Address2 As String
            Dim Address3 As String

            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            ' Group, country, state and city ids start at 1, and a name that cannot be matched in
            ' the target leaves that default in place.
            For Each AccountRow In ds(0).Tables(0).Rows
                AccountId = AccountRow("accountcode")
                AccountName = AccountRow("name")
                GroupId = 1
                GroupName = AccountRow("groupdescription").ToString
                Country = ""
                CountryId = 1
                StateName = ""
                StateId = 1
                CityName = ""
                CityId = 1
                ' An address line made only of spaces is stored as an empty string. For example "
                ' " becomes "", while " Main St" is kept with its leading space.
                Address1 = IIf(Len(Trim(AccountRow("add1").ToString)) > 0, AccountRow("add1").ToString, "")
                Address2 = IIf(Len(Trim(AccountRow("add2").ToString)) > 0, AccountRow("add2").ToString, "")
                Address3 = IIf(Len(Trim(AccountRow("add3").ToString)) > 0, AccountRow("add3").ToString, "")

                ' Accounts are matched by name. If the target already has an account with that
                ' name, nothing is written for this row.
                ds(5) = clsDataAccess.ExecuteDataSet("select accountid,accountname from accountmaster where accountname=@p0", FR6Conn, AccountName)

                'country
                If ds(5).Tables(0).Rows.Count = 0 Then
                    If IsDBNull(AccountRow("country")) = False Then
                        Country = AccountRow("country")
                    End If

                    ' Val turns an empty or non-numeric id into 0, so state and city names are
                    ' read only when the source row actually points to a state or city.
                    If Val(AccountRow("stateid").ToString) <> 0 Then
                        StateName = AccountRow("statename")
                    End If

                    If Val(AccountRow("cityid").ToString) <> 0 Then
                        CityName = AccountRow("cityname")
                    End If

                    ' Groups are never transferred, so only a group name that already exists in
                    ' the target changes GroupId from 1. Val turns the id text into a number, and
                    ' an empty value gives 0.
                    ds(1) = clsDataAccess.ExecuteDataSet("select groupid,groupname from groupmaster where groupname=@p0", FR6Conn, GroupName)
                    If ds(1).Tables(0).Rows.Count > 0 Then
                        GroupId = Val(ds(1).Tables(0).Rows(0).Item("groupid").ToString)
                    End If
                    ds(1) = Nothing

                    If Country <> "" Then
                        ds(2) = clsDataAccess.ExecuteDataSet("select countryid,countryname from countrymaster where countryname=@p0", FR6Conn, Country)
                        If ds(2).Tables(0).Rows.Count > 0 Then
                            CountryId = ds(2).Tables(0).Rows(0).Item("countryid")
                        End If
                        ds(2) = Nothing
                    End If

                    If StateName <> "" Then
                        ' State and city are matched by name only, and the first target row wins.
                        ' Two target cities with the same name resolve to whichever one the query
                        ' returns first.
                        ds(3) = clsDataAccess.ExecuteDataSet("select stateid,statename from statemaster where statename=@p0", FR6Conn, StateName)
                        If ds(3).Tables(0).Rows.Count > 0 Then
                            StateId = ds(3).Tables(0).Rows(0).Item("stateid")
                        End If
                        ds(3) = Nothing
                    End If

                    If CityName <> "" Then
                        ds(4) = clsDataAccess.ExecuteDataSet("select cityid,cityname from citymaster where cityname=@p0", FR6Conn, CityName)
                        If ds(4).Tables(0).Rows.Count > 0 Then
                            CityId = ds(4).Tables(0).Rows(0).Item("cityid")
                        End If
                        ds(4) = Nothing
                    End If

                    ' Only the name, the resolved ids and the three address lines are written. The
                    ' source AccountCode is not carried over, which is why later steps find
                    ' accounts by name.
                    clsDataAccess.InsTableData("insert into accountmaster(accountname,groupid,countryid,stateid,cityid,address1,address2,address3) values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)", AccountName, GroupId, CountryId, StateId, CityId, Address1, Address2, Address3)
                End If

                ds(5) = Nothing
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing
            ds(1) = Nothing
            ds(2) = Nothing
            ds(3) = Nothing
            ds(4) = Nothing


            ds(0) = clsDataAccess.ExecuteDataSet("SELECT * from Entity where len(ltrim(rtrim('Name')))>0", FR5Conn)
            Dim CustomerRow As DataRow

            Dim CustomerId As String
            Dim LinkNo As String
            Dim FirstName As String
            Dim LastName As String
            Dim CustomerName As String
            Dim CardNo As String

            ' Starts at 2 so that the first customer number is 2. The bar is set to counter - 1 to
            ' keep it in the range from 1 to the row count.
            counter = 2
            ProgressBar1.Minimum = counter - 1
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count

            For Each CustomerRow In ds(0).Tables(0).Rows

                ' Customer id, card number and link number all come from the same counter, so the
                ' first customer gets "00002" in all three.
                CustomerId = clsDataAccess.FormatNo(counter)
                Dim SalutationId As Integer = 82

                ' The name is split at 20 characters. A 25-character name gives its first 20
                ' characters plus a trailing space as the first name, and the last 5 as the last
                ' name. A name of 20 characters or fewer gives an empty last name.
                FirstName = Mid(CustomerRow("name").ToString, 1, 20) + " "
                LastName = Mid(CustomerRow("name").ToString, 21)
                CustomerName = CustomerRow("company").ToString
                CardNo = clsDataAccess.FormatNo(counter)
                Dim CustomerType As Integer = 1
                Dim CardTypeId As Integer = 1
                Dim LinkId As Integer = 1

                LinkNo = clsDataAccess.FormatNo(counter)
                Dim PricelistId As Integer = 1
                Dim CustCityId As Integer = 1
                Dim CustStateId As Integer = 1
                Dim CustCountryId As Integer = 1

                ' Salutation, customer type, card type, account, price list, city, state and
                ' country are written as fixed literals, so every transferred customer gets the
                ' same values. Customers are not checked against existing names.
                clsDataAccess.InsTableData("insert into customermaster(customerid,salutationid,firstname,lastname,companyname,cardid,customertypeid,cardtypeid,accountid,linkid,pricelistid,cityid,stateid,countryid) values(@p0,82,@p1,@p2,@p3,@p4,1,1,2,@p5,1,1,1,1)", CustomerId, FirstName, LastName, CustomerName, CardNo, LinkNo)
                ProgressBar1.Value = counter - 1
                counter = counter + 1
            Next
            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("select brandName from brand " & _
            "where brandname not in('[NONE]','[None')", FR5Conn)

            Dim brandRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each brandRow In ds(0).Tables(0).Rows
                ' Every brand gets PrincipalCompanyID 1.
                clsDataAccess.InsTableData("insert into brandmaster(brandName,PrincipalCompanyID) values(@p0,1)", brandRow(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("select matrixdescription from matrixmaster " & _
            "where matrixdescription not in('[NONE]','[None')", FR5Conn)

            Dim matrixRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each matrixRow In ds(0).Tables(0).Rows
                'check if matrix exists
                ds(1) = clsDataAccess.ExecuteDataSet("select matrixname from matrixmaster where matrixname=@p0", FR6Conn, matrixRow(0).ToString)
                ' A matrix is inserted only when the target has no row with that name yet, so a
                ' name repeated in the source yields a single target row.
                If ds(1).Tables(0).Rows.Count = 0 Then clsDataAccess.InsTableData("insert into matrixmaster(matrixname) values(@p0)", matrixRow(0).ToString)
                ds(1) = Nothing
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("select departmentname from department " & _
            "where departmentname not in('[NONE]','[None')", FR5Conn)

            Dim departmentRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each departmentRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into departmentmaster(departmentname) values(@p0)", departmentRow(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ' The inner join on Department drops product groups whose department is missing in the
            ' source. The department name is carried so it can be resolved in the target.
            ds(0) = clsDataAccess.ExecuteDataSet("select pg.GroupName,pg.DepartmentID,d.DepartmentName from productgroup pg " & _
            "JOIN Department d ON pg.DepartmentID = d.DepartmentID where groupname not in('[NONE]','[None')", FR5Conn)

            Dim productgroupRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each productgroupRow In ds(0).Tables(0).Rows
                ds(1) = clsDataAccess.ExecuteDataSet("select departmentid,departmentname from departmentmaster where departmentname=@p0", FR6Conn, productgroupRow(2).ToString)
                ' A group is inserted only when its department name exists in the target, and the
                ' first matching department id is used.
                If ds(1).Tables(0).Rows.Count > 0 Then clsDataAccess.InsTableData("insert into productgroupmaster(productgroupname,departmentid) values(@p0,@p1)", productgroupRow(0).ToString, ds(1).Tables(0).Rows(0).Item(0))
                ds(1) = Nothing

                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing


            ds(0) = clsDataAccess.ExecuteDataSet("select taxname,taxvalue from taxmaster " & _
            "where taxname not in('[NONE]','[None')", FR5Conn)

            Dim taxRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each taxRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into taxmaster(taxname,taxvalue) values(@p0,@p1)", taxRow(0).ToString, taxRow(1))
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ' Tax children carry the tax name and the account name so that both can be resolved to
            ' target ids. The inner joins drop rows whose tax or account is missing in the source.
            SQLCommString = "SELECT tc.*,tm.TaxName,am.[Name] FROM TaxChild tc JOIN TaxMaster tm ON tc.TaxID = tm.TaxID " & _
            "JOIN AccountMaster am ON tc.AccountCode=am.AccountCode"

            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)

            Dim taxChildRow As DataRow
            Dim ProdTaxId As Integer
            Dim ProdAccId As Integer

            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each taxChildRow In ds(0).Tables(0).Rows
                ' Both ids are reset for each row. A tax or account name that is not found in the
                ' target is written as 0, and the row is still inserted.
                ProdTaxId = 0
                ProdAccId = 0

                ds(1) = clsDataAccess.ExecuteDataSet("select taxid,taxname from taxmaster where taxname=@p0", FR6Conn, taxChildRow("TaxName").ToString)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    ProdTaxId = ds(1).Tables(0).Rows(0).Item("taxid")
                End If
                ds(1) = Nothing

                ds(1) = clsDataAccess.ExecuteDataSet("select accountid,accountname from accountmaster where accountname=@p0", FR6Conn, taxChildRow("Name").ToString)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    ProdAccId = ds(1).Tables(0).Rows(0).Item("accountid")
                End If
                ds(1) = Nothing


                ' TaxValue and UserInputValue are read by position from tc.*, so they depend on
                ' the column order of the source TaxChild table.
                clsDataAccess.InsTableData("insert into TaxChild(TaxID,AccountID,TaxValue,UserInputValue) values(@p0,@p1,@p2,@p3)", ProdTaxId, ProdAccId, taxChildRow(3), taxChildRow(4))
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ds(0) = clsDataAccess.ExecuteDataSet("select subgroupname from subgroup " & _
            "where subgroupname not in('[NONE]','[None')", FR5Conn)

            Dim subgroupRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each subgroupRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into subgroupmaster(subgroupname) values(@p0)", subgroupRow(0).ToString)
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ' Units have no placeholder filter. A unit is inserted only when its name is not
            ' already in the target, and its formal name is set to the same text.
            ds(0) = clsDataAccess.ExecuteDataSet("select unitname from units", FR5Conn)

            Dim unitRow As DataRow
            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each unitRow In ds(0).Tables(0).Rows
                ds(1) = clsDataAccess.ExecuteDataSet("select unitname from unitmaster where unitname=@p0", FR6Conn, unitRow(0).ToString)
                If ds(1).Tables(0).Rows.Count = 0 Then clsDataAccess.InsTableData("insert into unitmaster(unitname,formalname) values(@p0,@p1)", unitRow(0).ToString, unitRow(0).ToString)
                ds(1) = Nothing

                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ' Every join here is an inner join, so a product whose brand, department, matrix,
            ' group, subgroup, tax or unit is missing in the source is not transferred at all.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT pm.productid,pm.ProductDescription,pm.PrintDescription," & _
            "pm.BrandID,pm.DepartmentID,pm.MatrixID,pm.GroupID,pm.SubGroupID,pm.TaxID,pm.UnitID,pm.upcean," & _
            "b.BrandName, d.DepartmentName, mm.MatrixDescription, pg.GroupName, sg.SubGroupName, tm.TaxName, u.UnitName " & _
            "FROM dbo.ProductMaster pm JOIN brand b ON pm.BrandID = b.BrandID JOIN Department d ON pm.DepartmentID=d.DepartmentID " & _
            "JOIN MatrixMaster mm ON pm.MatrixID=mm.Id JOIN ProductGroup pg ON pm.GroupID=pg.GroupID JOIN dbo.SubGroup sg ON pm.SubGroupID=sg.SubGroupID " & _
            "JOIN dbo.TaxMaster tm ON pm.TaxID=tm.TaxID JOIN dbo.Units u ON pm.UnitID=u.UnitID", FR5Conn)

            Dim productRow As DataRow
            Dim ProductId As String
            Dim ProductName As String
            Dim PrintName As String
            Dim BrandId As Integer
            Dim BrandName As String
            Dim DepartmentId As Integer
            Dim DepartmentName As String
            Dim MatrixId As Integer
            Dim MatrixName As String
            Dim ProductGroupId As Integer
            Dim ProductGroupName As String
            Dim SubGroupId As Integer
            Dim SubGroupName As String
            Dim TaxId As Integer
            Dim TaxName As String
            Dim UnitId As Integer
            Dim UnitName As String
            Dim UPCEAN As String

            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each productRow In ds(0).Tables(0).Rows
                ' productid and productdescription are read without ToString, so the code expects
                ' them to be non-null. Every target id starts at 1 and stays 1 when its name is
                ' not matched.
                ProductId = productRow("productid")
                ProductName = productRow("productdescription")
                PrintName = productRow("printdescription").ToString
                BrandId = 1
                BrandName = productRow("brandname")
                DepartmentId = 1
                DepartmentName = productRow("departmentname")
                MatrixId = 1
                MatrixName = productRow("matrixdescription")
                ProductGroupId = 1
                ProductGroupName = productRow("groupname")
                SubGroupId = 1
                SubGroupName = productRow("subgroupname")
                TaxId = 1
                TaxName = productRow("taxname")
                UnitId = 1
                UnitName = productRow("unitname")
                ' A null UPC/EAN is written as null, so products without one do not clash on it.
                UPCEAN = IIf(IsDBNull(productRow("upcean")), Nothing, productRow("upcean"))

                'check if product already exists
                ds(5) = clsDataAccess.ExecuteDataSet("select productid,productname from productmaster where productname=@p0", FR6Conn, ProductName)
                ' A product that already has this name in the target is skipped entirely, so none
                ' of its lookups run.
                If ds(5).Tables(0).Rows.Count = 0 Then

                    If Val(productRow("brandid").ToString) <> 0 Then
                        BrandName = productRow("brandname")
                    End If

                    ' Each lookup takes the first target row with the same name and converts its
                    ' id text with Val. When the name is missing the id keeps its default of 1.
                    ds(1) = clsDataAccess.ExecuteDataSet("select brandid,brandname from brandmaster where brandname=@p0", FR6Conn, BrandName)
                    If ds(1).Tables(0).Rows.Count > 0 Then
                        BrandId = Val(ds(1).Tables(0).Rows(0).Item("brandid").ToString)
                    End If
                    ds(1) = Nothing

                    If Val(productRow("subgroupid").ToString) <> 0 Then
                        SubGroupName = productRow("subgroupname")
                    End If

                    ds(1) = clsDataAccess.ExecuteDataSet("select subgroupid,subgroupname from subgroupmaster where subgroupname=@p0", FR6Conn, SubGroupName)
                    If ds(1).Tables(0).Rows.Count > 0 Then SubGroupId = Val(ds(1).Tables(0).Rows(0).Item("subgroupid").ToString)

                    ds(1) = Nothing

                    If Val(productRow("groupid").ToString) <> 0 Then
                        ProductGroupName = productRow("groupname")
                    End If

                    ds(1) = clsDataAccess.ExecuteDataSet("select productgroupid,productgroupname from productgroupmaster where productgroupname=@p0", FR6Conn, ProductGroupName)
                    If ds(1).Tables(0).Rows.Count > 0 Then ProductGroupId = Val(ds(1).Tables(0).Rows(0).Item("productgroupid").ToString)

                    ds(1) = Nothing

                    If Val(productRow("departmentid").ToString) <> 0 Then
                        DepartmentName = productRow("departmentname")
                    End If

                    ds(1) = clsDataAccess.ExecuteDataSet("select departmentid,departmentname from departmentmaster where departmentname=@p0", FR6Conn, DepartmentName)
                    If ds(1).Tables(0).Rows.Count > 0 Then DepartmentId = Val(ds(1).Tables(0).Rows(0).Item("departmentid").ToString)

                    ds(1) = Nothing

                    If Val(productRow("unitid").ToString) <> 0 Then
                        UnitName = productRow("unitname")
                    End If

                    ds(1) = clsDataAccess.ExecuteDataSet("select unitid,unitname from unitmaster where unitname=@p0", FR6Conn, UnitName)
                    If ds(1).Tables(0).Rows.Count > 0 Then UnitId = Val(ds(1).Tables(0).Rows(0).Item("unitid").ToString)

                    ds(1) = Nothing

                    ' Matrix and tax are looked up without first testing the source id, because
                    ' the inner joins above already guarantee a name for them.
                    ds(1) = clsDataAccess.ExecuteDataSet("select matrixid,matrixname from matrixmaster where matrixname=@p0", FR6Conn, MatrixName)
                    If ds(1).Tables(0).Rows.Count > 0 Then MatrixId = Val(ds(1).Tables(0).Rows(0).Item("matrixid").ToString)

                    ds(1) = Nothing

                    ds(1) = clsDataAccess.ExecuteDataSet("select taxid,taxname from taxmaster where taxname=@p0", FR6Conn, TaxName)
                    If ds(1).Tables(0).Rows.Count > 0 Then TaxId = Val(ds(1).Tables(0).Rows(0).Item("taxid").ToString)

                    ds(1) = Nothing

                    ' ProductId is carried over from the source as it is. Brand, subgroup, group,
                    ' department, matrix, tax and unit are written as target ids found by name.
                    clsDataAccess.InsTableData("insert into productmaster(productid,productname,printname,upcean,brandid,subgroupid,productgroupid,departmentid,matrixid,taxidsale,unitid) values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10)", ProductId, ProductName, PrintName, UPCEAN, BrandId, SubGroupId, ProductGroupId, DepartmentId, MatrixId, TaxId, UnitId)
                End If

                ds(5) = Nothing
                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing
            ds(1) = Nothing
            ds(2) = Nothing
            ds(3) = Nothing
            ds(4) = Nothing

            ' Every join here is a LEFT JOIN, so every source child row is read. A child whose
            ' product, account, type, warehouse or matrix is missing in the source gets a null
            ' name, and that name then matches nothing in the target.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT pc.*,mm.MatrixDescription,pm.ProductDescription,ptm.ProducttypeName," & _
            "am.[Name],wm.WarehouseName FROM ProductChild pc LEFT JOIN ProductMaster pm " & _
            "ON pc.ProductID = pm.ProductID LEFT JOIN ProductTypeMaster ptm ON pc.ProductTypeID=ptm.ProductTypeID LEFT JOIN AccountMaster am " & _
            "ON pc.AccountID=am.AccountCode LEFT JOIN WarehouseMaster wm ON pc.WarehouseID=wm.WarehouseID LEFT JOIN MatrixMaster mm ON pc.MatrixID=mm.Id", FR5Conn)

            Dim productchildRow As DataRow
            Dim ChildId As String
            Dim ProductChildId As String
            Dim SalesPrice As Double
            Dim PurchaseCost As Double
            Dim AccountName2 As String
            Dim WarehouseName As String
            Dim PurchasePrice As Double
            Dim MinusPercent As Double
            Dim PlusPercent As Double
            Dim MaxRetailPrice As Double
            Dim Markup As Double
            Dim Margin As Double
            Dim Discount As Double
            Dim MatrixDesc As String
            Dim ProductDesc As String
            Dim ProductTypeDesc As String


            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            ' The price and percentage columns are assigned straight to Double. ChildId and
            ' ProductChildId are copied as text.
            For Each productchildRow In ds(0).Tables(0).Rows
                ChildId = productchildRow("childid").ToString
                ProductChildId = productchildRow("productchildid").ToString
                SalesPrice = productchildRow("saleprice")
                PurchaseCost = productchildRow("purchasecost")
                AccountName2 = productchildRow("name").ToString
                WarehouseName = productchildRow("warehousename").ToString
                PurchasePrice = productchildRow("purchaseprice")
                MinusPercent = productchildRow("minuspercent")
                PlusPercent = productchildRow("pluspercent")
                MaxRetailPrice = productchildRow("maxretailprice")
                Markup = productchildRow("markup")
                Margin = productchildRow("margin")
                Discount = productchildRow("discount")

                MatrixDesc = productchildRow("matrixdescription").ToString
                ProductDesc = productchildRow("productdescription").ToString
                ProductTypeDesc = productchildRow("producttypename").ToString

                ' The defaults are written when a lookup fails: an empty product id, and 0 for
                ' account and matrix.
                Dim ProductId1 As String = ""
                Dim AccountId1 As Integer = 0
                Dim WarehouseId1 As String = ""
                Dim MatrixId1 As Integer = 0

                SQLCommString = "select ProductID,ProductName from ProductMaster where ProductName=@p0"
                ds(1) = clsDataAccess.ExecuteDataSet(SQLCommString, FR6Conn, ProductDesc)
                ' The product is resolved by name in the target. For a product inserted earlier in
                ' this run, that id is the source productid, because the product step carried it
                ' over unchanged.
                If ds(1).Tables(0).Rows.Count > 0 Then ProductId1 = ds(1).Tables(0).Rows(0).Item("ProductID").ToString
                ds(1) = Nothing

                ds(1) = clsDataAccess.ExecuteDataSet("select AccountID,AccountName from AccountMaster where AccountName=@p0", FR6Conn, AccountName2)
                If ds(1).Tables(0).Rows.Count > 0 Then AccountId1 = Val(ds(1).Tables(0).Rows(0).Item("AccountID").ToString)
                ds(1) = Nothing

                ds(1) = clsDataAccess.ExecuteDataSet("select WarehouseID,WarehouseName from WarehouseMaster where WarehouseName=@p0", FR6Conn, WarehouseName)
                If ds(1).Tables(0).Rows.Count > 0 Then WarehouseId1 = ds(1).Tables(0).Rows(0).Item("WarehouseID").ToString
                ds(1) = Nothing

                ds(1) = clsDataAccess.ExecuteDataSet("select MatrixID,MatrixName from MatrixMaster where MatrixName=@p0", FR6Conn, MatrixDesc)
                If ds(1).Tables(0).Rows.Count > 0 Then MatrixId1 = Val(ds(1).Tables(0).Rows(0).Item("MatrixID").ToString)
                ds(1) = Nothing

                ' Each child row is inserted with no check for duplicates in the target.
                clsDataAccess.InsTableData("insert into ProductChildMaster(ProductID,ChildID,ProductChildID,AccountID,MatrixID,SellingPrice,PurchaseCost,PurchaseRate,MinusPercent,PlusPercent,MRP,Markup,Margin,Discount) values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13)", ProductId1, ChildId, ProductChildId, AccountId1, MatrixId1, SalesPrice, PurchaseCost, PurchasePrice, MinusPercent, PlusPercent, MaxRetailPrice, Markup, Margin, Discount)

                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing
            ds(1) = Nothing
            ds(2) = Nothing
            ds(3) = Nothing
            ds(4) = Nothing

            ' The LEFT JOIN keeps users who have no designation, and their designation name then
            ' comes back null and matches nothing.
            SQLCommString = "SELECT um.*,d.DesignationName	" & _
            "FROM UserMaster um LEFT JOIN Designation d ON um.DesignationID=d.DesignationID"

            ds(0) = clsDataAccess.ExecuteDataSet(SQLCommString, FR5Conn)

            Dim UserRow As DataRow
            Dim UserName As String
            Dim Loginname As String
            Dim password As String
            Dim designation As String
            Dim DesignationId As Integer

            counter = 1
            ProgressBar1.Minimum = counter
            ProgressBar1.Maximum = ds(0).Tables(0).Rows.Count
            For Each UserRow In ds(0).Tables(0).Rows
                UserName = UserRow("userdescription").ToString
                Loginname = UserRow("loginname").ToString
                password = UserRow("upassword").ToString
                designation = UserRow("designationname").ToString
                DesignationId = 0

                ' Users are matched by user name, and an existing target user is left untouched.
                ds(1) = clsDataAccess.ExecuteDataSet("select * from usermaster where username=@p0", FR6Conn, UserName)
                If ds(1).Tables(0).Rows.Count = 0 Then
                    ds(2) = clsDataAccess.ExecuteDataSet("select designationid,designationname from designationmaster where designationname=@p0", FR6Conn, designation)
                    If ds(2).Tables(0).Rows.Count > 0 Then
                        ' The designation is resolved by name in the target, and a user whose
                        ' designation is not found gets 0.
                        DesignationId = Val(ds(2).Tables(0).Rows(0).Item("designationid").ToString)
                    End If
                    ds(2) = Nothing

                    SQLCommString = "insert into usermaster(username,printname,password,designationid,optionid) values(@p0,@p1,@p2,@p3,3)"
                    ' The login name goes into printname, and the password is copied as the text
                    ' read from the source. optionid is a fixed literal in the statement.
                    clsDataAccess.InsTableData(SQLCommString, UserName, Loginname, password, DesignationId)
                End If
                ds(1) = Nothing

                ProgressBar1.Value = counter
                counter = counter + 1
            Next
            ds(0) = Nothing

            ' Both connections are closed only after the last step, so every step above runs on
            ' the connections opened at the start.
            FR5Conn.Close()
            FR6Conn.Close()

            MessageBox.Show("Data Transfer complete. Press Ok to continue.", "Transfer Complete")

        Catch ex As Exception
            ' Any exception ends the whole transfer at the failing row. Rows already inserted stay
            ' in the target because nothing runs in a transaction. The next run clears them
            ' through Delete_Proc.
            FR5Conn.Close()
            FR6Conn.Close()
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    End Sub

    ''' <summary>
    ''' Helpers shared by both phases. The read methods take the connection to use, while every
    ''' write goes through the shared FR6Conn field of the enclosing form.
    ''' </summary>
    Public Class clsDataAccess
        ''' <summary>
        ''' Declared without a return type, so it returns Object. Assigning the result to an element
        ''' of the DataSet array converts it back. The result always has one table, reached as
        ''' Tables(0).
        ''' </summary>
        Public Shared Function ExecuteDataSet(ByVal SQLCommand As String, ByVal SQLConnection As SqlConnection)
            Dim adapter As New SqlDataAdapter(SQLCommand, SQLConnection)
            Dim ds As New DataSet
            ' Fill opens a closed connection and closes it again afterwards, but it leaves an
            ' already open connection open. Both phases open their connections first.
            adapter.Fill(ds)
            adapter.Dispose()
            Return ds
        End Function

        Public Shared Function ExecuteDataSet(ByVal SQLCommand As String, ByVal SQLConnection As SqlConnection, ByVal ParamArray Values() As Object)
            Dim adapter As New SqlDataAdapter(SQLCommand, SQLConnection)
            AddParameters(adapter.SelectCommand, Values)
            Dim ds As New DataSet
            adapter.Fill(ds)
            adapter.Dispose()
            Return ds
        End Function

        ''' <summary>
        ''' Runs the statement on FR6Conn, which the caller must already have opened. It returns no
        ''' row count.
        ''' </summary>
        Public Shared Sub DelTableData(ByVal DelCommand As String)
            Dim qImp As New SqlCommand(DelCommand, FR6Conn)
            qImp.ExecuteNonQuery()
        End Sub

        Public Shared Sub InsTableData(ByVal InsCommand As String)
            Dim qImp As New SqlCommand(InsCommand, FR6Conn)
            qImp.ExecuteNonQuery()
        End Sub

        Public Shared Sub InsTableData(ByVal InsCommand As String, ByVal ParamArray Values() As Object)
            Dim qImp As New SqlCommand(InsCommand, FR6Conn)
            AddParameters(qImp, Values)
            qImp.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Nothing is replaced by DBNull.Value so that the parameter is sent as SQL NULL. For
        ''' example, a product without a UPC/EAN gets NULL in that column. AddWithValue takes the
        ''' parameter type from the value's .NET type.
        ''' </summary>
        Private Shared Sub AddParameters(ByVal Command As SqlCommand, ByVal Values() As Object)
            For i As Integer = 0 To Values.Length - 1
                Command.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
        End Sub

        ''' <summary>
        ''' Pads a number with zeros to five digits: 7 gives "00007", 42 gives "00042" and 12345
        ''' gives "12345". A number of six or more digits matches no case, so the result is an empty
        ''' string.
        ''' </summary>
        Public Shared Function FormatNo(ByVal m_Number As Integer)
            Dim m_Str As String = ""
            ' Str puts a leading space before a positive number, and Trim removes it, so the
            ' length minus one is the digit count minus one. For 42 the case is 1, which adds
            ' "000".
            Select Case Len(Trim(Str(m_Number))) - 1
                Case 0 : m_Str = "0000" & Trim(Str(m_Number))
                Case 1 : m_Str = "000" & Trim(Str(m_Number))
                Case 2 : m_Str = "00" & Trim(Str(m_Number))
                Case 3 : m_Str = "0" & Trim(Str(m_Number))
                Case 4 : m_Str = Trim(Str(m_Number))
            End Select
            Return m_Str
        End Function
    End Class

End Class

Imports System.IO
Imports DevExpress.XtraEditors

''' <summary>The wizard's first pages: servers and databases, the target, the date range, Cancel.</summary>
Public Class WizardTests

    ''' <summary>
    ''' Builds the path Data\&lt;name&gt;.mdf under the program's start folder; the tests check
    ''' whether that file exists to tell whether the wizard made a target database.
    ''' </summary>
    Private Shared Function DataFile(ByVal name As String) As String
        Return Path.Combine(Application.StartupPath, "Data", name & ".mdf")
    End Function

    Private Shared Function Items(ByVal w As Wizard, ByVal combo As String) As List(Of String)
        Dim list = w.Find(Of ComboBoxEdit)(combo).Properties.Items
        ' The items are read on the UI thread through Run, and each one goes through ToString, so
        ' the list can be compared with plain names such as Wizard.Source.
        Return w.Run(Function() Enumerable.Range(0, list.Count).Select(Function(i) list(i).ToString()).ToList())
    End Function

    ''' <summary>Presses a button without waiting, so a message box it opens can be answered.</summary>
    Private Shared Sub Press(ByVal w As Wizard, ByVal buttonName As String)
        Dim button As Button = w.Find(Of Button)(buttonName)
        ' Click goes through Invoke, which would block until a modal message box closed;
        ' BeginInvoke returns at once, so the test can then call Answer to close the box.
        w.MainForm.BeginInvoke(New Action(AddressOf button.PerformClick))
    End Sub

    ''' <summary>Chooses the source and the target's name on the server page and presses Next.</summary>
    Private Shared Sub NextWith(ByVal w As Wizard, ByVal source As String, ByVal target As String)
        ' Both texts are set in one call on the UI thread; unlike NameTarget, this leaves the
        ' automatic check box as it is.
        w.Run(Sub()
                  w.Find(Of ComboBoxEdit)("cbSDatabase").Text = source
                  w.Find(Of TextEdit)("txtNewDB").Text = target
              End Sub)
        Press(w, "btnNext")
    End Sub

    <Fact>
    Public Sub ANewTargetIsMadeFromTheTemplateAndTheFirstStagePageListsTheSource()
        ' Emptying ProductChild first means the ProductChild row checked further down was written
        ' during this run.
        Db.Query("FR5Data", "delete from ProductChild")
        ' A source table that is missing counts 0; the table is kept aside and put back afterwards.
        Db.Query("FR5Data", "SELECT * INTO CRMSchemeMasterKept FROM CRMSchemeMaster; DROP TABLE CRMSchemeMaster")
        Dim target As String = Db.NewName("New")
        Try
            ' The end of Using calls Dispose, which closes the window and answers Yes if it asks.
            Using w As New Wizard()
                Dim server As ComboBoxEdit = w.Find(Of ComboBoxEdit)("cbServer")
                ' The test waits for the server box to get any text, then expects it to be the
                ' local machine's name.
                Assert.True(w.WaitFor(Function() server.Text <> ""), "no server was chosen")
                Assert.Equal(Environment.MachineName, w.Run(Function() server.Text))
                w.OpenServerPage()
                Assert.Contains(Wizard.Source, Items(w, "cbSDatabase"))
                Assert.False(w.Run(Function() w.Find(Of Control)("Panel2").Visible))

                w.NameTarget(target)
                ' This step ends with the new target's file on disk, and the wait here is 120
                ' seconds, not the default 60.
                Assert.True(w.WaitForPage("wpProcess", 120), "the first stage page did not show")
                Assert.True(File.Exists(DataFile(target)))
                Assert.Equal(1L, CLng(Db.Scalar(target, "select count(*) from Server")))
                Assert.Equal("P003001 Small Blue", Db.Query("FR5Data", "select ProductChildID + ' ' + Field1 + ' ' + Field2 from ProductChild where ProductID='P003'").Rows(0)(0))
                ' Each FR5 grid shows a source table's count; each FR6 grid starts blue.
                For Each g In {("m1", 1, ""), ("m2", 2, ""), ("m3", 2, ""), ("T", 1, " where TempID<>1"), ("T2", 2, " where TempID<>1")}
                    Dim fr5 = w.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)("fgFR5" & g.Item1)
                    Dim table As String = w.Run(Function() fr5(g.Item2, 1).ToString())
                    Assert.Equal(CInt(Db.Scalar("FR5Data", "select count(*) from " & table & g.Item3)), CInt(w.Run(Function() fr5(g.Item2, 2))))
                    ' RowStatus reads the middle pixel of the row's status image, so "Blue" means
                    ' blue is that pixel's strongest channel.
                    Assert.Equal("Blue", w.RowStatus("fgFR6" & g.Item1, 1))
                Next
                Dim master1 = w.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)("fgFR5m1")
                ' Row 3 of fgFR5m1 holds the table dropped above, listed in proper case with a
                ' count of 0.
                Assert.Equal("Crmschememaster 0", w.Run(Function() master1(3, 1).ToString() & " " & master1(3, 2).ToString()))
                Assert.Contains("ServerName : " & Environment.MachineName & vbCrLf & "FR5 DatabaseName : Fr5data" & vbCrLf & "FR6 DatabaseName : " & target, File.ReadAllText(Path.Combine(Application.StartupPath, "Migration_Stat.log")))
            End Using
        Finally
            ' This runs even when an assertion fails, so later tests find CRMSchemeMaster again.
            Db.Query("FR5Data", "SELECT * INTO CRMSchemeMaster FROM CRMSchemeMasterKept; DROP TABLE CRMSchemeMasterKept")
        End Try
    End Sub

    <Fact>
    Public Sub WindowsAuthenticationClearsAndDisablesTheCredentials()
        Using w As New Wizard()
            w.OpenServerPage()
            Dim authType As ComboBoxEdit = w.Find(Of ComboBoxEdit)("cbAuthType")
            Dim user As TextEdit = w.Find(Of TextEdit)("txtUserName")
            Dim password As TextEdit = w.Find(Of TextEdit)("txtPassword")
            ' The two texts and two Enabled flags are joined with '|', so one string comparison
            ' checks all four; "||False|False" means both boxes are empty and disabled.
            Dim state As Func(Of String) = Function() user.Text & "|" & password.Text & "|" & user.Enabled & "|" & password.Enabled
            w.Run(Sub()
                      password.Text = "secret"
                      authType.Text = "Windows"
                  End Sub)
            Assert.Equal("||False|False", w.Run(state))
            w.Run(Sub() authType.Text = "SQL Server")
            ' Switching back fills the user name with "sa", leaves the password empty and enables
            ' both boxes.
            Assert.Equal("sa||True|True", w.Run(state))
        End Using
    End Sub

    <Fact>
    Public Sub Master1RefusesAnEmptyNameAndASourceItMayNotMigrate()
        Dim target As String = Db.NewName("Bad")
        Using w As New Wizard()
            w.OpenServerPage()
            ' A name made only of spaces and punctuation is refused with the same message as an
            ' empty one.
            NextWith(w, Wizard.Source, " '!~@#$% ")
            Assert.Equal("Please, Insert a Name", w.Answer("OK"))
            NextWith(w, "Fr6blankdb", target)
            Assert.Equal("This is not a Valid FR5 Database", w.Answer("OK"))
            Try
                ' The source's Server row is changed to set off the branch and version refusals.
                ' The Finally block puts back 'Server' and version 215, which this test shows is
                ' accepted, while 214 is refused.
                Db.Query("FR5Data", "update Server set ServerClient='Client'")
                NextWith(w, Wizard.Source, target)
                Assert.StartsWith("This is a Branch Data", w.Answer("No"))
                Db.Query("FR5Data", "update Server set ServerClient='Server', DatabaseVersion=214")
                NextWith(w, Wizard.Source, target)
                Assert.StartsWith("Please upgrade to", w.Answer("OK"))
            Finally
                Db.Query("FR5Data", "update Server set ServerClient='Server', DatabaseVersion=215")
            End Try
            ' None of the four refusals moved the wizard off the server page or left a target
            ' file.
            Assert.Equal("Master1", w.PageName())
            Assert.False(File.Exists(DataFile(target)))
        End Using
    End Sub

    <Fact>
    Public Sub AnExistingTargetTakesADateRangeAndKeepsItsMasters()
        Dim target As String = Db.NewName("Old")
        Using w As New Wizard()
            ' The first pass makes the target. Going Back and giving the same name again makes it
            ' an existing target, so the wizard shows the date range page instead.
            w.StartNewMigration(target)
            w.Click("btnBack")
            Assert.True(w.WaitForPage("Master1"), "Back did not reach the server page")
            w.NameTarget(target)
            Assert.True(w.WaitForPage("PartialMigraion", 120), "the date range page did not show")
            Dim dateFrom As DateEdit = w.Find(Of DateEdit)("dtFrom")
            Dim dateTo As DateEdit = w.Find(Of DateEdit)("DtTo")
            ' Next is refused with the dates as they first stand, and refused again when the from
            ' date is later than the to date.
            Press(w, "btnNext")
            Assert.Equal("Invalid Date Selected", w.Answer("OK"))
            w.Run(Sub()
                      dateFrom.Text = "10-Mar-2024"
                      dateTo.Text = "01-Mar-2024"
                  End Sub)
            Press(w, "btnNext")
            Assert.Equal("Invalid Date Selected", w.Answer("OK"))
            w.Run(Sub() dateTo.Text = "20-Mar-2024")
            w.Click("btnNext")
            Assert.True(w.WaitForPage("wpProcess"), "the first stage page did not show")
            ' MigrationMode is read back as the Migration enum; an existing target leaves it at
            ' No.
            Assert.Equal(DataTransfer.Module1.Migration.No, CType(DataTransfer.Module1.MigrationMode, DataTransfer.Module1.Migration))
            ' The server reads the range: 15 March is in it, 21 March is not.
            Dim inRange As String = "select case when cast('{0}' as datetime)" & DataTransfer.Module1.GblDateRange & " then 1 else 0 end"
            Assert.Equal(1, CInt(Db.Scalar(target, String.Format(inRange, "2024-03-15"))))
            Assert.Equal(0, CInt(Db.Scalar(target, String.Format(inRange, "2024-03-21"))))
        End Using
    End Sub

    <Fact>
    Public Sub CancelAsksBeforeQuitting()
        Using w As New Wizard()
            ' Answering No must leave the window open; only the second Cancel, answered Yes, ends
            ' the program.
            Press(w, "btnCancel")
            Assert.StartsWith("Quit So Soon ?", w.Answer("No"))
            Assert.True(w.Run(Function() w.MainForm.Visible))
            Press(w, "btnCancel")
            w.Answer("Yes")
            ' The test polls Ended itself, because Dispose returns at once once the program has
            ' ended, so closing through Dispose cannot make this check pass.
            Dim deadline As Date = Now.AddSeconds(10)
            While Not w.Ended AndAlso Now < deadline
                Threading.Thread.Sleep(100)
            End While
            Assert.True(w.Ended, "the wizard stayed open")
        End Using
    End Sub

End Class

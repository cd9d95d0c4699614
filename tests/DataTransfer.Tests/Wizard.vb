Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard

''' <summary>
''' The wizard driven as a user drives it: the server page, the target's name, the stages.
''' </summary>
Public Class Wizard
    Inherits Ui

    ''' <summary>The sample source database, as the wizard lists it (proper case).</summary>
    Public Const Source As String = "Fr5data"

    Public ReadOnly Property Form() As DataTransfer.frmTransfer
        Get
            Return CType(MainForm, DataTransfer.frmTransfer)
        End Get
    End Property

    Public Function PageName() As String
        Dim wizardControl As WizardControl = Find(Of WizardControl)("wc1")
        Return Run(Function() wizardControl.SelectedPage.Name)
    End Function

    Public Function WaitForPage(ByVal name As String, Optional ByVal seconds As Integer = 60) As Boolean
        Return WaitFor(Function() PageName() = name, seconds)
    End Function

    ''' <summary>Next on the welcome page; waits until the source databases are listed.</summary>
    Public Sub OpenServerPage()
        Click("btnNext")
        Assert.True(WaitForPage("Master1"), "the server page did not show")
        Dim sources As ComboBoxEdit = Find(Of ComboBoxEdit)("cbSDatabase")
        Assert.True(WaitFor(Function() sources.Properties.Items.Count > 0 AndAlso Find(Of Button)("btnNext").Enabled), "no database was listed")
    End Sub

    ''' <summary>
    ''' Chooses the sample as the source, types the target's name and presses Next. Automatic
    ''' process is left as the user sets it.
    ''' </summary>
    Public Sub NameTarget(ByVal target As String, Optional ByVal automatic As Boolean = False)
        Run(Sub()
                Find(Of ComboBoxEdit)("cbSDatabase").Text = Source
                Find(Of TextEdit)("txtNewDB").Text = target
                Find(Of CheckEdit)("chkVal").Checked = automatic
            End Sub)
        Click("btnNext")
    End Sub

    ''' <summary>Opens the wizard up to the first stage page with a new target database.</summary>
    Public Sub StartNewMigration(ByVal target As String, Optional ByVal automatic As Boolean = False)
        OpenServerPage()
        NameTarget(target, automatic)
        Assert.True(WaitForPage("wpProcess", 120), "the first stage page did not show")
    End Sub

    ''' <summary>Presses Migrate on the current stage page and waits until the stage ends.</summary>
    Public Sub Migrate(Optional ByVal seconds As Integer = 300)
        Assert.True(WaitFor(Function() Find(Of Control)("Button1").Visible), "no Migrate button")
        Click("Button1")
        Assert.True(WaitFor(Function() (Form.threadTransfer Is Nothing OrElse Not Form.threadTransfer.IsAlive) AndAlso Find(Of Button)("btnNext").Enabled, seconds), "the stage did not end")
    End Sub

    ''' <summary>Status image of a grid row: "Green", "Red", "Blue", "loading" or "" (none).</summary>
    Public Function RowStatus(ByVal gridName As String, ByVal row As Integer) As String
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(gridName)
        Dim image As Bitmap = Run(Function() CType(grid.GetCellImage(row, 2), Bitmap))
        If image Is Nothing Then Return ""
        Dim c As Color = image.GetPixel(image.Width \ 2, image.Height \ 2)
        If c.G > 150 AndAlso c.R > 150 Then Return "loading"
        If c.G > c.R AndAlso c.G > c.B Then Return "Green"
        If c.R > c.G AndAlso c.R > c.B Then Return "Red"
        If c.B > c.R AndAlso c.B > c.G Then Return "Blue"
        Return ""
    End Function

End Class

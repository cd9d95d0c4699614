''' <summary>The program's start: the wizard by default, the Data Transfer form with /frmMain.</summary>
Public Class StartTests

    ''' <summary>
    ''' With no arguments Ui starts the program as it starts by default, and the main form must then
    ''' be frmTransfer.
    ''' </summary>
    <Fact>
    Public Sub TheWizardOpensOnItsWelcomePage()
        Using program As New Ui()
            Assert.IsType(Of DataTransfer.frmTransfer)(program.MainForm)
            Dim wizard = program.Find(Of DevExpress.XtraWizard.WizardControl)("wc1")
            Assert.Equal("wpWelcome", program.Run(Function() wizard.SelectedPage.Name))
        End Using
    End Sub

    <Fact>
    Public Sub WithFrmMainTheDataTransferFormOpens()
        ' The /frmMain argument switches the start from the wizard to the Data Transfer form,
        ' whose txtFR5Data box must then read FR5Data.
        Using program As New Ui("/frmMain")
            Assert.IsType(Of DataTransfer.frmMain)(program.MainForm)
            Assert.Equal("FR5Data", program.Run(Function() program.Find(Of TextBox)("txtFR5Data").Text))
        End Using
    End Sub

End Class

Imports System.Diagnostics

''' <summary>
''' Finish on the finish page ends the program with End, which ends the whole process: the test
''' presses it in a test run of its own (the runner started again for this test alone) and checks
''' that this process ended at once, before its runner could report anything.
''' </summary>
Public Class FinishTests

    Private Const ChildVariable As String = "DATATRANSFER_FINISH_RUN"

    <Fact>
    Public Sub FinishEndsTheProgram()
        If Environment.GetEnvironmentVariable(ChildVariable) = "1" Then
            PressFinish()
            Return
        End If
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(folder, "xunit.console.exe") & """ """ & IO.Path.Combine(folder, "DataTransfer.Tests.dll") & """ -noshadow -method DataTransfer.Tests.FinishTests.FinishEndsTheProgram") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables(ChildVariable) = "1"
        Using child As Process = Process.Start(start)
            Dim output As String = child.StandardOutput.ReadToEnd()
            Assert.True(child.WaitForExit(120000))
            Assert.Contains("finish page shown", output)
            Assert.DoesNotContain("Finished:", output)
        End Using
    End Sub

    ''' <summary>Shows the finish page as the last stage does, and presses Finish.</summary>
    Private Shared Sub PressFinish()
        Using program As New Wizard()
            Dim wizardControl = program.Find(Of DevExpress.XtraWizard.WizardControl)("wc1")
            program.Run(Sub() wizardControl.SelectedPage = program.Form.wpFinish)
            Assert.True(program.WaitForPage("wpFinish"))
            Console.WriteLine("finish page shown")
            ' A press on a button that is not shown yet does nothing.
            Dim finish As Button = program.Find(Of Button)("btnFinish")
            Assert.True(program.WaitFor(Function() finish.CanSelect), "Finish did not show")
            program.Click("btnFinish")
            Threading.Thread.Sleep(10000)
        End Using
        Assert.True(False, "Finish did not end the program")
    End Sub

End Class

'------------------------------------------------------------------------------
' Application settings (My Project): frmTransfer, the migration wizard, is the main form;
' started with the argument /frmMain, the program opens frmMain instead.
'------------------------------------------------------------------------------


Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            If Me.CommandLineArgs.Contains("/frmMain") Then
                Me.MainForm = Global.DataTransfer.frmMain
            Else
                Me.MainForm = Global.DataTransfer.frmTransfer
            End If
        End Sub
    End Class
End Namespace

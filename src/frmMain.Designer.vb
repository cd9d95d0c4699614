<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblFR5Server = New System.Windows.Forms.Label()
        Me.txtFR5Server = New System.Windows.Forms.TextBox()
        Me.lblFR6Server = New System.Windows.Forms.Label()
        Me.txtFR6Server = New System.Windows.Forms.TextBox()
        Me.lblFR5Data = New System.Windows.Forms.Label()
        Me.txtFR5Data = New System.Windows.Forms.TextBox()
        Me.lblFR6Data = New System.Windows.Forms.Label()
        Me.txtFR6Data = New System.Windows.Forms.TextBox()
        Me.cmdTransfer = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblFR5Server
        '
        Me.lblFR5Server.AutoSize = True
        Me.lblFR5Server.Location = New System.Drawing.Point(13, 13)
        Me.lblFR5Server.Name = "lblFR5Server"
        Me.lblFR5Server.Size = New System.Drawing.Size(72, 16)
        Me.lblFR5Server.TabIndex = 0
        Me.lblFR5Server.Text = "FR5 Server"
        '
        'txtFR5Server
        '
        Me.txtFR5Server.Location = New System.Drawing.Point(16, 32)
        Me.txtFR5Server.Name = "txtFR5Server"
        Me.txtFR5Server.Size = New System.Drawing.Size(158, 22)
        Me.txtFR5Server.TabIndex = 1
        '
        'lblFR6Server
        '
        Me.lblFR6Server.AutoSize = True
        Me.lblFR6Server.Location = New System.Drawing.Point(177, 13)
        Me.lblFR6Server.Name = "lblFR6Server"
        Me.lblFR6Server.Size = New System.Drawing.Size(72, 16)
        Me.lblFR6Server.TabIndex = 2
        Me.lblFR6Server.Text = "FR6 Server"
        '
        'txtFR6Server
        '
        Me.txtFR6Server.Location = New System.Drawing.Point(180, 32)
        Me.txtFR6Server.Name = "txtFR6Server"
        Me.txtFR6Server.Size = New System.Drawing.Size(154, 22)
        Me.txtFR6Server.TabIndex = 3
        '
        'lblFR5Data
        '
        Me.lblFR5Data.AutoSize = True
        Me.lblFR5Data.Location = New System.Drawing.Point(13, 57)
        Me.lblFR5Data.Name = "lblFR5Data"
        Me.lblFR5Data.Size = New System.Drawing.Size(91, 16)
        Me.lblFR5Data.TabIndex = 4
        Me.lblFR5Data.Text = "FR5 Database"
        '
        'txtFR5Data
        '
        Me.txtFR5Data.Location = New System.Drawing.Point(16, 76)
        Me.txtFR5Data.Name = "txtFR5Data"
        Me.txtFR5Data.Size = New System.Drawing.Size(158, 22)
        Me.txtFR5Data.TabIndex = 5
        '
        'lblFR6Data
        '
        Me.lblFR6Data.AutoSize = True
        Me.lblFR6Data.Location = New System.Drawing.Point(180, 57)
        Me.lblFR6Data.Name = "lblFR6Data"
        Me.lblFR6Data.Size = New System.Drawing.Size(91, 16)
        Me.lblFR6Data.TabIndex = 6
        Me.lblFR6Data.Text = "FR6 Database"
        '
        'txtFR6Data
        '
        Me.txtFR6Data.Location = New System.Drawing.Point(180, 76)
        Me.txtFR6Data.Name = "txtFR6Data"
        Me.txtFR6Data.Size = New System.Drawing.Size(154, 22)
        Me.txtFR6Data.TabIndex = 7
        '
        'cmdTransfer
        '
        Me.cmdTransfer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdTransfer.Location = New System.Drawing.Point(344, 32)
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.Size = New System.Drawing.Size(75, 66)
        Me.cmdTransfer.TabIndex = 8
        Me.cmdTransfer.Text = "Transfer"
        Me.cmdTransfer.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(344, 121)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 51)
        Me.cmdClose.TabIndex = 9
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(16, 227)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(318, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 10
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(16, 122)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(318, 22)
        Me.TextBox1.TabIndex = 11
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(16, 150)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(318, 22)
        Me.TextBox2.TabIndex = 12
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(16, 178)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(318, 22)
        Me.TextBox3.TabIndex = 13
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(340, 228)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(80, 22)
        Me.TextBox4.TabIndex = 14
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(339, 256)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(80, 22)
        Me.TextBox5.TabIndex = 15
        '
        'frmMain
        '
        Me.AcceptButton = Me.cmdTransfer
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(432, 293)
        Me.Controls.Add(Me.TextBox5)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdTransfer)
        Me.Controls.Add(Me.txtFR6Data)
        Me.Controls.Add(Me.lblFR6Data)
        Me.Controls.Add(Me.txtFR5Data)
        Me.Controls.Add(Me.lblFR5Data)
        Me.Controls.Add(Me.txtFR6Server)
        Me.Controls.Add(Me.lblFR6Server)
        Me.Controls.Add(Me.txtFR5Server)
        Me.Controls.Add(Me.lblFR5Server)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Data Transfer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFR5Server As System.Windows.Forms.Label
    Friend WithEvents txtFR5Server As System.Windows.Forms.TextBox
    Friend WithEvents lblFR6Server As System.Windows.Forms.Label
    Friend WithEvents txtFR6Server As System.Windows.Forms.TextBox
    Friend WithEvents lblFR5Data As System.Windows.Forms.Label
    Friend WithEvents txtFR5Data As System.Windows.Forms.TextBox
    Friend WithEvents lblFR6Data As System.Windows.Forms.Label
    Friend WithEvents txtFR6Data As System.Windows.Forms.TextBox
    Friend WithEvents cmdTransfer As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox

End Class

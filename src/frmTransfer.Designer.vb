Partial Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTransfer))
        Me.wc1 = New DevExpress.XtraWizard.WizardControl
        Me.lblName = New System.Windows.Forms.Label
        Me.logo = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.Button1 = New DevExpress.XtraEditors.SimpleButton
        Me.wpWelcome = New DevExpress.XtraWizard.WelcomeWizardPage
        Me.lblHead = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Master1 = New DevExpress.XtraWizard.WizardPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureEdit2 = New DevExpress.XtraEditors.PictureEdit
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl
        Me.txtNewDB = New DevExpress.XtraEditors.TextEdit
        Me.chkVal = New DevExpress.XtraEditors.CheckEdit
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit
        Me.lblAuthType = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.lblServer = New DevExpress.XtraEditors.LabelControl
        Me.cbServer = New DevExpress.XtraEditors.ComboBoxEdit
        Me.lblSDatabase = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.cbAuthType = New DevExpress.XtraEditors.ComboBoxEdit
        Me.cbSDatabase = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.lblPassword = New DevExpress.XtraEditors.LabelControl
        Me.txtUserName = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.lblUserName = New DevExpress.XtraEditors.LabelControl
        Me.txtPassword = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl
        Me.lblDDatabase = New DevExpress.XtraEditors.LabelControl
        Me.cbDDatabase = New DevExpress.XtraEditors.ComboBoxEdit
        Me.wpFinish = New DevExpress.XtraWizard.CompletionWizardPage
        Me.lblFinish = New System.Windows.Forms.Label
        Me.wpProcess = New DevExpress.XtraWizard.WizardPage
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.Duration = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.Time = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.Footer1 = New System.Windows.Forms.Label
        Me.fgFR6m1 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgFR5m1 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Transaction = New DevExpress.XtraWizard.WizardPage
        Me.PanelControl4 = New DevExpress.XtraEditors.PanelControl
        Me.Duration3 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl
        Me.Time3 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl
        Me.Footer4 = New System.Windows.Forms.Label
        Me.fgFR6T = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgFR5T = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.master2 = New DevExpress.XtraWizard.WizardPage
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl
        Me.Duration1 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl
        Me.Time1 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl
        Me.Footer2 = New System.Windows.Forms.Label
        Me.fgFR6m2 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgFR5m2 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.master3 = New DevExpress.XtraWizard.WizardPage
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl
        Me.Duration2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl
        Me.Time2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl
        Me.Footer3 = New System.Windows.Forms.Label
        Me.fgFR6m3 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgFR5m3 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Transaction2 = New DevExpress.XtraWizard.WizardPage
        Me.PanelControl5 = New DevExpress.XtraEditors.PanelControl
        Me.Duration4 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl
        Me.Time4 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl29 = New DevExpress.XtraEditors.LabelControl
        Me.Footer5 = New System.Windows.Forms.Label
        Me.fgFR6T2 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.fgFR5T2 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PartialMigraion = New DevExpress.XtraWizard.WizardPage
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl
        Me.lblCap = New DevExpress.XtraEditors.LabelControl
        Me.DtTo = New DevExpress.XtraEditors.DateEdit
        Me.lblCaution = New DevExpress.XtraEditors.LabelControl
        Me.dtFrom = New DevExpress.XtraEditors.DateEdit
        Me.TmtNext = New System.Windows.Forms.Timer(Me.components)
        Me.TmtName = New System.Windows.Forms.Timer(Me.components)
        CType(Me.wc1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wc1.SuspendLayout()
        CType(Me.logo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wpWelcome.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Master1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureEdit2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNewDB.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkVal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbServer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbAuthType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbSDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbDDatabase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wpFinish.SuspendLayout()
        Me.wpProcess.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.fgFR6m1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgFR5m1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Transaction.SuspendLayout()
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl4.SuspendLayout()
        CType(Me.fgFR6T, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgFR5T, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.master2.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.fgFR6m2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgFR5m2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.master3.SuspendLayout()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl3.SuspendLayout()
        CType(Me.fgFR6m3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgFR5m3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Transaction2.SuspendLayout()
        CType(Me.PanelControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl5.SuspendLayout()
        CType(Me.fgFR6T2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgFR5T2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PartialMigraion.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.DtTo.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DtTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtFrom.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'wc1
        '
        Me.wc1.Appearance.AeroWizardTitle.BackColor = System.Drawing.Color.White
        Me.wc1.Appearance.AeroWizardTitle.Options.UseBackColor = True
        Me.wc1.Appearance.AeroWizardTitle.Options.UseBorderColor = True
        Me.wc1.Appearance.ExteriorPage.BackColor = System.Drawing.Color.White
        Me.wc1.Appearance.ExteriorPage.Options.UseBackColor = True
        Me.wc1.Controls.Add(Me.lblName)
        Me.wc1.Controls.Add(Me.logo)
        Me.wc1.Controls.Add(Me.PictureBox2)
        Me.wc1.Controls.Add(Me.LabelControl2)
        Me.wc1.Controls.Add(Me.Button1)
        Me.wc1.Controls.Add(Me.wpWelcome)
        Me.wc1.Controls.Add(Me.Master1)
        Me.wc1.Controls.Add(Me.wpFinish)
        Me.wc1.Controls.Add(Me.wpProcess)
        Me.wc1.Controls.Add(Me.Transaction)
        Me.wc1.Controls.Add(Me.master2)
        Me.wc1.Controls.Add(Me.master3)
        Me.wc1.Controls.Add(Me.Transaction2)
        Me.wc1.Controls.Add(Me.PartialMigraion)
        Me.wc1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wc1.Location = New System.Drawing.Point(0, 0)
        Me.wc1.LookAndFeel.SkinName = "Office 2010 Black"
        Me.wc1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.wc1.Name = "wc1"
        Me.wc1.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.wpWelcome, Me.Master1, Me.PartialMigraion, Me.wpProcess, Me.master2, Me.master3, Me.Transaction, Me.Transaction2, Me.wpFinish})
        Me.wc1.Size = New System.Drawing.Size(587, 682)
        Me.wc1.Text = ""
        Me.wc1.WizardStyle = DevExpress.XtraWizard.WizardStyle.WizardAero
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.Color.Silver
        Me.lblName.Location = New System.Drawing.Point(241, 53)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(0, 18)
        Me.lblName.TabIndex = 67
        '
        'logo
        '
        Me.logo.Image = My.Resources.Resources.Logo
        Me.logo.Location = New System.Drawing.Point(452, 8)
        Me.logo.Name = "logo"
        Me.logo.Size = New System.Drawing.Size(120, 25)
        Me.logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.logo.TabIndex = 58
        Me.logo.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.Image = My.Resources.Resources.Logo
        Me.PictureBox2.Location = New System.Drawing.Point(11012, 4)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(120, 25)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 40
        Me.PictureBox2.TabStop = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl2.Location = New System.Drawing.Point(38, 10)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(326, 24)
        Me.LabelControl2.TabIndex = 31
        Me.LabelControl2.Text = "FusionRetail Data Migration Tool"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(328, 648)
        Me.Button1.LookAndFeel.SkinName = "Office 2010 Black"
        Me.Button1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 24)
        Me.Button1.TabIndex = 22
        Me.Button1.Text = "Migrate"
        '
        'wpWelcome
        '
        Me.wpWelcome.Controls.Add(Me.lblHead)
        Me.wpWelcome.Controls.Add(Me.PictureBox1)
        Me.wpWelcome.Name = "wpWelcome"
        Me.wpWelcome.Size = New System.Drawing.Size(527, 519)
        Me.wpWelcome.Text = ""
        '
        'lblHead
        '
        Me.lblHead.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.lblHead.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHead.Location = New System.Drawing.Point(18, 243)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Size = New System.Drawing.Size(488, 82)
        Me.lblHead.TabIndex = 1
        Me.lblHead.Text = resources.GetString("lblHead.Text")
        Me.lblHead.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Start
        Me.PictureBox1.Location = New System.Drawing.Point(14, 1)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(499, 328)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Master1
        '
        Me.Master1.AllowBack = False
        Me.Master1.AllowNext = False
        Me.Master1.Controls.Add(Me.Panel1)
        Me.Master1.Name = "Master1"
        Me.Master1.Size = New System.Drawing.Size(527, 519)
        Me.Master1.Text = ""
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.LabelControl11)
        Me.Panel1.Controls.Add(Me.LabelControl10)
        Me.Panel1.Controls.Add(Me.txtNewDB)
        Me.Panel1.Controls.Add(Me.chkVal)
        Me.Panel1.Controls.Add(Me.PictureEdit1)
        Me.Panel1.Controls.Add(Me.lblAuthType)
        Me.Panel1.Controls.Add(Me.LabelControl3)
        Me.Panel1.Controls.Add(Me.lblServer)
        Me.Panel1.Controls.Add(Me.cbServer)
        Me.Panel1.Controls.Add(Me.lblSDatabase)
        Me.Panel1.Controls.Add(Me.LabelControl4)
        Me.Panel1.Controls.Add(Me.LabelControl7)
        Me.Panel1.Controls.Add(Me.cbAuthType)
        Me.Panel1.Controls.Add(Me.cbSDatabase)
        Me.Panel1.Controls.Add(Me.LabelControl5)
        Me.Panel1.Controls.Add(Me.lblPassword)
        Me.Panel1.Controls.Add(Me.txtUserName)
        Me.Panel1.Controls.Add(Me.LabelControl6)
        Me.Panel1.Controls.Add(Me.lblUserName)
        Me.Panel1.Controls.Add(Me.txtPassword)
        Me.Panel1.Controls.Add(Me.LabelControl9)
        Me.Panel1.Controls.Add(Me.lblDDatabase)
        Me.Panel1.Controls.Add(Me.cbDDatabase)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(527, 519)
        Me.Panel1.TabIndex = 61
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.PictureEdit2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(527, 519)
        Me.Panel2.TabIndex = 62
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(198, 256)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 22)
        Me.Label1.TabIndex = 61
        Me.Label1.Text = "Please Wait"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureEdit2
        '
        Me.PictureEdit2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PictureEdit2.EditValue = resources.GetObject("PictureEdit2.EditValue")
        Me.PictureEdit2.Location = New System.Drawing.Point(211, 182)
        Me.PictureEdit2.Name = "PictureEdit2"
        Me.PictureEdit2.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEdit2.Size = New System.Drawing.Size(102, 14)
        Me.PictureEdit2.TabIndex = 60
        '
        'LabelControl11
        '
        Me.LabelControl11.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl11.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl11.Location = New System.Drawing.Point(38, 327)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(114, 18)
        Me.LabelControl11.TabIndex = 67
        Me.LabelControl11.Text = "To New FR6 DB"
        '
        'LabelControl10
        '
        Me.LabelControl10.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl10.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl10.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl10.Location = New System.Drawing.Point(202, 323)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl10.TabIndex = 66
        Me.LabelControl10.Text = ":"
        '
        'txtNewDB
        '
        Me.txtNewDB.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtNewDB.Location = New System.Drawing.Point(214, 320)
        Me.txtNewDB.Name = "txtNewDB"
        Me.txtNewDB.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.txtNewDB.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewDB.Properties.Appearance.Options.UseBackColor = True
        Me.txtNewDB.Properties.Appearance.Options.UseFont = True
        Me.txtNewDB.Properties.MaxLength = 12
        Me.txtNewDB.Size = New System.Drawing.Size(268, 26)
        Me.txtNewDB.TabIndex = 65
        '
        'chkVal
        '
        Me.chkVal.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chkVal.EditValue = True
        Me.chkVal.Location = New System.Drawing.Point(211, 360)
        Me.chkVal.Name = "chkVal"
        Me.chkVal.Properties.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkVal.Properties.Appearance.Options.UseFont = True
        Me.chkVal.Properties.Caption = " Would You like to use an Automatic Process ?"
        Me.chkVal.Size = New System.Drawing.Size(298, 21)
        Me.chkVal.TabIndex = 63
        '
        'PictureEdit1
        '
        Me.PictureEdit1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PictureEdit1.EditValue = resources.GetObject("PictureEdit1.EditValue")
        Me.PictureEdit1.Location = New System.Drawing.Point(209, 421)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEdit1.Size = New System.Drawing.Size(109, 14)
        Me.PictureEdit1.TabIndex = 60
        Me.PictureEdit1.Visible = False
        '
        'lblAuthType
        '
        Me.lblAuthType.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblAuthType.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAuthType.Location = New System.Drawing.Point(38, 148)
        Me.lblAuthType.Name = "lblAuthType"
        Me.lblAuthType.Size = New System.Drawing.Size(136, 18)
        Me.lblAuthType.TabIndex = 45
        Me.lblAuthType.Text = "Authentication Type"
        '
        'LabelControl3
        '
        Me.LabelControl3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl3.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl3.Location = New System.Drawing.Point(202, 116)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl3.TabIndex = 44
        Me.LabelControl3.Text = ":"
        '
        'lblServer
        '
        Me.lblServer.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblServer.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServer.Location = New System.Drawing.Point(38, 117)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(46, 18)
        Me.lblServer.TabIndex = 42
        Me.lblServer.Text = "Server"
        '
        'cbServer
        '
        Me.cbServer.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cbServer.Location = New System.Drawing.Point(214, 114)
        Me.cbServer.Name = "cbServer"
        Me.cbServer.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbServer.Properties.Appearance.Options.UseFont = True
        Me.cbServer.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbServer.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cbServer.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbServer.Size = New System.Drawing.Size(268, 26)
        Me.cbServer.TabIndex = 43
        '
        'lblSDatabase
        '
        Me.lblSDatabase.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSDatabase.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSDatabase.Location = New System.Drawing.Point(38, 294)
        Me.lblSDatabase.Name = "lblSDatabase"
        Me.lblSDatabase.Size = New System.Drawing.Size(98, 18)
        Me.lblSDatabase.TabIndex = 54
        Me.lblSDatabase.Text = "From FR5 DB"
        '
        'LabelControl4
        '
        Me.LabelControl4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl4.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl4.Location = New System.Drawing.Point(202, 146)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl4.TabIndex = 47
        Me.LabelControl4.Text = ":"
        '
        'LabelControl7
        '
        Me.LabelControl7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl7.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl7.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl7.Location = New System.Drawing.Point(202, 289)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl7.TabIndex = 56
        Me.LabelControl7.Text = ":"
        '
        'cbAuthType
        '
        Me.cbAuthType.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cbAuthType.Location = New System.Drawing.Point(214, 145)
        Me.cbAuthType.Name = "cbAuthType"
        Me.cbAuthType.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAuthType.Properties.Appearance.Options.UseFont = True
        Me.cbAuthType.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAuthType.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cbAuthType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbAuthType.Size = New System.Drawing.Size(268, 26)
        Me.cbAuthType.TabIndex = 46
        '
        'cbSDatabase
        '
        Me.cbSDatabase.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cbSDatabase.Location = New System.Drawing.Point(214, 287)
        Me.cbSDatabase.Name = "cbSDatabase"
        Me.cbSDatabase.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSDatabase.Properties.Appearance.Options.UseFont = True
        Me.cbSDatabase.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSDatabase.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cbSDatabase.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbSDatabase.Size = New System.Drawing.Size(268, 26)
        Me.cbSDatabase.TabIndex = 55
        '
        'LabelControl5
        '
        Me.LabelControl5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl5.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl5.Location = New System.Drawing.Point(202, 202)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl5.TabIndex = 50
        Me.LabelControl5.Text = ":"
        '
        'lblPassword
        '
        Me.lblPassword.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblPassword.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.Location = New System.Drawing.Point(38, 240)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(70, 18)
        Me.lblPassword.TabIndex = 51
        Me.lblPassword.Text = "Password"
        '
        'txtUserName
        '
        Me.txtUserName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtUserName.Location = New System.Drawing.Point(214, 200)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserName.Properties.Appearance.Options.UseFont = True
        Me.txtUserName.Size = New System.Drawing.Size(268, 26)
        Me.txtUserName.TabIndex = 49
        '
        'LabelControl6
        '
        Me.LabelControl6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl6.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl6.Location = New System.Drawing.Point(202, 233)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl6.TabIndex = 53
        Me.LabelControl6.Text = ":"
        '
        'lblUserName
        '
        Me.lblUserName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblUserName.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.Location = New System.Drawing.Point(38, 209)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(79, 18)
        Me.lblUserName.TabIndex = 48
        Me.lblUserName.Text = "User Name"
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtPassword.Location = New System.Drawing.Point(214, 231)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.Properties.Appearance.Options.UseFont = True
        Me.txtPassword.Size = New System.Drawing.Size(268, 26)
        Me.txtPassword.TabIndex = 52
        '
        'LabelControl9
        '
        Me.LabelControl9.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl9.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl9.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl9.Location = New System.Drawing.Point(202, 491)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(6, 19)
        Me.LabelControl9.TabIndex = 59
        Me.LabelControl9.Text = ":"
        Me.LabelControl9.Visible = False
        '
        'lblDDatabase
        '
        Me.lblDDatabase.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblDDatabase.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDDatabase.Location = New System.Drawing.Point(38, 492)
        Me.lblDDatabase.Name = "lblDDatabase"
        Me.lblDDatabase.Size = New System.Drawing.Size(137, 18)
        Me.lblDDatabase.TabIndex = 58
        Me.lblDDatabase.Text = "Or Existing FR6 DB"
        Me.lblDDatabase.Visible = False
        '
        'cbDDatabase
        '
        Me.cbDDatabase.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cbDDatabase.Location = New System.Drawing.Point(214, 489)
        Me.cbDDatabase.Name = "cbDDatabase"
        Me.cbDDatabase.Properties.Appearance.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDDatabase.Properties.Appearance.Options.UseFont = True
        Me.cbDDatabase.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDDatabase.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cbDDatabase.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbDDatabase.Size = New System.Drawing.Size(268, 26)
        Me.cbDDatabase.TabIndex = 57
        Me.cbDDatabase.Visible = False
        '
        'wpFinish
        '
        Me.wpFinish.Controls.Add(Me.lblFinish)
        Me.wpFinish.Name = "wpFinish"
        Me.wpFinish.Size = New System.Drawing.Size(527, 519)
        Me.wpFinish.Text = ""
        '
        'lblFinish
        '
        Me.lblFinish.AutoSize = True
        Me.lblFinish.BackColor = System.Drawing.Color.Transparent
        Me.lblFinish.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinish.Location = New System.Drawing.Point(44, 193)
        Me.lblFinish.Name = "lblFinish"
        Me.lblFinish.Size = New System.Drawing.Size(444, 44)
        Me.lblFinish.TabIndex = 2
        Me.lblFinish.Text = "Thank you for Migrating " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FusionRetail 5 database to FusionRetail 6 database"
        Me.lblFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'wpProcess
        '
        Me.wpProcess.Controls.Add(Me.PanelControl1)
        Me.wpProcess.DescriptionText = ""
        Me.wpProcess.Name = "wpProcess"
        Me.wpProcess.Size = New System.Drawing.Size(527, 519)
        Me.wpProcess.Text = ""
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Controls.Add(Me.Duration)
        Me.PanelControl1.Controls.Add(Me.LabelControl8)
        Me.PanelControl1.Controls.Add(Me.Time)
        Me.PanelControl1.Controls.Add(Me.LabelControl1)
        Me.PanelControl1.Controls.Add(Me.Footer1)
        Me.PanelControl1.Controls.Add(Me.fgFR6m1)
        Me.PanelControl1.Controls.Add(Me.fgFR5m1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(527, 519)
        Me.PanelControl1.TabIndex = 0
        '
        'Duration
        '
        Me.Duration.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Duration.Location = New System.Drawing.Point(370, 18)
        Me.Duration.Name = "Duration"
        Me.Duration.Size = New System.Drawing.Size(36, 17)
        Me.Duration.TabIndex = 8
        Me.Duration.Text = "00:00"
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl8.Location = New System.Drawing.Point(301, 18)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(63, 17)
        Me.LabelControl8.TabIndex = 7
        Me.LabelControl8.Text = "Duration :"
        '
        'Time
        '
        Me.Time.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Time.Location = New System.Drawing.Point(203, 18)
        Me.Time.Name = "Time"
        Me.Time.Size = New System.Drawing.Size(0, 17)
        Me.Time.TabIndex = 6
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl1.Location = New System.Drawing.Point(121, 18)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(76, 17)
        Me.LabelControl1.TabIndex = 5
        Me.LabelControl1.Text = "Start Time :"
        '
        'Footer1
        '
        Me.Footer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Footer1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Footer1.Location = New System.Drawing.Point(3, 448)
        Me.Footer1.Name = "Footer1"
        Me.Footer1.Size = New System.Drawing.Size(39, 13)
        Me.Footer1.TabIndex = 4
        Me.Footer1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fgFR6m1
        '
        Me.fgFR6m1.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR6m1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR6m1.Location = New System.Drawing.Point(280, 67)
        Me.fgFR6m1.Name = "fgFR6m1"
        Me.fgFR6m1.Rows.Count = 0
        Me.fgFR6m1.Rows.DefaultSize = 19
        Me.fgFR6m1.Rows.Fixed = 0
        Me.fgFR6m1.Size = New System.Drawing.Size(116, 109)
        Me.fgFR6m1.StyleInfo = resources.GetString("fgFR6m1.StyleInfo")
        Me.fgFR6m1.TabIndex = 3
        '
        'fgFR5m1
        '
        Me.fgFR5m1.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR5m1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR5m1.Location = New System.Drawing.Point(31, 67)
        Me.fgFR5m1.Name = "fgFR5m1"
        Me.fgFR5m1.Rows.Count = 0
        Me.fgFR5m1.Rows.DefaultSize = 19
        Me.fgFR5m1.Rows.Fixed = 0
        Me.fgFR5m1.Size = New System.Drawing.Size(116, 109)
        Me.fgFR5m1.StyleInfo = resources.GetString("fgFR5m1.StyleInfo")
        Me.fgFR5m1.TabIndex = 2
        '
        'Transaction
        '
        Me.Transaction.Controls.Add(Me.PanelControl4)
        Me.Transaction.Name = "Transaction"
        Me.Transaction.Size = New System.Drawing.Size(527, 519)
        Me.Transaction.Text = ""
        '
        'PanelControl4
        '
        Me.PanelControl4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl4.Controls.Add(Me.Duration3)
        Me.PanelControl4.Controls.Add(Me.LabelControl22)
        Me.PanelControl4.Controls.Add(Me.Time3)
        Me.PanelControl4.Controls.Add(Me.LabelControl24)
        Me.PanelControl4.Controls.Add(Me.Footer4)
        Me.PanelControl4.Controls.Add(Me.fgFR6T)
        Me.PanelControl4.Controls.Add(Me.fgFR5T)
        Me.PanelControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl4.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl4.Name = "PanelControl4"
        Me.PanelControl4.Size = New System.Drawing.Size(527, 519)
        Me.PanelControl4.TabIndex = 1
        '
        'Duration3
        '
        Me.Duration3.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Duration3.Location = New System.Drawing.Point(292, 17)
        Me.Duration3.Name = "Duration3"
        Me.Duration3.Size = New System.Drawing.Size(36, 17)
        Me.Duration3.TabIndex = 13
        Me.Duration3.Text = "00:00"
        '
        'LabelControl22
        '
        Me.LabelControl22.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl22.Location = New System.Drawing.Point(223, 17)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(63, 17)
        Me.LabelControl22.TabIndex = 12
        Me.LabelControl22.Text = "Duration :"
        '
        'Time3
        '
        Me.Time3.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Time3.Location = New System.Drawing.Point(125, 17)
        Me.Time3.Name = "Time3"
        Me.Time3.Size = New System.Drawing.Size(0, 17)
        Me.Time3.TabIndex = 11
        '
        'LabelControl24
        '
        Me.LabelControl24.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl24.Location = New System.Drawing.Point(43, 17)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(76, 17)
        Me.LabelControl24.TabIndex = 10
        Me.LabelControl24.Text = "Start Time :"
        '
        'Footer4
        '
        Me.Footer4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Footer4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Footer4.Location = New System.Drawing.Point(19, 436)
        Me.Footer4.Name = "Footer4"
        Me.Footer4.Size = New System.Drawing.Size(39, 13)
        Me.Footer4.TabIndex = 5
        Me.Footer4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fgFR6T
        '
        Me.fgFR6T.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR6T.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR6T.Location = New System.Drawing.Point(321, 105)
        Me.fgFR6T.Name = "fgFR6T"
        Me.fgFR6T.Rows.Count = 0
        Me.fgFR6T.Rows.DefaultSize = 19
        Me.fgFR6T.Rows.Fixed = 0
        Me.fgFR6T.Size = New System.Drawing.Size(116, 109)
        Me.fgFR6T.StyleInfo = resources.GetString("fgFR6T.StyleInfo")
        Me.fgFR6T.TabIndex = 4
        '
        'fgFR5T
        '
        Me.fgFR5T.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR5T.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR5T.Location = New System.Drawing.Point(43, 105)
        Me.fgFR5T.Name = "fgFR5T"
        Me.fgFR5T.Rows.Count = 0
        Me.fgFR5T.Rows.DefaultSize = 19
        Me.fgFR5T.Rows.Fixed = 0
        Me.fgFR5T.Size = New System.Drawing.Size(116, 109)
        Me.fgFR5T.StyleInfo = resources.GetString("fgFR5T.StyleInfo")
        Me.fgFR5T.TabIndex = 2
        '
        'master2
        '
        Me.master2.Controls.Add(Me.PanelControl2)
        Me.master2.Name = "master2"
        Me.master2.Size = New System.Drawing.Size(527, 519)
        Me.master2.Text = ""
        '
        'PanelControl2
        '
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Controls.Add(Me.Duration1)
        Me.PanelControl2.Controls.Add(Me.LabelControl12)
        Me.PanelControl2.Controls.Add(Me.Time1)
        Me.PanelControl2.Controls.Add(Me.LabelControl14)
        Me.PanelControl2.Controls.Add(Me.Footer2)
        Me.PanelControl2.Controls.Add(Me.fgFR6m2)
        Me.PanelControl2.Controls.Add(Me.fgFR5m2)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl2.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(527, 519)
        Me.PanelControl2.TabIndex = 1
        '
        'Duration1
        '
        Me.Duration1.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Duration1.Location = New System.Drawing.Point(370, 19)
        Me.Duration1.Name = "Duration1"
        Me.Duration1.Size = New System.Drawing.Size(36, 17)
        Me.Duration1.TabIndex = 13
        Me.Duration1.Text = "00:00"
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl12.Location = New System.Drawing.Point(301, 19)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(63, 17)
        Me.LabelControl12.TabIndex = 12
        Me.LabelControl12.Text = "Duration :"
        '
        'Time1
        '
        Me.Time1.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Time1.Location = New System.Drawing.Point(203, 19)
        Me.Time1.Name = "Time1"
        Me.Time1.Size = New System.Drawing.Size(0, 17)
        Me.Time1.TabIndex = 11
        '
        'LabelControl14
        '
        Me.LabelControl14.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl14.Location = New System.Drawing.Point(121, 19)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(76, 17)
        Me.LabelControl14.TabIndex = 10
        Me.LabelControl14.Text = "Start Time :"
        '
        'Footer2
        '
        Me.Footer2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Footer2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Footer2.Location = New System.Drawing.Point(3, 442)
        Me.Footer2.Name = "Footer2"
        Me.Footer2.Size = New System.Drawing.Size(39, 13)
        Me.Footer2.TabIndex = 5
        Me.Footer2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fgFR6m2
        '
        Me.fgFR6m2.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR6m2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR6m2.Location = New System.Drawing.Point(321, 76)
        Me.fgFR6m2.Name = "fgFR6m2"
        Me.fgFR6m2.Rows.Count = 0
        Me.fgFR6m2.Rows.DefaultSize = 19
        Me.fgFR6m2.Rows.Fixed = 0
        Me.fgFR6m2.Size = New System.Drawing.Size(116, 109)
        Me.fgFR6m2.StyleInfo = resources.GetString("fgFR6m2.StyleInfo")
        Me.fgFR6m2.TabIndex = 3
        '
        'fgFR5m2
        '
        Me.fgFR5m2.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR5m2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR5m2.Location = New System.Drawing.Point(31, 76)
        Me.fgFR5m2.Name = "fgFR5m2"
        Me.fgFR5m2.Rows.Count = 0
        Me.fgFR5m2.Rows.DefaultSize = 19
        Me.fgFR5m2.Rows.Fixed = 0
        Me.fgFR5m2.Size = New System.Drawing.Size(116, 109)
        Me.fgFR5m2.StyleInfo = resources.GetString("fgFR5m2.StyleInfo")
        Me.fgFR5m2.TabIndex = 2
        '
        'master3
        '
        Me.master3.Controls.Add(Me.PanelControl3)
        Me.master3.Name = "master3"
        Me.master3.Size = New System.Drawing.Size(527, 519)
        Me.master3.Text = ""
        '
        'PanelControl3
        '
        Me.PanelControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl3.Controls.Add(Me.Duration2)
        Me.PanelControl3.Controls.Add(Me.LabelControl17)
        Me.PanelControl3.Controls.Add(Me.Time2)
        Me.PanelControl3.Controls.Add(Me.LabelControl19)
        Me.PanelControl3.Controls.Add(Me.Footer3)
        Me.PanelControl3.Controls.Add(Me.fgFR6m3)
        Me.PanelControl3.Controls.Add(Me.fgFR5m3)
        Me.PanelControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl3.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(527, 519)
        Me.PanelControl3.TabIndex = 1
        '
        'Duration2
        '
        Me.Duration2.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Duration2.Location = New System.Drawing.Point(370, 26)
        Me.Duration2.Name = "Duration2"
        Me.Duration2.Size = New System.Drawing.Size(36, 17)
        Me.Duration2.TabIndex = 13
        Me.Duration2.Text = "00:00"
        '
        'LabelControl17
        '
        Me.LabelControl17.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl17.Location = New System.Drawing.Point(301, 26)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(63, 17)
        Me.LabelControl17.TabIndex = 12
        Me.LabelControl17.Text = "Duration :"
        '
        'Time2
        '
        Me.Time2.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Time2.Location = New System.Drawing.Point(203, 26)
        Me.Time2.Name = "Time2"
        Me.Time2.Size = New System.Drawing.Size(0, 17)
        Me.Time2.TabIndex = 11
        '
        'LabelControl19
        '
        Me.LabelControl19.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl19.Location = New System.Drawing.Point(121, 26)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(76, 17)
        Me.LabelControl19.TabIndex = 10
        Me.LabelControl19.Text = "Start Time :"
        '
        'Footer3
        '
        Me.Footer3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Footer3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Footer3.Location = New System.Drawing.Point(14, 438)
        Me.Footer3.Name = "Footer3"
        Me.Footer3.Size = New System.Drawing.Size(39, 13)
        Me.Footer3.TabIndex = 5
        Me.Footer3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fgFR6m3
        '
        Me.fgFR6m3.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR6m3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR6m3.Location = New System.Drawing.Point(361, 132)
        Me.fgFR6m3.Name = "fgFR6m3"
        Me.fgFR6m3.Rows.Count = 0
        Me.fgFR6m3.Rows.DefaultSize = 19
        Me.fgFR6m3.Rows.Fixed = 0
        Me.fgFR6m3.Size = New System.Drawing.Size(116, 109)
        Me.fgFR6m3.StyleInfo = resources.GetString("fgFR6m3.StyleInfo")
        Me.fgFR6m3.TabIndex = 4
        '
        'fgFR5m3
        '
        Me.fgFR5m3.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR5m3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR5m3.Location = New System.Drawing.Point(31, 132)
        Me.fgFR5m3.Name = "fgFR5m3"
        Me.fgFR5m3.Rows.Count = 0
        Me.fgFR5m3.Rows.DefaultSize = 19
        Me.fgFR5m3.Rows.Fixed = 0
        Me.fgFR5m3.Size = New System.Drawing.Size(116, 109)
        Me.fgFR5m3.StyleInfo = resources.GetString("fgFR5m3.StyleInfo")
        Me.fgFR5m3.TabIndex = 2
        '
        'Transaction2
        '
        Me.Transaction2.Controls.Add(Me.PanelControl5)
        Me.Transaction2.Name = "Transaction2"
        Me.Transaction2.Size = New System.Drawing.Size(527, 519)
        Me.Transaction2.Text = ""
        '
        'PanelControl5
        '
        Me.PanelControl5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl5.Controls.Add(Me.Duration4)
        Me.PanelControl5.Controls.Add(Me.LabelControl27)
        Me.PanelControl5.Controls.Add(Me.Time4)
        Me.PanelControl5.Controls.Add(Me.LabelControl29)
        Me.PanelControl5.Controls.Add(Me.Footer5)
        Me.PanelControl5.Controls.Add(Me.fgFR6T2)
        Me.PanelControl5.Controls.Add(Me.fgFR5T2)
        Me.PanelControl5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl5.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl5.Name = "PanelControl5"
        Me.PanelControl5.Size = New System.Drawing.Size(527, 519)
        Me.PanelControl5.TabIndex = 3
        '
        'Duration4
        '
        Me.Duration4.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Duration4.Location = New System.Drawing.Point(305, 24)
        Me.Duration4.Name = "Duration4"
        Me.Duration4.Size = New System.Drawing.Size(36, 17)
        Me.Duration4.TabIndex = 13
        Me.Duration4.Text = "00:00"
        '
        'LabelControl27
        '
        Me.LabelControl27.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl27.Location = New System.Drawing.Point(236, 24)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 17)
        Me.LabelControl27.TabIndex = 12
        Me.LabelControl27.Text = "Duration :"
        '
        'Time4
        '
        Me.Time4.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Time4.Location = New System.Drawing.Point(138, 24)
        Me.Time4.Name = "Time4"
        Me.Time4.Size = New System.Drawing.Size(0, 17)
        Me.Time4.TabIndex = 11
        '
        'LabelControl29
        '
        Me.LabelControl29.Appearance.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl29.Location = New System.Drawing.Point(56, 24)
        Me.LabelControl29.Name = "LabelControl29"
        Me.LabelControl29.Size = New System.Drawing.Size(76, 17)
        Me.LabelControl29.TabIndex = 10
        Me.LabelControl29.Text = "Start Time :"
        '
        'Footer5
        '
        Me.Footer5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Footer5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Footer5.Location = New System.Drawing.Point(19, 436)
        Me.Footer5.Name = "Footer5"
        Me.Footer5.Size = New System.Drawing.Size(39, 13)
        Me.Footer5.TabIndex = 5
        Me.Footer5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fgFR6T2
        '
        Me.fgFR6T2.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR6T2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR6T2.Location = New System.Drawing.Point(334, 214)
        Me.fgFR6T2.Name = "fgFR6T2"
        Me.fgFR6T2.Rows.Count = 0
        Me.fgFR6T2.Rows.DefaultSize = 19
        Me.fgFR6T2.Rows.Fixed = 0
        Me.fgFR6T2.Size = New System.Drawing.Size(116, 109)
        Me.fgFR6T2.StyleInfo = resources.GetString("fgFR6T2.StyleInfo")
        Me.fgFR6T2.TabIndex = 4
        '
        'fgFR5T2
        '
        Me.fgFR5T2.ColumnInfo = "0,0,0,0,0,95,Columns:"
        Me.fgFR5T2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgFR5T2.Location = New System.Drawing.Point(56, 214)
        Me.fgFR5T2.Name = "fgFR5T2"
        Me.fgFR5T2.Rows.Count = 0
        Me.fgFR5T2.Rows.DefaultSize = 19
        Me.fgFR5T2.Rows.Fixed = 0
        Me.fgFR5T2.Size = New System.Drawing.Size(116, 109)
        Me.fgFR5T2.StyleInfo = resources.GetString("fgFR5T2.StyleInfo")
        Me.fgFR5T2.TabIndex = 2
        '
        'PartialMigraion
        '
        Me.PartialMigraion.Controls.Add(Me.Panel3)
        Me.PartialMigraion.Name = "PartialMigraion"
        Me.PartialMigraion.Size = New System.Drawing.Size(527, 519)
        Me.PartialMigraion.Text = ""
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.LabelControl13)
        Me.Panel3.Controls.Add(Me.LabelControl16)
        Me.Panel3.Controls.Add(Me.LabelControl15)
        Me.Panel3.Controls.Add(Me.lblCap)
        Me.Panel3.Controls.Add(Me.DtTo)
        Me.Panel3.Controls.Add(Me.lblCaution)
        Me.Panel3.Controls.Add(Me.dtFrom)
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(527, 541)
        Me.Panel3.TabIndex = 4
        '
        'LabelControl13
        '
        Me.LabelControl13.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl13.Location = New System.Drawing.Point(84, 94)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(359, 16)
        Me.LabelControl13.TabIndex = 6
        Me.LabelControl13.Text = "If you want to import transaction, enter the required date range"
        '
        'LabelControl16
        '
        Me.LabelControl16.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl16.Location = New System.Drawing.Point(162, 276)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(53, 16)
        Me.LabelControl16.TabIndex = 5
        Me.LabelControl16.Text = "To Date :"
        '
        'LabelControl15
        '
        Me.LabelControl15.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl15.Location = New System.Drawing.Point(161, 221)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(69, 16)
        Me.LabelControl15.TabIndex = 4
        Me.LabelControl15.Text = "From Date :"
        '
        'lblCap
        '
        Me.lblCap.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCap.Location = New System.Drawing.Point(84, 72)
        Me.lblCap.Name = "lblCap"
        Me.lblCap.Size = New System.Drawing.Size(144, 16)
        Me.lblCap.TabIndex = 0
        Me.lblCap.Text = "Database already exists."
        '
        'DtTo
        '
        Me.DtTo.EditValue = Nothing
        Me.DtTo.Location = New System.Drawing.Point(236, 270)
        Me.DtTo.Name = "DtTo"
        Me.DtTo.Properties.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtTo.Properties.Appearance.Options.UseFont = True
        Me.DtTo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DtTo.Properties.DisplayFormat.FormatString = "dd-MMM-yyyy"
        Me.DtTo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DtTo.Properties.Mask.EditMask = "dd-MMM-yyyy"
        Me.DtTo.Properties.VistaTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DtTo.Size = New System.Drawing.Size(130, 22)
        Me.DtTo.TabIndex = 3
        '
        'lblCaution
        '
        Me.lblCaution.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaution.Appearance.ForeColor = System.Drawing.Color.Red
        Me.lblCaution.Location = New System.Drawing.Point(84, 120)
        Me.lblCaution.Name = "lblCaution"
        Me.lblCaution.Size = New System.Drawing.Size(206, 16)
        Me.lblCaution.TabIndex = 1
        Me.lblCaution.Text = "Master data will not be imported"
        '
        'dtFrom
        '
        Me.dtFrom.EditValue = Nothing
        Me.dtFrom.Location = New System.Drawing.Point(236, 218)
        Me.dtFrom.Name = "dtFrom"
        Me.dtFrom.Properties.Appearance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtFrom.Properties.Appearance.Options.UseFont = True
        Me.dtFrom.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtFrom.Properties.DisplayFormat.FormatString = "dd-MMM-yyyy"
        Me.dtFrom.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.dtFrom.Properties.Mask.EditMask = "dd-MMM-yyyy"
        Me.dtFrom.Properties.VistaTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.dtFrom.Size = New System.Drawing.Size(130, 22)
        Me.dtFrom.TabIndex = 2
        '
        'TmtNext
        '
        Me.TmtNext.Interval = 3000
        '
        'frmTransfer
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseBackColor = True
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 682)
        Me.Controls.Add(Me.wc1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTransfer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FusionRetail Data Migration Tool"
        CType(Me.wc1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wc1.ResumeLayout(False)
        Me.wc1.PerformLayout()
        CType(Me.logo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wpWelcome.ResumeLayout(False)
        Me.wpWelcome.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Master1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureEdit2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNewDB.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkVal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbServer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbAuthType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbSDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbDDatabase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wpFinish.ResumeLayout(False)
        Me.wpFinish.PerformLayout()
        Me.wpProcess.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.fgFR6m1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgFR5m1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Transaction.ResumeLayout(False)
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl4.ResumeLayout(False)
        Me.PanelControl4.PerformLayout()
        CType(Me.fgFR6T, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgFR5T, System.ComponentModel.ISupportInitialize).EndInit()
        Me.master2.ResumeLayout(False)
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.PanelControl2.PerformLayout()
        CType(Me.fgFR6m2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgFR5m2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.master3.ResumeLayout(False)
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl3.ResumeLayout(False)
        Me.PanelControl3.PerformLayout()
        CType(Me.fgFR6m3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgFR5m3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Transaction2.ResumeLayout(False)
        CType(Me.PanelControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl5.ResumeLayout(False)
        Me.PanelControl5.PerformLayout()
        CType(Me.fgFR6T2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgFR5T2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PartialMigraion.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.DtTo.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DtTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtFrom.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

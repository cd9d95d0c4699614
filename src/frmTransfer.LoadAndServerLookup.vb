' Drives the first steps of a database transfer wizard. On load it sizes and centres the form from
' m_Width and m_Height, sets up the combo boxes and page texts, and starts bgwFindServer. Choosing
' a server starts bgwFindDatabase. FindDatabases signs in through Connect, runs sp_databases
' through CommandExec, and keeps only databases that answer a query on a server table. Connect and
' CommandExec share the SQLConn and SQLComm fields, so Connect must run before CommandExec is
' given SQLConn. Delete_Proc empties transaction and master tables through clsDataAccess on
' FR6Conn, keeping fixed rows.
Imports System
Imports System.Drawing
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Variable"
#End Region

    ''' <summary>
    ''' Asks for confirmation on every close. Answering Yes lets the close go ahead untouched; any
    ''' other answer cancels it.
    ''' </summary>
    Private Sub frmTransfer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If XtraMessageBox.Show(Me, "Quit So Soon ? " + vbNewLine + "Some Data may be Lose, If you Quit at the Middle of the Process", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Lays out the wizard before it is shown, then starts the server lookup in the background
    ''' while the form finishes loading.
    ''' </summary>
    Private Sub frmTransfer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form takes 2.5/4 of m_Width and 3.75/4 of m_Height; for 1600 by 800 that gives 1000
        ' by 750.
        Me.Width = m_Width / 4 * 2.5
        Me.Height = m_Height / 4 * 3.75

        ' Centres the form against the same reference size; with the numbers above, Left = (1600 -
        ' 1000) / 2 = 300 and Top = (800 - 750) / 2 = 25.
        Me.Left = (m_Width - Me.Width) / 2
        Me.Top = (m_Height - Me.Height) / 2

        ' Button1 is placed just below and inside the right edge of the welcome page but starts
        ' hidden.
        Button1.Top = wpWelcome.Bottom + 30
        Button1.Left = wpWelcome.Right - 250
        logo.Left = Me.Width - logo.Width - 20
        Button1.Visible = False

        '--Panel Location - Picture Box
        PictureBox1.Left = (wpWelcome.Width - PictureBox1.Width) / 2
        ' The heading follows the centred picture box, so it must be placed after PictureBox1.Left
        ' is set.
        lblHead.Left = PictureBox1.Left + 10
        Panel1.Left = (Me.Width - Panel1.Width) / 2
        '-------------------------
        Panel3.Left = (Me.Width - Panel3.Width) / 2
        '------------------------------
        Label1.Left = PictureEdit2.Left - 10
        ' Label1 is placed relative to PictureEdit2, 10 pixels to its left and 100 pixels below
        ' its top.
        Label1.Top = PictureEdit2.Top + 100
        lblFinish.Left = (Me.Width - lblFinish.Width) / 2


        ' Turns on skinned form borders and forces the default look to be applied again, so the
        ' skin reaches this form.
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        ShowNext = False
        ' The combos are set up and the page texts filled before the background server search
        ' starts.
        ComboInit()
        WizardTextInit()
        bgwFindServer.RunWorkerAsync()

        cbServer.Properties.Sorted = True
        ' The sign-in boxes start filled for SQL Server authentication, matching the default
        ' chosen in ComboInit.
        txtUserName.Text = "sa"
        bgwFindServer.WorkerReportsProgress = True
        bgwFindDatabase.WorkerReportsProgress = True
        Timer1.Enabled = True
        ' The timer ticks every 100 ms.
        Timer1.Interval = 100
        With txtPassword
            ' The password box takes at most 10 characters and shows each as an asterisk.
            .Properties.MaxLength = 10
            .Properties.PasswordChar = "*"
        End With
    End Sub
    ''' <summary>
    ''' Empties the program's data tables in a fixed order, with detail tables before their headers.
    ''' Master tables keep rows marked isfixed = 1, location 1, currency 1 and user 1, and layout
    ''' tables keep every row whose isfixed is not 0. A failure shows its message and leaves the
    ''' remaining deletes unrun.
    ''' </summary>
    Private Sub Delete_Proc()
        Try
            FR6Conn.Open()

            clsDataAccess.DelTableData("delete from SaleDetail")
            clsDataAccess.DelTableData("delete from SaleHeader")
            clsDataAccess.DelTableData("delete from PurchaseReturnDetail")
            clsDataAccess.DelTableData("delete from PurchaseReturnHeader")
            clsDataAccess.DelTableData("delete from PurchaseDetail")
            clsDataAccess.DelTableData("delete from PurchaseHeader")
            clsDataAccess.DelTableData("delete from PurchaseOrderDetail")
            clsDataAccess.DelTableData("delete from PurchaseOrderHeader")
            clsDataAccess.DelTableData("delete from RefMaster")
            clsDataAccess.DelTableData("delete from TransactionChild")
            clsDataAccess.DelTableData("delete from TransactionMaster")
            clsDataAccess.DelTableData("delete from taxchild")

            '----
            clsDataAccess.DelTableData("delete from ProductChildMaster")
            clsDataAccess.DelTableData("delete from RateTypeMaster")
            clsDataAccess.DelTableData("delete from RestMenuMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from RestModifierChild")
            clsDataAccess.DelTableData("delete from RestModifierMaster where isfixed<>1")

            clsDataAccess.DelTableData("delete from SchemeMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from TaxTypeMaster")
            clsDataAccess.DelTableData("delete from sizemaster where isfixed<>1")

            clsDataAccess.DelTableData("delete from ForcedQuestionMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from DesignationChild")
            clsDataAccess.DelTableData("delete from DesignationMaster where isfixed<>1")

            clsDataAccess.DelTableData("delete from CostCenterMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from CancellationReasonMaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from CardTypeMaster where isfixed<>1")

            clsDataAccess.DelTableData("delete from sessionmaster")
            clsDataAccess.DelTableData("delete from ModeOfPayment")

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

            clsDataAccess.DelTableData("delete from UserMaster where userId>1")

            clsDataAccess.DelTableData("delete from matrixmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from taxmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from unitmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from productmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from brandmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from subgroupmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from productgroupmaster where isfixed<>1")
            clsDataAccess.DelTableData("delete from departmentmaster where isfixed<>1")

            clsDataAccess.DelTableData("delete from LayoutChild where isfixed=0")
            clsDataAccess.DelTableData("delete from LayoutMaster where isfixed=0")

            FR6Conn.Close()
            MessageBox.Show("Delete process complete. Press Ok to continue.", "Deleted")

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Fills the titles and descriptions of the welcome, server-selection and process pages, all
    ''' passed through ConvText.
    ''' </summary>
    Private Sub WizardTextInit()
        With wpWelcome
            .IntroductionText = ""
            .Text = ConvText("welcome")
        End With

        With Master1
            .Text = ConvText("Select Server and Database Name")
            .DescriptionText = ConvText("description: specify the server & name for the database you want to transfer")
        End With

        With wpProcess
            .Text = ""
            .DescriptionText = ConvText("description: this page shows the database details you want to transfer")
        End With
    End Sub

    ''' <summary>
    ''' Capitalises each word, so "welcome" becomes "Welcome" and "description: specify the server"
    ''' becomes "Description: Specify The Server".
    ''' </summary>
    Private Function ConvText(ByVal m_Text As String)
        Return StrConv(m_Text, VbStrConv.ProperCase)
    End Function

    ''' <summary>
    ''' Makes the authentication, server and both database combos pick-only and sorted.
    ''' </summary>
    Private Sub ComboInit()
        With cbAuthType
            .Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            ' Item order matters: index 0 is Windows and index 1 is SQL Server, and Connect checks
            ' SelectedIndex 0 to choose integrated security.
            .Properties.Items.Add("Windows")
            .Properties.Items.Add("SQL Server")
            .Text = .Properties.Items.Item(1)
        End With

        With cbServer
            .Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            .Properties.Sorted = True

        End With

        With cbSDatabase
            .Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            .Properties.Sorted = True
        End With

        With cbDDatabase
            .Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            .Properties.Sorted = True
        End With
    End Sub

    ''' <summary>
    ''' Returns the SMO table of SQL Server instances; True limits the search to local instances. On
    ''' failure it shows the message and returns Nothing.
    ''' </summary>
    Public Function FindServers() As Object
        Try
            Return Microsoft.SqlServer.Management.Smo.SmoApplication.EnumAvailableSqlServers(True)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the databases on DSource that hold a server table with Server or Client rows. It signs
    ''' in with no initial catalog, reads sp_databases, and tests each name in column 0 in turn.
    ''' Only names whose query returns rows go into m_cbDatabase.
    ''' </summary>
    Private Sub FindDatabases(ByVal DSource As String, ByVal Uid As String, ByVal Pwd As String, ByVal AuthTypeControl As DevExpress.XtraEditors.ComboBoxEdit)
        Try
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
            Connect(DSource, AuthTypeControl, Uid, Pwd)
            CommandExec(SQLConn, CommandType.StoredProcedure, "sp_databases", False)
            Dim drdr As SqlClient.SqlDataReader = SQLComm.ExecuteReader()
            m_cbDatabase.Properties.Items.Clear()
            While drdr.Read
                Try
                    ' Each candidate database gets its own connection set up from the form's
                    ' current server and sign-in boxes before the query runs on SQLConn.
                    ConnectConfig(cbServer.Text, txtUserName.Text, txtPassword.Text, drdr.GetString(0), "")
                    Dim Da As New SqlClient.SqlDataAdapter("select * from server where serverclient='Server' or  serverclient='Client'", SQLConn)
                    Dim dset As New DataSet
                    Da.Fill(dset)
                    Da.Dispose()
                    If dset.Tables(0).Rows.Count > 0 Then
                        m_cbDatabase.Properties.Items.Add(drdr.GetString(0))
                    End If
                Catch ex2 As Exception
                End Try
            End While
        Catch ex As Exception
            ' Any failure outside a single database shows the error; the wizard stays open, so the
            ' sign-in can be corrected.
            XtraMessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the database search only when none is running, so picking servers quickly does not
    ''' start a second worker. Any error is ignored.
    ''' </summary>
    Private Sub cbServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbServer.SelectedIndexChanged
        Try
            If Not bgwFindDatabase.IsBusy = True Then
                bgwFindDatabase.RunWorkerAsync()
                ' Old source database names are cleared at once, so none from the previous server
                ' stay listed while the new search runs.
                cbSDatabase.Properties.Items.Clear()
                If cbSDatabase.Properties.Items.Count > 0 Then
                    cbSDatabase.Text = cbSDatabase.Properties.Items(0).ToString
                End If
                If cbDDatabase.Properties.Items.Count > 0 Then
                    cbDDatabase.Text = cbDDatabase.Properties.Items(0).ToString
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the connection string and opens a new connection in the shared SQLConn. With DSource
    ''' "HOST" and Windows chosen, the string is "Data Source=HOST;Initial Catalog=;Integrated
    ''' Security=True;Connection Timeout=60;". Otherwise Uid and Pwd replace integrated security.
    ''' The AuthType parameter is not read.
    ''' </summary>
    Private Sub Connect(ByVal DSource As String, ByVal AuthTypeControl As DevExpress.XtraEditors.ComboBoxEdit, Optional ByVal Uid As String = "", Optional ByVal Pwd As String = "", Optional ByVal InCat As String = "", Optional ByVal AuthType As String = "")
        Dim SQLStr As String = ""
        If AuthTypeControl.SelectedIndex = 0 Then
            SQLStr = "Data Source=" & DSource & ";Initial Catalog=" & InCat & ";Integrated Security=True;Connection Timeout=60;"
        Else
            SQLStr = "Data Source=" & DSource & ";Initial Catalog=" & InCat & ";Uid=" & Uid & ";Pwd=" & Pwd & ";Connection Timeout=60;"
        End If
        SQLConn = New SqlClient.SqlConnection(SQLStr)
        If SQLConn.State = ConnectionState.Open Then
            SQLConn.Close()
            SQLConn.Open()
        Else
            SQLConn.Open()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new SQLComm on the given connection. The command only runs here when m_Execute is
    ''' True; otherwise the caller runs it, as FindDatabases does with ExecuteReader.
    ''' </summary>
    Private Sub CommandExec(ByVal Connection As System.Data.SqlClient.SqlConnection, ByVal CommType As System.Data.CommandType, ByVal CommText As String, ByVal m_Execute As Boolean)
        SQLComm = New SqlClient.SqlCommand
        SQLComm.Connection = Connection
        SQLComm.CommandType = CommType
        SQLComm.CommandText = CommText
        If m_Execute = True Then
            SQLComm.ExecuteNonQuery()
        End If
    End Sub


#Region "Timer"


#End Region


End Class

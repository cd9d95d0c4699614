' Handles the wizard's Next button and prepares the grids that compare source (FR5) and target
' (FR6) data. On the database page it cleans the typed name and checks the FR5 source. It then
' creates the target by copying a blank .mdf template and attaching it through master, or reuses
' an .mdf already present. It builds connections to both databases and hands off to GenerateList
' on a background thread. CreateNewDB relies on CopyDB setting errType and on ConnectConfig
' opening SQLConn, which the attach then runs on. The grid helpers are called in order:
' GridCommonSettings resets and hides a C1FlexGrid, and GridSetting then lays out its three
' columns, shows it and titles it by the grid's name.
Option Explicit On
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard.WizardPage
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports DevExpress.XtraWizard
Imports C1.Win.C1FlexGrid
Imports System.Threading
Imports System.Security.AccessControl
Imports System.IO
Partial Public Class frmTransfer
    Inherits XtraForm

#Region " Functions "

    ''' <summary>
    ''' Copies the template first, then attaches the copy; every path that shows an error also sets
    ''' errType to 1, so the caller can tell a failure (1) from reused data (2).
    ''' </summary>
    Private Function CreateNewDB(ByVal DBName As String) As Integer
        '0 - new FR6 data Sucess
        '1 - Not Sucess
        '2 - data already exists
        Dim MDFdatabase As String = DBName & ".mdf"
        Dim DatabaseName As String
        DatabaseName = DBName
        Dim strSQL$

        ' A name starting with a digit is rejected before any file is touched, so "5Shop" returns
        ' 1 while "Shop5" goes on.
        If IsNumeric(Mid(DBName, 1, 1)) = True Then
            XtraMessageBox.Show(Me, "This DBName not Allowed", "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            errType = 1
            Return 1
        End If

        ' CopyDB returns False when the target .mdf already exists or the blank template is
        ' missing. Either case comes back as 2, which the caller treats as existing data to
        ' migrate into. A copy that failed has shown its error and set errType, and gives 1.
        errType = 0
        If CopyDB(DBName) = False Then
            ' errType was reset just above, so 1 here can only come from CopyDB's catch block,
            ' after it has already shown its message.
            If errType = 1 Then Return 1
            errType = 1
            Return 2
        End If

        ' Opens SQLConn against master, because sp_attach_db must run outside the database being
        ' attached; the sign-in mode comes from cbAuthType, not from the AuthType argument.
        ConnectConfig(cbServer.Text, txtUserName.Text, txtPassword.Text, "master", "")

        If File.Exists(System.Windows.Forms.Application.StartupPath & "\Data\" & DBName & ".mdf") Then
            Try
                ' Single quotes are doubled so a quote in the name or the startup path cannot end
                ' the SQL string literal; the procedure takes the database name, then the .mdf
                ' path.
                strSQL = "sp_attach_db '" & Replace(DatabaseName, "'", "''") & "', '" & Replace(System.Windows.Forms.Application.StartupPath, "'", "''") & "\Data\" & Replace(DBName, "'", "''") & ".mdf'"
                CommandExec(SQLConn, CommandType.Text, strSQL, True)
                Return 0
            Catch ex As Exception
                ' An activation failure naming the physical file is treated like a clean attach
                ' and returns 0; any other error stays on the page with the message shown.
                If InStr(ex.Message, "File activation failure. The physical file name") > 0 Then
                    Return 0
                Else
                    XtraMessageBox.Show(Me, "Error Attaching Database : " & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    errType = 1
                    Return 1
                End If
            End Try
        End If

    End Function


    ''' <summary>
    ''' Returns True only when a fresh copy of the template was made; an existing target or a
    ''' missing template returns False without a message, and a thrown error shows one.
    ''' </summary>
    Public Function CopyDB(ByVal DBName As String) As Boolean
        Try
            Dim Foldername As String = My.Application.Info.DirectoryPath & "\Data"
            Dim DirectoryAccess As New DirectorySecurity()

            ' Full control for Everyone, inherited by subfolders and files because both inherit
            ' flags are set and propagation is None.
            Dim DirAccessRule As FileSystemAccessRule = New FileSystemAccessRule("Everyone", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
            DirectoryAccess.AddAccessRule(DirAccessRule)


            ' The access rule is applied only when the folder is created here; an existing Data
            ' folder keeps its current permissions.
            If My.Computer.FileSystem.DirectoryExists(Foldername) = False Then
                Directory.CreateDirectory(Foldername, DirectoryAccess)
            End If

            If My.Computer.FileSystem.FileExists(System.Windows.Forms.Application.StartupPath & "\MainFiles\FR6BlankDB.mdf") Then

                If My.Computer.FileSystem.FileExists(System.Windows.Forms.Application.StartupPath & "\Data\" & DBName & ".mdf") = False Then
                    ' A failed copy throws; CopyDB then shows the error, sets errType and returns
                    ' False. (Mono's CopyFile overload with a UIOption copies directories only, so the
                    ' plain overload is used.)
                    My.Computer.FileSystem.CopyFile(System.Windows.Forms.Application.StartupPath & "\MainFiles\FR6BlankDB.mdf", System.Windows.Forms.Application.StartupPath & "\Data\" & DBName & ".mdf")
                    Return True
                Else
                    Return False
                End If
            Else
                Return False

            End If
        Catch ex As Exception
            XtraMessageBox.Show(Me, "Error Copying Database : " & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            errType = 1
            Return False
        End Try
    End Function

    ''' <summary>The sign-in part of a connection string, as chosen on the server page.</summary>
    Private Function LoginText() As String
        ' Index 0 means Windows sign-in; any other choice sends the typed user name and password,
        ' for both FR5Conn and FR6Conn.
        If cbAuthType.SelectedIndex = 0 Then Return "Integrated Security=True"
        Return "uid=" & txtUserName.Text & ";pwd=" & txtPassword.Text
    End Function

    ''' <summary>
    ''' Replaces SQLConn with a new, opened connection to InCat on DSource; Uid and Pwd are used
    ''' only when cbAuthType is not at index 0.
    ''' </summary>
    Public Sub ConnectConfig(ByVal DSource As String, Optional ByVal Uid As String = "", Optional ByVal Pwd As String = "", Optional ByVal InCat As String = "", Optional ByVal AuthType As String = "")
        Dim strConn As String = ""

        If cbAuthType.SelectedIndex = 0 Then
            strConn = "Data Source=" & DSource & ";Initial Catalog=" & InCat & ";Integrated Security=True"
        Else
            strConn = "Data Source=" & DSource & ";Initial Catalog=" & InCat & ";Uid=" & Uid & ";Pwd=" & Pwd & ""
        End If
        SQLConn = New SqlConnection(strConn)
        If SQLConn.State = ConnectionState.Open Then
            SQLConn.Close()
            SQLConn.Open()
        Else
            SQLConn.Open()
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Setting e.Handled to True keeps the wizard on the current page, so every failed check below
    ''' does that before leaving.
    ''' </summary>
    Private Sub wc1_NextClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraWizard.WizardCommandButtonClickEventArgs) Handles wc1.NextClick

        ' A failed earlier step is asked about on every Next click, whichever page is showing.
        If isEroor = True Then
            If XtraMessageBox.Show(Me, "Migration Process Ended with Error, This may create problems in the next Process also." & vbCrLf & "Whould you Like to Continue ?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                e.Handled = True
                Exit Sub
            End If
        End If

        If e.Page Is PartialMigraion Then
            If dtFrom.Text = "" Or DtTo.Text = "" Then
                XtraMessageBox.Show(Me, "Invalid Date Selected", "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                e.Handled = True
                Exit Sub
            End If

            ' DateDiff(To, From) is positive when From is later than To: From the 10th and To the
            ' 5th gives 5 and is rejected, while the same day gives 0 and passes.
            If DateDiff(DateInterval.Day, CDate(DtTo.Text), CDate(dtFrom.Text)) > 0 Then
                XtraMessageBox.Show(Me, "Invalid Date Selected", "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                e.Handled = True
                Exit Sub
            End If
            ' The dates are quoted month first, as the full range below is, whatever the culture.
            GblDateRange = " between '" & CDate(dtFrom.Text).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "' and '" & CDate(DtTo.Text).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "'"
        End If

        If e.Page Is Transaction2 Then

            ' Leaving the last transaction page writes the data log from the FR5 and FR6
            ' second-set grids, then the end time and a closing note.
            CreatedataLog(fgFR5T2, fgFR6T2)
            CreateStateLog("Migration Process End On : " & TimeOfDay)
            CreateStateLog(vbCrLf & vbCrLf & "Note : Null Value Data,Default Value Data and Deleted Data was not Transfered during Migration Process")
        End If


        If e.Page Is Master1 Then

            ' Spaces and the listed symbols are stripped, so " My Shop$ " becomes "MyShop";
            ' removing quotes also keeps the name from breaking the attach SQL.
            txtNewDB.Text = Trim(txtNewDB.Text)
            txtNewDB.Text = Replace(txtNewDB.Text, " ", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "'", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "!", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "~", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "@", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "#", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "$", "")
            txtNewDB.Text = Replace(txtNewDB.Text, "%", "")

            If Trim(txtNewDB.Text) = "" Then
                XtraMessageBox.Show(Me, "Please, Insert a Name", "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                e.Handled = True
                Exit Sub
            End If
            ' Source and target share the server picked in cbServer.
            m_FR5Server = cbServer.Text
            m_FR6Server = cbServer.Text
            m_FR5Data = cbSDatabase.Text
            ' timeout=0 sets the connection timeout to zero, which SqlClient treats as no limit.
            FR5Conn = New SqlConnection("data source=" & m_FR5Server & ";initial catalog=" & m_FR5Data & ";timeout=0;" & LoginText())

            ' Validity, branch and version checks all run before CreateNewDB, so a rejected source
            ' leaves no new .mdf behind.
            If CheckFr5Data() = False Then
                e.Handled = True
                XtraMessageBox.Show(Me, "This is not a Valid FR5 Database", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            If CheckServer() = False Then
                If XtraMessageBox.Show(Me, "This is a Branch Data" & vbCrLf & "Would you Like to Migrate This data ?" & vbCrLf & vbCrLf & "Note : It's recommended that Migrate only with Root Data.", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    e.Handled = True
                    Exit Sub
                End If
            End If

            If CheckVersion() = False Then
                e.Handled = True
                XtraMessageBox.Show(Me, "Please upgrade to FusionRetail 5 build 215.103", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' 0 means a freshly attached database, so a full migration follows (mode 1). 2 means
            ' an .mdf already existed and is reused (mode 0). Anything else keeps the page.
            Dim CreateNewResult As Integer = CreateNewDB(txtNewDB.Text)
            If CreateNewResult = 0 Then
                MigrationMode = 1
                m_FR6Data = txtNewDB.Text

                ' The full range uses the same month-first form as the partial range, so later
                ' queries can append GblDateRange either way.
                GblDateRange = " between '01/01/1900' and '12/31/2077' "

                Try
                    ' Enables CLR on the server and marks the new database trustworthy; the name's
                    ' closing brackets are doubled for the bracketed identifier. A failure is only
                    ' logged, and the wizard goes on.
                    Dim sqlText$ = "EXEC sp_configure 'clr enabled' , '1' ; reconfigure ; ALTER DATABASE [" & Replace(m_FR6Data, "]", "]]") & "] SET Trustworthy On ; "
                    CommandExec(SQLConn, CommandType.Text, sqlText, True)
                Catch ex As Exception
                    CreateLog("UpToDateFr6Data -- " & ex.Message)
                End Try

            ElseIf CreateNewResult = 2 Then
                MigrationMode = 0
                m_FR6Data = txtNewDB.Text
            Else
                e.Handled = True
                XtraMessageBox.Show(Me, "Error Attaching DatabaseDatabase Already Exists", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Built after m_FR6Data is set in either branch; its string becomes the shared main
            ' connection string stored in the hash table.
            FR6Conn = New SqlConnection("data source=" & m_FR6Server & ";initial catalog=" & m_FR6Data & ";timeout=0;" & LoginText())

            MainConnectionString = FR6Conn.ConnectionString
            HashTableAddOrUpdate(HTKey.ConnectionString, MainConnectionString)

            If CheckFr6CountData() = False Then
                XtraMessageBox.Show(Me, "This is not a Valid FR6 Database", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                e.Handled = True
                Exit Sub
            End If

            ' Only reused data offers the partial date range; a new database always takes the full
            ' range set above.
            If MigrationMode = 0 Then
                PartialMigraion.Visible = True
            Else
                PartialMigraion.Visible = False
            End If

            ' Navigation is locked and the page kept while GenerateList runs. Cross-thread checks
            ' are turned off so that thread can update controls. As a background thread it does
            ' not keep the application alive on exit.
            Master1.AllowNext = False
            Master1.AllowBack = False
            e.Handled = True
            PictureEdit1.Visible = True
            CheckForIllegalCrossThreadCalls = False
            threadGenerateList = New Thread(New ThreadStart(AddressOf GenerateList))
            threadGenerateList.IsBackground = True
            threadGenerateList.Start()
        End If

    End Sub

    ''' <summary>
    ''' Appends one row to the "DataTable" table: an empty first cell, the table name in proper case
    ''' and its record count. ProperCase lowercases inner capitals, so "SalesItems" shows as
    ''' "Salesitems".
    ''' </summary>
    Private Sub AddGridRow(ByVal ds As DataSet, ByVal m_TableName As String, ByVal TempId As Integer)

        Dim NewRow As DataRow = ds.Tables("DataTable").NewRow()
        NewRow(0) = ""
        NewRow(1) = StrConv(m_TableName, VbStrConv.ProperCase)
        NewRow(2) = ReturnRecCount(m_TableName, TempId)


        ' Dues and credit notes share one row: 40 dues and 12 credit notes show as 52.
        If m_TableName = "DueFromCustomers" Then
            NewRow(1) = "CreditNote And Dues"
            NewRow(2) += ReturnRecCount("CreditNote", TempId)
        End If

        ds.Tables("DataTable").Rows.Add(NewRow)

    End Sub

    ''' <summary>
    ''' Only pictureLabel.Min maps to "low"; every other key gives "high".
    ''' </summary>
    Private Function GetPictureName(ByVal key As Integer) As String

        Select Case key
            Case pictureLabel.Min
                Return "low"
            Case Else
                Return "high"
        End Select

    End Function

    ''' <summary>
    ''' Clears, hides and unbinds the grid with redrawing off; it stays hidden until GridSetting
    ''' runs. A negative position or size argument, such as -1, leaves that property unchanged.
    ''' </summary>
    Private Sub GridCommonSettings(ByRef fgGrid As C1FlexGrid, ByVal iLeft As Integer, ByVal iTop As Integer, ByVal iWidth As Integer, _
           ByVal iHeight As Integer, ByVal iRows As Integer, ByVal iCols As Integer, ByVal iScrollBar As ScrollBars)

        With fgGrid
            .Clear()
            .Visible = False
            .Redraw = False
            .AutoResize = False
            .DataSource = Nothing
            If iLeft >= 0 Then
                .Left = iLeft
            End If
            If iTop >= 0 Then
                .Top = iTop
            End If
            If iWidth >= 0 Then
                .Width = iWidth
            End If
            If iHeight >= 0 Then
                .Height = iHeight
            End If
            .KeyActionEnter = KeyActionEnum.None
            .AllowMerging = AllowMergingEnum.Free
            .AllowDragging = AllowDraggingEnum.None
            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            ' Scroll bars are off while the grid is rebuilt and set to iScrollBar at the end.
            .ScrollBars = ScrollBars.None
            .SelectionMode = SelectionModeEnum.Cell
            .HighLight = HighLightEnum.Never
            ' No fixed rows here; GridSetting later makes row 0 the header.
            .Rows.Fixed = 0
            .Cols.Fixed = 0

            ' Empty fields and so on
            .Styles.Normal.Border.Style = BorderStyleEnum.None
            .Styles.EmptyArea.BackColor = Color.FromArgb(233, 233, 255)
            .Styles.EmptyArea.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
            .Styles.Focus.BackColor = Color.FromArgb(233, 233, 255)
            .Styles.Focus.ForeColor = Color.Black

            .Rows.Count = iRows
            .Cols.Count = iCols
            .ExtendLastCol = True
            .ScrollBars = iScrollBar
            ' Normal cells take the form's background, so the grid blends into the page.
            .Styles.Normal.BackColor = Me.BackColor

        End With

    End Sub
    Public Sub GridSetting(ByRef fgGrid As C1FlexGrid)

        ' Requires at least three columns; row 0 becomes the fixed header.
        fgGrid.Rows.Fixed = 1
        fgGrid.Redraw = True
        fgGrid.Visible = True

        ' Setting No to be edited
        fgGrid.Cols(1).AllowEditing = False

        ' Setting the width of the columns

        fgGrid.Cols(0).Width = fgGrid.Width / 4 * 0.5
        ' The three widths are an eighth, five eighths and a quarter of the grid: a 400-pixel grid
        ' gives 50, 250 and 100.
        fgGrid.Cols(1).Width = fgGrid.Width / 4 * 2.5
        fgGrid.Cols(2).Width = fgGrid.Width / 4 * 1

        ' Setting The title column and row of the grid

        fgGrid.Rows(0).StyleNew.BackColor = Color.FromArgb(213, 213, 255)
        fgGrid.Rows(0).StyleNew.Font = New System.Drawing.Font("Arial", 12, FontStyle.Bold)
        fgGrid.Rows(0).StyleNew.Border.Style = BorderStyleEnum.None
        fgGrid.Rows(0).StyleNew.Border.Color = Color.FromArgb(213, 213, 255)
        fgGrid.Rows(0).StyleFixedNew.Border.Style = BorderStyleEnum.None

        fgGrid.Cols(0).AllowDragging = False
        fgGrid.Cols(0).AllowResizing = False
        fgGrid.Cols(0).AllowMerging = False
        fgGrid.Cols(0).AllowSorting = False
        fgGrid.Cols(0).AllowEditing = False

        fgGrid.Cols(1).AllowDragging = False
        fgGrid.Cols(1).AllowResizing = False
        fgGrid.Cols(1).AllowMerging = False
        fgGrid.Cols(1).AllowSorting = False
        fgGrid.Cols(1).AllowEditing = False

        fgGrid.Cols(2).AllowDragging = False
        fgGrid.Cols(2).AllowResizing = False
        fgGrid.Cols(2).AllowMerging = False
        fgGrid.Cols(2).AllowSorting = False
        fgGrid.Cols(2).AllowEditing = False

        ' The header takes a twentieth of the grid height and each data row a seventeenth: 340
        ' pixels gives a 17-pixel header and 20-pixel rows.
        fgGrid.Rows(0).HeightDisplay = fgGrid.Height / 20
        fgGrid.Cols(2).StyleNew.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        ' FR6 grids also bold the name column, which shows FR6 counts beside a status column.
        If fgGrid.Name.Contains("fgFR6") Then
            fgGrid.Cols(1).StyleNew.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        End If

        For i As Integer = 1 To fgGrid.Rows.Count - 1
            fgGrid.Rows(i).StyleNew.BackColor = Color.FromArgb(233, 233, 255)

            fgGrid.Rows(i).HeightDisplay = fgGrid.Height / 17
        Next

        ' Header text is chosen by grid name: each FR5 grid gets its set title and "FR5", and each
        ' FR6 grid gets "FR6" and "Status". A grid whose name holds neither keeps a blank header.
        If fgGrid.Name.Contains("fgFR5") Then

            fgGrid.Cols(2).TextAlignFixed = TextAlignEnum.RightCenter
            If fgGrid.Name = "fgFR5m1" Then
                fgGrid(0, 1) = "Master Set - 1"
            ElseIf fgGrid.Name = "fgFR5m2" Then
                fgGrid(0, 1) = "Master Set - 2"
            ElseIf fgGrid.Name = "fgFR5m3" Then
                fgGrid(0, 1) = "Master Set - 3"
            ElseIf fgGrid.Name = "fgFR5T" Then
                fgGrid(0, 1) = "Transaction Set - 1"
            ElseIf fgGrid.Name = "fgFR5T2" Then
                fgGrid(0, 1) = "Transaction Set - 2"
            End If

            fgGrid(0, 2) = "FR5"
        ElseIf fgGrid.Name.Contains("fgFR6") Then

            fgGrid.Cols(1).TextAlignFixed = TextAlignEnum.RightCenter
            fgGrid.Cols(2).TextAlignFixed = TextAlignEnum.CenterCenter

            fgGrid(0, 1) = "FR6"
            fgGrid(0, 2) = "Status"
        End If

    End Sub

    ''' <summary>
    ''' Stretches the label across Master1, 55 pixels high, with its top 130 pixels above Master1's
    ''' bottom edge.
    ''' </summary>
    Public Sub CreateFooter(ByRef label As Label, ByRef fgGrid As C1FlexGrid)


        label.Left = 0
        label.Height = 55
        label.Top = Master1.Bottom - 130
        label.Width = Master1.Width

    End Sub
End Class

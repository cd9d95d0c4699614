' Drives a multi-page migration wizard (wc1) from a timer tick, fills the server and database
' pickers on background workers, and supplies row-count and setup helpers for two databases, one
' addressed through m_FR5Server/m_FR5Data and one through m_FR6Server/m_FR6Data. The tick reads
' state set elsewhere in the class, such as the M1Migrate to T2Migrate flags, ShowNext, ProcCount,
' ProcRow, gblImageId, StartTime and AutoThread, and turns it into button visibility, navigation
' locks, grid row images and elapsed-time labels. The server search must finish before the
' database search, because bgwFindDatabase reads cbServer.Text, which bgwFindServer's completion
' handler fills. Only when the database search completes is the form shown and Master1's
' navigation unlocked.
Imports System.Data.SqlClient
Imports System.Data
Imports DevExpress.XtraEditors

Imports Fr6.DS
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


#Region " Declarations "

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Button1 visibility is settled first because the AllowNext checks further down read
    ''' Button1.Visible.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim Minutes As Int32 = 0
        Dim Hours As Int32 = 0

        ' The "PartialMigraion" page hides Button1 on every tick.
        If wc1.SelectedPage.Name = "PartialMigraion" Then
            Button1.Visible = False

        End If


        ' On each migration page, a False flag shows Button1 and clears ShowNext, so Next stays
        ' locked until ShowNext is set True elsewhere. A True flag only hides the button.
        If wc1.SelectedPage.Name = "wpProcess" And M1Migrate = False Then
            Button1.Visible = True
            ShowNext = False
        ElseIf wc1.SelectedPage.Name = "wpProcess" And M1Migrate = True Then
            Button1.Visible = False
        End If

        If wc1.SelectedPage.Name = "master2" And M2Migrate = False Then
            Button1.Visible = True
            ShowNext = False

        ElseIf wc1.SelectedPage.Name = "master2" And M2Migrate = True Then
            Button1.Visible = False

        End If

        If wc1.SelectedPage.Name = "master3" And M3Migrate = False Then
            Button1.Visible = True
            ShowNext = False

        ElseIf wc1.SelectedPage.Name = "master3" And M3Migrate = True Then
            Button1.Visible = False

        End If
        If wc1.SelectedPage.Name = "Transaction" And T1Migrate = False Then
            Button1.Visible = True
            ShowNext = False

        ElseIf wc1.SelectedPage.Name = "Transaction" And T1Migrate = True Then
            Button1.Visible = False

        End If
        If wc1.SelectedPage.Name = "Transaction2" And T2Migrate = False Then
            Button1.Visible = True
            ShowNext = False

        ElseIf wc1.SelectedPage.Name = "Transaction2" And T2Migrate = True Then
            Button1.Visible = False

        End If

        ' With ShowNext set, wpProcess allows Next but blocks Back, while the later pages allow
        ' both. When ShowNext is False but Button1 is hidden, neither branch runs and the page
        ' keeps its current settings.
        If wc1.SelectedPage.Name = "wpProcess" And ShowNext = True Then

            wpProcess.AllowNext = True
            wpProcess.AllowBack = False
        ElseIf wc1.SelectedPage.Name = "wpProcess" And ShowNext = False And Button1.Visible = True Then
            wpProcess.AllowNext = False
            wpProcess.AllowBack = True

        End If
        ' On this page and the ones below, the locked branch clears only AllowNext and leaves
        ' AllowBack as it was.
        If wc1.SelectedPage.Name = "master2" And ShowNext = True Then

            master2.AllowNext = True
            master2.AllowBack = True
        ElseIf wc1.SelectedPage.Name = "master2" And ShowNext = False And Button1.Visible = True Then
            master2.AllowNext = False

        End If
        If wc1.SelectedPage.Name = "master3" And ShowNext = True Then

            master3.AllowNext = True
            master3.AllowBack = True
        ElseIf wc1.SelectedPage.Name = "master3" And ShowNext = False And Button1.Visible = True Then
            master3.AllowNext = False

        End If
        If wc1.SelectedPage.Name = "Transaction" And ShowNext = True Then

            Transaction.AllowNext = True
            Transaction.AllowBack = True
        ElseIf wc1.SelectedPage.Name = "Transaction" And ShowNext = False And Button1.Visible = True Then
            Transaction.AllowNext = False

        End If
        If wc1.SelectedPage.Name = "Transaction2" And ShowNext = True Then

            Transaction2.AllowNext = True
            Transaction2.AllowBack = True
        ElseIf wc1.SelectedPage.Name = "Transaction2" And ShowNext = False And Button1.Visible = True Then
            Transaction2.AllowNext = False

        End If


        ' Both branches make the same call, so row ProcRow of the current page's grid gets image
        ' gblImageId whenever ProcCount or ProcRow is positive.
        If wc1.SelectedPage.Name = "wpProcess" Then
            If ProcCount > 0 Then
                ChangeImageToRow(fgFR6m1, ProcRow, gblImageId)
            ElseIf ProcRow > 0 Then
                ChangeImageToRow(fgFR6m1, ProcRow, gblImageId)
            End If

        End If

        If wc1.SelectedPage.Name = "master2" Then

            If ProcCount > 0 Then
                ChangeImageToRow(fgFR6m2, ProcRow, gblImageId)
            ElseIf ProcRow > 0 Then
                ChangeImageToRow(fgFR6m2, ProcRow, gblImageId)

            End If

        End If

        If wc1.SelectedPage.Name = "master3" Then
            If ProcCount > 0 Then
                ChangeImageToRow(fgFR6m3, ProcRow, gblImageId)
            ElseIf ProcRow > 0 Then
                ChangeImageToRow(fgFR6m3, ProcRow, gblImageId)

            End If

        End If

        If wc1.SelectedPage.Name = "Transaction" Then
            If ProcCount > 0 Then
                ChangeImageToRow(fgFR6T, ProcRow, gblImageId)
            ElseIf ProcRow > 0 Then
                ChangeImageToRow(fgFR6T, ProcRow, gblImageId)

            End If

        End If
        If wc1.SelectedPage.Name = "Transaction2" Then
            If ProcCount > 0 Then
                ChangeImageToRow(fgFR6T2, ProcRow, gblImageId)
            ElseIf ProcRow > 0 Then
                ChangeImageToRow(fgFR6T2, ProcRow, gblImageId)

            End If

        End If

        ' A non-empty Time label gates the elapsed-time update. CDate throws if StartTime cannot
        ' be read as a date. For 135 minutes, Hours is 2 and Minutes is 15, giving "2 : 15 Hrs".
        ' Minutes are not padded, so 65 minutes shows as "1 : 5 Hrs".
        If Not Time.Text = "" Then
            Minutes = DateDiff(DateInterval.Minute, CDate(StartTime), Now)
            Hours = Math.Floor(Minutes / 60)
            Minutes = Minutes Mod 60
            Duration.Text = Hours & " : " & Minutes & " Hrs"
            Duration1.Text = Hours & " : " & Minutes & " Hrs"
            Duration2.Text = Hours & " : " & Minutes & " Hrs"
            Duration3.Text = Hours & " : " & Minutes & " Hrs"
            Duration4.Text = Hours & " : " & Minutes & " Hrs"
        End If



        ' TmtNext is started only when AutoThread and chkVal are both set. AutoThread False stops
        ' it on every tick, and AutoThread True with chkVal unchecked leaves it as it was.
        If AutoThread = True Then


            If chkVal.Checked = True Then
                TmtNext.Enabled = True
                TmtNext.Start()
            End If
        Else
            TmtNext.Stop()
            TmtNext.Enabled = False
        End If

    End Sub

#End Region

#Region " Background Worker Events "

    ''' <summary>
    ''' Runs on a worker thread and fills m_cbServer instead of the visible cbServer, which the
    ''' completion handler updates. If several rows are local, the last one becomes the default. If
    ''' none is local, the default stays "".
    ''' </summary>
    Private Sub bgwFindServer_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwFindServer.DoWork

        Dim Tbl As DataTable = FindServers()
        Dim Row As DataRow
        m_DefaultServer = ""

        For Each Row In Tbl.Rows
            m_cbServer.Properties.Items.Add(Row("Name").ToString)
            If Row("IsLocal") = True Then
                m_DefaultServer = Row("Name").ToString
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs after DoWork and copies the collected names into cbServer. If no local server was
    ''' found, the text is set to "".
    ''' </summary>
    Private Sub bgwFindServer_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwFindServer.RunWorkerCompleted

        For I = 0 To m_cbServer.Properties.Items.Count - 1
            cbServer.Properties.Items.Add(m_cbServer.Properties.Items(I))
        Next
        If cbServer.Properties.Items.Count > 0 Then
            cbServer.Text = m_DefaultServer
        End If

    End Sub

    ''' <summary>
    ''' Reads cbServer and the credential fields, so a server must be chosen before this worker
    ''' starts. The completion handler takes the results from m_cbDatabase.
    ''' </summary>
    Private Sub bgwFindDatabase_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwFindDatabase.DoWork
        FindDatabases(cbServer.Text, txtUserName.Text, txtPassword.Text, cbAuthType)
    End Sub

    Private Sub bgwFindDatabase_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwFindDatabase.RunWorkerCompleted
        For I = 0 To m_cbDatabase.Properties.Items.Count - 1
            ' Names are proper-cased for both pickers, for example "SALESDB" becomes "Salesdb".
            cbSDatabase.Properties.Items.Add(StrConv(m_cbDatabase.Properties.Items(I), VbStrConv.ProperCase))
            cbDDatabase.Properties.Items.Add(StrConv(m_cbDatabase.Properties.Items(I), VbStrConv.ProperCase))
        Next

        If m_cbDatabase.Properties.Items.Count > 0 Then
            cbSDatabase.Text = cbSDatabase.Properties.Items(0)
            ' Both pickers default to the first source entry.
            cbDDatabase.Text = cbSDatabase.Properties.Items(0)
        End If
        ' The form is shown and Master1 can be navigated only after the database search has ended,
        ' even when it found nothing.
        Me.Visible = True
        Me.Focus()
        Panel2.Visible = False
        Master1.AllowNext = True
        Master1.AllowBack = True

    End Sub

#End Region

#Region " Form Events "

    Private Sub wc1_CancelClick(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles wc1.CancelClick
        Me.Close()
    End Sub

    ''' <summary>
    ''' End stops the whole program at once instead of only closing this form.
    ''' </summary>
    Private Sub wc1_FinishClick(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles wc1.FinishClick
        End
    End Sub

    ''' <summary>
    ''' Only the texts "Windows" and "SQL Server" are handled. Any other text leaves the credential
    ''' fields untouched.
    ''' </summary>
    Private Sub cbAuthType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbAuthType.SelectedIndexChanged

        Select Case cbAuthType.Text
            Case "Windows"
                AuthTypeChange(False)

            Case "SQL Server"
                AuthTypeChange(True)

        End Select

    End Sub

    ''' <summary>
    ''' Opt True means SQL Server login: the user name is prefilled with "sa", the password is
    ''' blanked and both fields become editable. False clears and disables them.
    ''' </summary>
    Private Sub AuthTypeChange(ByVal Opt As Boolean)
        Select Case Opt
            Case True
                txtUserName.Text = "sa"
                txtPassword.Text = ""
            Case False
                txtUserName.Text = ""
                txtPassword.Text = ""
        End Select


        txtUserName.Enabled = Opt
        txtPassword.Enabled = Opt

    End Sub

    ''' <summary>
    ''' Counts rows in the source database. With TempId = 1, rows whose TempID is 1 are excluded.
    ''' m_TableName is inserted unquoted, so it must be a plain table name. A failed count is tried
    ''' again, three times in all, and then counts 0.
    ''' </summary>
    Private Function ReturnRecCount(ByVal m_TableName As String, ByVal TempId As Integer, Optional ByVal Tries As Integer = 1)

        ' No return type is declared, so the Integer count comes back as Object.
        Dim cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim intResult As Integer = 0
        Dim SqlQuery As String = ""
        Dim Conn As SqlConnection

        Try
            ' timeout=0 and CommandTimeout = 0 both mean waiting without a time limit, so a slow
            ' count blocks rather than fails.
            Conn = New SqlConnection("data source=" & m_FR5Server & ";initial catalog=" & m_FR5Data & ";timeout=0;" & LoginText())
            Conn.Open()

            ' Any TempId other than 1 counts every row.
            If TempId = 1 Then
                SqlQuery = "select count(*) from " & m_TableName & " where TempID<>1"
            Else
                SqlQuery = "select count(*) from " & m_TableName & ""
            End If
            cmd = New SqlClient.SqlCommand(SqlQuery, Conn)
            Da = New SqlClient.SqlDataAdapter

            cmd.CommandTimeout = 0
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()

            Da.SelectCommand = cmd

            ds = New DataSet
            Da.Fill(ds)
            Da.Dispose()
            ' The count is the first cell of the first table the fill produced.
            intResult = CInt(ds.Tables(0).Rows(0).Item(0))
            Conn.Close()
            ds = Nothing
            Return intResult
        Catch ex As Exception
            If Conn IsNot Nothing Then Conn.Close()
            intResult = 0
            ' Each retry reopens a fresh connection, with Tries counting up toward 3.
            If Tries < 3 Then Return ReturnRecCount(m_TableName, TempId, Tries + 1)
            Return intResult
        End Try

    End Function

    ''' <summary>
    ''' Counts rows in the m_FR6Server/m_FR6Data database with no retry. It returns 0 both for an
    ''' empty table and for any failure, so callers cannot tell them apart.
    ''' </summary>
    Private Function ReturnFR6Count(ByVal m_TableName As String) As Long

        Dim Da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim intResult As Integer = 0
        Dim SqlQuery As String = ""
        Dim Conn As SqlConnection

        Try
            Conn = New SqlConnection("data source=" & m_FR6Server & ";initial catalog=" & m_FR6Data & ";" & LoginText())
            Conn.Open()
            SqlQuery = "select count(*) from " & m_TableName & ""
            Da = New SqlClient.SqlDataAdapter(SqlQuery, Conn)

            ds = New DataSet
            Da.Fill(ds)
            Da.Dispose()
            intResult = CInt(ds.Tables(0).Rows(0).Item(0))
            Conn.Close()
            Return intResult
        Catch ex As Exception
            If Conn IsNot Nothing Then Conn.Close()
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Uses the shared FR5Conn, which Fill opens and closes itself if it is closed. Rows.Count is
    ''' never negative, so the result is True whenever the query runs and False only when it throws.
    ''' </summary>
    Private Function CheckFr5Data() As Boolean

        Dim cmd As SqlClient.SqlCommand
        Dim Da As SqlClient.SqlDataAdapter
        Dim SqlQuery As String
        Dim dt As DataTable
        Try
            SqlQuery = "Select * from sysPrinterMaster"
            dt = New DataTable
            Da = New SqlClient.SqlDataAdapter
            cmd = New SqlClient.SqlCommand(SqlQuery, FR5Conn)

            Da.SelectCommand = cmd
            Da.Fill(dt)

            If dt.Rows.Count >= 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Turns on CLR integration server-wide, then marks the database named in txtNewDB as
    ''' trustworthy, in one batch on FR6Conn.
    ''' </summary>
    Private Sub UpToDateFr6Data()

        Dim cmd As SqlClient.SqlCommand
        Dim SqlQuery As String

        Try

            ' Doubling "]" keeps the name inside its brackets, for example a]b becomes [a]]b].
            SqlQuery = "EXEC sp_configure 'clr enabled' , '1' ;reconfigure " & _
                        ";ALTER DATABASE [" & txtNewDB.Text.Replace("]", "]]") & "] SET Trustworthy On ;"

            cmd = New SqlClient.SqlCommand(SqlQuery, FR6Conn)
            cmd.Connection.Open()
            cmd.CommandTimeout = 0
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()

        Catch ex As Exception
            ' Errors are logged with the method name and not rethrown, so callers continue as if
            ' the setup succeeded.
            CreateLog("UpToDateFr6Data -- " & ex.Message)

        End Try

    End Sub

#End Region


End Class

' Holds the migration wizard's step driver and the helpers that its transfer routines share.
' Button1_Click starts the transfer routine for the selected wizard page on a background thread,
' and the TmtNext timer either triggers that click or moves to the next page until the run ends on
' wpFinish. The helpers look up rows through FR5Conn and FR6Conn, count codes upward in a
' character radix, map old type codes, build date prefixes and serial numbers, and recompute
' product costs. Two helpers append timestamped lines to log files in the application folder.
Imports System.Windows.Forms
Imports Fr6.DS.GenerateKey
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.IO
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Writes one state-log entry per data row, skipping row 0. Rows are paired by index: FR5grid
    ''' columns 1 and 2 are logged against FR6grid column 1 of the same row, so FR6grid needs at
    ''' least as many rows as FR5grid.
    ''' </summary>
    Private Sub CreatedataLog(ByRef FR5grid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef FR6grid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim K As Integer = 0
        For K = 1 To FR5grid.Rows.Count - 1
            CreateStateLog(vbCrLf & "TableName : " & FR5grid(K, 1).ToString & "   FR5 Data : " & FR5grid(K, 2) & "   FR6 Data : " & FR6grid(K, 1) & vbCrLf & "------------------------------------------------------------------")
        Next
    End Sub
    ''' <summary>
    ''' Runs one wizard step. It clears the per-step flags, starts the TmtName timer and picks a
    ''' transfer routine by the selected page's Name. The routine runs on threadTransfer, and the
    ''' page's Back and Next are disabled while it runs.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ShowNext = False
        isEroor = False
        Time.Text = TimeOfDay
        ' StartTime is empty only before the first step, so later steps keep the first start time
        ' and don't reset the five time labels.
        If StartTime = "" Then
            StartTime = Now
            Time.Text = TimeOfDay
            Time1.Text = TimeOfDay
            Time2.Text = TimeOfDay
            Time3.Text = TimeOfDay
            Time4.Text = TimeOfDay
        End If
        TmtName.Enabled = True
        TmtName.Start()
        ' Stops WinForms from raising cross-thread exceptions, so the transfer threads can touch
        ' the form's controls directly.
        CheckForIllegalCrossThreadCalls = False
        If wc1.SelectedPage.Name = "wpProcess" Then
            M1Migrate = True
            threadTransfer = New System.Threading.Thread(AddressOf Transfer_MasterSet1)
            ' A background thread does not keep the process alive if the form closes mid-transfer.
            threadTransfer.IsBackground = True
            threadTransfer.Start()
            wpProcess.AllowBack = False
            wpProcess.AllowNext = False
            CreateStateLog("Migration Process Start On : " & Time1.Text)
        ElseIf wc1.SelectedPage.Name = "master2" Then
            M2Migrate = True
            threadTransfer = New System.Threading.Thread(AddressOf Transfer_MasterSet2)
            threadTransfer.IsBackground = True
            threadTransfer.Start()
            master2.AllowNext = False
            master2.AllowBack = False
            ' Each branch after the first logs the grid pair whose suffix belongs to the step
            ' before it. The last pair, fgFR5T2 and fgFR6T2, is logged by TmtNext_Tick when the
            ' run finishes.
            CreatedataLog(fgFR5m1, fgFR6m1)
        ElseIf wc1.SelectedPage.Name = "master3" Then
            M3Migrate = True
            threadTransfer = New System.Threading.Thread(AddressOf Transfer_MasterSet3)
            threadTransfer.IsBackground = True
            threadTransfer.Start()
            master3.AllowBack = False
            master3.AllowNext = False
            CreatedataLog(fgFR5m2, fgFR6m2)
        ElseIf wc1.SelectedPage.Name = "Transaction" Then
            T1Migrate = True
            threadTransfer = New System.Threading.Thread(AddressOf Transfer_Transaction1)
            threadTransfer.IsBackground = True
            threadTransfer.Start()
            Transaction.AllowNext = False
            Transaction.AllowBack = False
            CreatedataLog(fgFR5m3, fgFR6m3)
        ElseIf wc1.SelectedPage.Name = "Transaction2" Then
            T2Migrate = True
            threadTransfer = New System.Threading.Thread(AddressOf Transfer_Transaction2)
            threadTransfer.IsBackground = True
            threadTransfer.Start()
            Transaction2.AllowNext = False
            Transaction2.AllowBack = False
            CreatedataLog(fgFR5T, fgFR6T)
        End If
    End Sub
    ''' <summary>
    ''' Returns every column of the FR5Conn rows whose IDColumn equals FieldId, or an empty table
    ''' when none match. Table and column names are spliced into the SQL text, while the value goes
    ''' in as a parameter. A Nothing FieldId is sent as an empty string.
    ''' </summary>
    Public Function ReturnFieldNameFromFR5(ByVal FieldId As String, ByVal TableName As String, ByVal IDColumn As String) As DataTable
        Dim sqlDa As New SqlDataAdapter
        Dim dtField As New DataTable
        Dim SelectStatement As String = "Select * from " & TableName & " where " & IDColumn & "=@FieldId"
        Dim SqlCmd As New SqlCommand(SelectStatement, FR5Conn)
        SqlCmd.Parameters.AddWithValue("@FieldId", If(FieldId, ""))
        SqlCmd.Connection.Open()
        Try
            SqlCmd.ExecuteNonQuery()
            sqlDa.SelectCommand = SqlCmd
        Finally
            ' Closing here runs even if the execute throws. Fill below then opens and closes the
            ' closed connection itself.
            SqlCmd.Connection.Close()
        End Try
        sqlDa.Fill(dtField)
        Return dtField
    End Function
    ''' <summary>
    ''' Looks up a row in FR6Conn by SearchField and returns its IDColumn value as a string. It
    ''' returns -1, converted to "-1", when nothing matches or any error occurs. An error also
    ''' closes FR6Conn and is written to Migration.log.
    ''' </summary>
    Public Function ReturnFieldIdFromFR6(ByVal FieldName As String, ByVal TableName As String, ByVal SearchField As String, ByVal IDColumn As String) As String
        Dim Id As String
        Dim sqlDa As New SqlDataAdapter
        Dim dtID As New DataTable
        Try
            Dim SelectStatement As String = "Select * from " & TableName & " where " & SearchField & "=@FieldName"
            Dim SqlCmd As New SqlCommand(SelectStatement, FR6Conn)
            ' An empty FieldName is searched as "[None]". Because Nothing equals "" in Visual
            ' Basic, a Nothing name takes the same path.
            SqlCmd.Parameters.AddWithValue("@FieldName", IIf(FieldName = "", "[None]", FieldName))
            SqlCmd.Connection.Open()
            SqlCmd.ExecuteNonQuery()
            sqlDa.SelectCommand = SqlCmd
            SqlCmd.Connection.Close()
            sqlDa.Fill(dtID)
            If dtID.Rows.Count > 0 Then
                ' When several rows match, only the first one returned is used.
                Id = dtID.Rows(0).Item(IDColumn)
            Else
                Id = -1
            End If
            Return Id
        Catch ex As Exception
            FR6Conn.Close()
            CreateLog("Error in ReturnFieldIdFromFR6 : " & ex.Message)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Returns the code that follows the current maximum of strField in strTable. The connection
    ''' must already be open, because this method does not open it. On an empty table, ISNULL yields
    ''' '' and the seed becomes iNoOfChar zeros. For example, ThreeDigit gives "000", which a radix
    ''' of 10 turns into "001". An iNoOfChar outside the listed cases leaves the seed empty, and
    ''' ReturnNewNumber then returns "".
    ''' </summary>
    Public Shared Function GenerateCharID(ByVal SQLConnection As SqlConnection, ByVal strTable As String, ByVal strField As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base) As String
        Dim mysqlcommand As SqlCommand = Nothing
        Dim sql As System.Text.StringBuilder
        Dim strLastNumber As String = ""
        sql = New System.Text.StringBuilder
        sql.Append("SELECT ISNULL(MAX(" & strField & "), '') AS LastNumber FROM " & strTable)
        mysqlcommand = New SqlCommand(sql.ToString, SQLConnection)
        strLastNumber = mysqlcommand.ExecuteScalar()
        If strLastNumber = "" Then
            Select Case iNoOfChar
                Case NoOfChar.OneDigit
                    strLastNumber = "0"
                Case NoOfChar.TwoDigit
                    strLastNumber = "00"
                Case NoOfChar.ThreeDigit
                    strLastNumber = "000"
                Case NoOfChar.FourDigit
                    strLastNumber = "0000"
                Case NoOfChar.FiveDigit
                    strLastNumber = "00000"
                Case NoOfChar.SixDigit
                    strLastNumber = "000000"
                Case NoOfChar.SevenDigit
                    strLastNumber = "0000000"
                Case NoOfChar.EightDigit
                    strLastNumber = "00000000"
                Case NoOfChar.NineDigit
                    strLastNumber = "000000000"
                Case NoOfChar.TenDigit
                    strLastNumber = "0000000000"
            End Select
        End If
        Return ReturnNewNumber(strLastNumber, iBase)
    End Function
    ''' <summary>
    ''' Adds one to strLastNumber in the radix given by iBase's numeric value, whose highest digit
    ''' is strLocalNumbers(iBase - 1). If the last character is at or above that digit, it becomes
    ''' "0" and the prefix is incremented recursively (a carry). Otherwise the character is replaced
    ''' by the next entry in the table. In radix 10, "129" becomes "130". A string of all top digits
    ''' such as "999" comes back as "000", because the emptied prefix returns "".
    ''' </summary>
    Public Shared Function ReturnNewNumber(ByVal strLastNumber As String, ByVal ibase As Base) As String
        Dim strLocalNumbers As String() = New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
        Dim strReturn As String
        Dim strOriginalNumber As String = ""
        Dim I As Integer = 0
        strReturn = ""
        strOriginalNumber = strLastNumber
        strLastNumber = Strings.Right(strLastNumber, 1)
        ' This is a plain string comparison. It orders correctly because "0"-"9" sort before
        ' "A"-"Z", as in the table.
        If strLastNumber >= strLocalNumbers(ibase - 1) Then
            strReturn = ReturnNewNumber(Strings.Left(strOriginalNumber, strOriginalNumber.Length - 1), ibase) & strLocalNumbers(0)
            Return strReturn
        Else
            ' The search stops at the last index if the character isn't in the table. In that case
            ' the result stays empty.
            Do Until strLocalNumbers(I) = strLastNumber Or I >= UBound(strLocalNumbers)
                I = I + 1
            Loop
            If I < UBound(strLocalNumbers) Then
                strReturn = Strings.Left(strOriginalNumber, strOriginalNumber.Length - 1) & strLocalNumbers(I + 1)
            End If
        End If
        Return strReturn
    End Function
    ''' <summary>
    ''' Produces the successor of the shared UserNumber, not a random value, using the same carry
    ''' rule as ReturnNewNumber in Base.ThirtySix. The new code is stored back into UserNumber, so
    ''' consecutive calls yield consecutive codes.
    ''' </summary>
    Public Function RandomNumber() As String
        Dim Str_Base As String() = New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
        Dim Index As Integer = 0
        Dim Str_OriginalNum As String = ""
        Dim Str_NewNum As String
        Dim Str_LocalNum As String
        Dim bBase As Base
        bBase = Base.ThirtySix
        Str_LocalNum = UserNumber
        Str_NewNum = ""
        Str_OriginalNum = Str_LocalNum
        Str_LocalNum = Strings.Right(Str_LocalNum, 1)
        ' At the top digit the carry is delegated to ReturnNewNumber for the prefix, and the last
        ' character becomes "0".
        If (Str_LocalNum >= Str_Base(bBase - 1)) Then
            Str_NewNum = ReturnNewNumber(Strings.Left(Str_OriginalNum, Str_OriginalNum.Length - 1), bBase) & Str_Base(0)
            UserNumber = Str_NewNum
            Return Str_NewNum
        Else
            Do Until (Str_Base(Index) = Str_LocalNum) Or Index >= UBound(Str_Base)
                Index = Index + 1
            Loop
            If Index < UBound(Str_Base) Then Str_NewNum = Strings.Left(Str_OriginalNum, Str_OriginalNum.Length - 1) & Str_Base(Index + 1)
            UserNumber = Str_NewNum
            Return Str_NewNum
        End If
    End Function
    ''' <summary>
    ''' Old codes 0 to 3 keep their values, and 10 and 11 become 4 and 5. Any other input falls
    ''' through, and the function returns Integer's default of 0.
    ''' </summary>
    Public Function ReturnSaleType(ByVal OldSaleType As Integer) As Integer
        If OldSaleType = 0 Then
            Return 0
        ElseIf OldSaleType = 1 Then
            Return 1
        ElseIf OldSaleType = 2 Then
            Return 2
        ElseIf OldSaleType = 3 Then
            Return 3
        ElseIf OldSaleType = 10 Then
            Return 4
        ElseIf OldSaleType = 11 Then
            Return 5
        End If
    End Function
    ''' <summary>
    ''' Old codes 0 and 1 both map to 50. Any other value returns the default 0.
    ''' </summary>
    Public Function ReturnProductType(ByVal OldProductType As Integer) As Integer
        If OldProductType = 0 Then
            Return 50
        ElseIf OldProductType = 1 Then
            Return 50
        End If
    End Function
    ''' <summary>
    ''' Builds a numbering prefix from the voucher date. "Yearly" gives yy, "Monthly" gives yymm and
    ''' "Daily" gives yymmdd, with month and day zero-padded. For example, year 2024 yields "24" and
    ''' month 3 yields "03". Any other strNumberSystem returns "".
    ''' </summary>
    Public Function GetYMD(ByVal dtVchDate As Date, ByVal strNumberSystem As String) As String
        Dim strYMD As String = ""
        Dim strMonth As String = ""
        Dim strYear As String = ""
        Dim strDay As String = ""
        Select Case strNumberSystem
            Case "Yearly"
                strYear = dtVchDate.Year.ToString.Substring(2)
                strYMD = IIf(strYear.Length = 1, "0", "") & strYear

            Case "Monthly"
                strYear = dtVchDate.Year.ToString.Substring(2)
                strMonth = dtVchDate.Month
                strMonth = IIf(strMonth.Length = 1, "0", "") & strMonth
                strYMD = strYear & strMonth

            Case "Daily"
                strYear = dtVchDate.Year.ToString.Substring(2)
                strMonth = dtVchDate.Month
                strMonth = IIf(strMonth.Length = 1, "0", "") & strMonth
                strDay = dtVchDate.Day
                strDay = IIf(strDay.Length = 1, "0", "") & strDay
                strYMD = strYear & strMonth & strDay

        End Select
        Return strYMD
    End Function
    ''' <summary>
    ''' Appends a timestamped line to Migration.log in the startup folder. The FileSecurity granting
    ''' Everyone full control is applied when the file is first created. FileShare.ReadWrite lets
    ''' other handles read or write the file while it is open. Any exception is swallowed, so a
    ''' logging failure never stops the caller.
    ''' </summary>
    Public Sub CreateLog(ByVal strData As String)
        Dim path As String
        path = Application.StartupPath
        Dim log As StreamWriter
        Dim everyone As New System.Security.AccessControl.FileSystemAccessRule("Everyone", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
        Try
            Dim filesecurity As New System.Security.AccessControl.FileSecurity
            filesecurity.AddAccessRule(everyone)
            Dim filestream As New System.IO.FileStream(path & "\Migration.log", IO.FileMode.Append, System.Security.AccessControl.FileSystemRights.WriteData, System.IO.FileShare.ReadWrite, 8196, System.IO.FileOptions.RandomAccess, filesecurity)
            log = New StreamWriter(filestream)
            log.Write("Date-Time: " & Now & " : " & strData & vbCrLf)
            log.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same mechanism as CreateLog, but it writes to Migration_Stat.log. Step start, end and
    ''' row-count entries go here.
    ''' </summary>
    Public Sub CreateStateLog(ByVal strData As String)
        Dim path As String
        path = Application.StartupPath
        Dim log As StreamWriter
        Dim everyone As New System.Security.AccessControl.FileSystemAccessRule("Everyone", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
        Try
            Dim filesecurity As New System.Security.AccessControl.FileSecurity
            filesecurity.AddAccessRule(everyone)
            Dim filestream As New System.IO.FileStream(path & "\Migration_Stat.log", IO.FileMode.Append, System.Security.AccessControl.FileSystemRights.WriteData, System.IO.FileShare.ReadWrite, 8196, System.IO.FileOptions.RandomAccess, filesecurity)
            log = New StreamWriter(filestream)
            log.Write("Date-Time: " & Now & " : " & strData & vbCrLf)
            log.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub wpWelcome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wpWelcome.Click

    End Sub

    Private Sub wc1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wc1.Click

    End Sub


    Private Sub lblHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHead.Click

    End Sub

    ''' <summary>
    ''' Drives an unattended run. While Button1 is visible, it calls the click handler directly,
    ''' passing a sender and args that the handler never reads. Once Button1 is hidden, each tick
    ''' moves the wizard forward one page.
    ''' </summary>
    Private Sub TmtNext_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmtNext.Tick
        If Button1.Visible = True Then
            Button1_Click("", Nothing)
            AutoThread = False
        ElseIf Button1.Visible = False Then
            ' Below index 7 the wizard moves forward. At index 7 or later it writes the final grid
            ' counts and closing notes, then shows wpFinish.
            If wc1.SelectedPageIndex < 7 Then
                wc1.SelectedPageIndex = wc1.SelectedPageIndex + 1
            Else
                CreatedataLog(fgFR5T2, fgFR6T2)
                CreateStateLog("Migration Process End On : " & TimeOfDay)
                CreateStateLog(vbCrLf & vbCrLf & "Note : Null Value Data,Default Value Data and Deleted Data was not Transfered during Migration Process")
                AutoThread = False
                wc1.SelectedPage = wpFinish
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies Discount to one ProductChild row through four updates that must run in this order,
    ''' since each reads the column the previous one wrote. For example, with PurchasePrice 100,
    ''' MinusPercent 0 plus Discount 10 and PlusPercent 0, PurchaseCost becomes 90. With SalePrice
    ''' 120, MarkUp becomes 30/90 and Margin 30/120. The price returned is read from
    ''' ProductChildMaster, falling back to Pcost when no row is found.
    ''' </summary>
    Public Function UpdateProductChild(ByVal Pcost As Double, ByVal ProductChild As String, ByVal Discount As Double) As Double
        Dim Price As Double
        ' ds(1) is a shared slot. It is cleared before use and again before returning.
        ds(1) = Nothing
        Dim Sql As String = ""
        ' Single quotes in the ID are doubled so the key stays inside the SQL string literal.
        Sql = "UPDATE ProductChild SET MinusPercent = MinusPercent + " & Discount & " WHERE ProductChildID = '" & Replace(ProductChild, "'", "''") & "'"
        clsDataAccess.ExecuteDataSet(Sql, FR6Conn)
        Sql = ""
        Sql = "UPDATE ProductChild SET PurchaseCost = PurchasePrice - (PurchasePrice * MinusPercent / 100) + (PurchasePrice * PlusPercent / 100) WHERE ProductChildID = '" & Replace(ProductChild, "'", "''") & "'"
        clsDataAccess.ExecuteDataSet(Sql, FR6Conn)
        Sql = ""
        Sql = "UPDATE ProductChild SET MarkUp = (SalePrice - PurchaseCost) / PurchaseCost WHERE ProductChildID = '" & Replace(ProductChild, "'", "''") & "'"
        clsDataAccess.ExecuteDataSet(Sql, FR6Conn)
        Sql = ""
        Sql = "UPDATE ProductChild SET Margin = (SalePrice - PurchaseCost) / SalePrice WHERE ProductChildID = '" & Replace(ProductChild, "'", "''") & "'"
        clsDataAccess.ExecuteDataSet(Sql, FR6Conn)
        Sql = ""
        Sql = "Select PurchaseCost from ProductChildMaster WHERE ProductChildID = '" & Replace(ProductChild, "'", "''") & "'"
        ds(1) = clsDataAccess.ExecuteDataSet(Sql, FR6Conn)
        If ds(1).Tables(0).Rows.Count > 0 Then
            Price = ds(1).Tables(0).Rows(0).Item("PurchaseCost")
        Else
            Price = Pcost
        End If
        ds(1) = Nothing
        Return Price
    End Function
    ''' <summary>
    ''' Raises the AutoNumber counter for the table and field, then reads it back in one batch under
    ''' mytransaction. It returns the counter plus the location ID padded to four digits as a
    ''' decimal part. For example, counter 57 and location 3 give "0003" and 57.0003. Location IDs
    ''' longer than four digits are not padded.
    ''' </summary>
    Public Shared Function GenerateSerialNumber(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strFieldName As String, ByVal iLocationID As Integer, ByVal mytransaction As SqlTransaction) As Double
        Dim mysqlcommand As SqlCommand = Nothing
        Dim sql As System.Text.StringBuilder
        Dim strSaleInvoiceNumber As String = ""
        Dim strLocation As String = ""
        Dim intLastNumber As Integer = 0

        strLocation = iLocationID
        sql = New System.Text.StringBuilder
        sql.Append("UPDATE AutoNumber SET LastNumber = LastNumber + 1 WHERE TableName = @TableName AND FieldName = @FieldName")
        sql.Append(" SELECT LastNumber FROM AutoNumber WHERE TableName = @TableName AND FieldName = @FieldName")
        mysqlcommand = New SqlCommand(sql.ToString, SQLConnection)
        mysqlcommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
        mysqlcommand.Parameters.AddWithValue("@FieldName", If(strFieldName, ""))
        mysqlcommand.CommandTimeout = 600
        mysqlcommand.Transaction = mytransaction
        ' If no AutoNumber row matches, ExecuteScalar returns Nothing. That converts to 0, so the
        ' result is 0 plus the location fraction.
        intLastNumber = mysqlcommand.ExecuteScalar()
        Select Case strLocation.Length
            Case 1
                strLocation = "000" & strLocation
            Case 2
                strLocation = "00" & strLocation
            Case 3
                strLocation = "0" & strLocation
        End Select
        ' Adding an Integer to a String makes Visual Basic convert ".0003" to a Double and add it
        ' numerically.
        Return intLastNumber + ("." & strLocation)
    End Function



End Class

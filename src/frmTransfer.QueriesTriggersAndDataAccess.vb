' Builds SQL join fragments and manages logging triggers on the FR6Conn database, animates a
' scrolling name label, and supplies shared data-access helpers and enums. ReturnQueryString
' returns two LEFT JOIN clauses: the first links a source alias to a lookup table by ID, and the
' second links that lookup row to a table in the m_FR6Data database by matching names.
' EnableDisableLog uses clsDataAccess and QuoteName to switch matching triggers in one batch. The
' clsDataAccess helpers run raw SQL text on a connection the caller supplies, or on FR6Conn,
' without opening or closing it, so the connection must already be open.
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function ReturnQueryString(ByVal FR5TableName As String, ByVal strTableTag As String, ByVal strFR5Tag As String, ByVal strFR6Tag As String, Optional ByVal FR5TagTableFieldName As String = "") As String
        Dim strAllQueryString As String = ""
        Dim strName As String = ""
        Dim strFR6Name As String = ""
        Dim strFR5Field As String = ""

        ' Each case sets the second-database table and alias, the two name expressions compared in
        ' the second join, and the ID column. A table name that matches no case leaves these
        ' pieces empty.
        Select Case FR5TableName
            Case "VoucherMaster"
                strAllQueryString = "VoucherMaster AS " & strFR6Tag
                ' An 'Opening' voucher is renamed to 'Opening Balance' before the comparison, so
                ' it matches the name used in the second database.
                strName = "(CASE WHEN " & strFR5Tag & ".VoucherName = 'Opening' THEN 'Opening Balance' ELSE " & strFR5Tag & ".VoucherName END)"
                strFR6Name = strFR6Tag & ".VoucherName"
                strFR5Field = "VoucherID"
            Case "AccountMaster"
                strAllQueryString = "AccountMaster AS " & strFR6Tag
                strName = strFR5Tag & ".Name"
                strFR6Name = strFR6Tag & ".AccountName"
                strFR5Field = "AccountCode"
            Case "CostCentre"
                strAllQueryString = "CostCenterMaster AS " & strFR6Tag
                strName = strFR5Tag & ".CostCentreName"
                strFR6Name = strFR6Tag & ".CostCenterName"
                strFR5Field = "CentreID"
            Case "TaxMaster"
                strAllQueryString = "TaxMaster AS " & strFR6Tag
                strName = strFR5Tag & ".TaxName"
                strFR6Name = strFR6Tag & ".TaxName"
                strFR5Field = "TaxID"
            Case "Entity"
                ' FR5TagTableFieldName is checked here, before it takes its default below. Passing
                ' "SalesPersonID" joins SalesPersonMaster by name; any other value joins
                ' CustomerMaster by CardID.
                strAllQueryString = IIf(FR5TagTableFieldName = "SalesPersonID", "SalesPersonMaster", "CustomerMaster") & " AS " & strFR6Tag
                strName = strFR5Tag & IIf(FR5TagTableFieldName = "SalesPersonID", ".Name", ".CardID")
                strFR6Name = strFR6Tag & IIf(FR5TagTableFieldName = "SalesPersonID", ".SalesPersonName", ".CardID")
                strFR5Field = "EntityCode"
            Case "ModeOfPayment"
                strAllQueryString = "ModeOfPayment AS " & strFR6Tag
                strName = strFR5Tag & ".ModeOfPaymentName"
                strFR6Name = strFR6Tag & ".MOPName"
                strFR5Field = "ModeOfPaymentID"
            Case "sysPrinterMaster"
                strAllQueryString = "OPOSMaster AS " & strFR6Tag
                strName = strFR5Tag & ".PrinterName"
                strFR6Name = strFR6Tag & ".OPOSName"
                strFR5Field = "PrinterID"
            Case "RestCancellationReason"
                strAllQueryString = "CancellationReasonMaster AS " & strFR6Tag
                strName = strFR5Tag & ".CancellationReasonDescription"
                strFR6Name = strFR6Tag & ".CancellationReasonName"
                strFR5Field = "CancellationReasonID"
            Case "WarehouseMaster"
                strAllQueryString = "WarehouseMaster AS " & strFR6Tag
                strName = strFR5Tag & ".WarehouseName"
                strFR6Name = strFR6Tag & ".WarehouseName"
                strFR5Field = "WarehouseID"
            Case "WarehouseLocation"
                ' The first join reads WarehouseMaster. The second join then matches its warehouse
                ' name against LocationMaster.LocationName.
                FR5TableName = "WarehouseMaster"
                strAllQueryString = "LocationMaster AS " & strFR6Tag
                strName = strFR5Tag & ".WarehouseName"
                strFR6Name = strFR6Tag & ".LocationName"
                strFR5Field = "WarehouseID"
        End Select

        ' When the caller gives no source column, the lookup's own ID column name is used on both
        ' sides of the first join.
        If FR5TagTableFieldName = "" Then FR5TagTableFieldName = strFR5Field

        ' For example, "TaxMaster" with tags T, A and B gives " LEFT JOIN TaxMaster AS A ON
        ' T.TaxID = A.TaxID LEFT JOIN <m_FR6Data>..TaxMaster AS B ON A.TaxName = B.TaxName ".
        Return " LEFT JOIN " & FR5TableName & " AS " & strFR5Tag & " ON " & strTableTag & "." & FR5TagTableFieldName & " = " & strFR5Tag & "." & strFR5Field & " LEFT JOIN " & m_FR6Data & ".." & strAllQueryString & " ON " & strName & " = " & strFR6Name & " "
    End Function

    Private Sub EnableDisableLog(ByVal bEnable As Boolean)
        Dim sSQLCommand As String = ""
        Dim objDataSet As New DataSet
        Dim nCounter As Integer = 0

        ' This selects only triggers whose name contains "log" and which are in the opposite
        ' state. Enabling picks disabled ones (is_disabled = 1), and disabling picks enabled ones.
        sSQLCommand = "SELECT TR.Name AS TriggerName, TA.Name AS TableName FROM sys.triggers AS TR INNER JOIN sys.tables AS TA ON TR.parent_id = TA.object_id WHERE TR.Name LIKE '%log%' AND TR.is_disabled = " & IIf(bEnable, " 1 ", " 0 ").ToString
        objDataSet = clsDataAccess.ExecuteDataSet(sSQLCommand, FR6Conn)

        sSQLCommand = ""
        nCounter = 0

        While nCounter < objDataSet.Tables(0).Rows.Count
            ' All statements are joined with semicolons into one batch, so the database is called
            ' only once.
            sSQLCommand = sSQLCommand & IIf(bEnable, " ENABLE ", " DISABLE ").ToString & " TRIGGER " & QuoteName(objDataSet.Tables(0).Rows(nCounter)("TriggerName").ToString) & " ON " & QuoteName(objDataSet.Tables(0).Rows(nCounter)("TableName").ToString) & ";"
            nCounter = nCounter + 1
        End While

        ' The batch runs only when at least one trigger matched; with no matches nothing is sent.
        If sSQLCommand.Length > 0 Then clsDataAccess.ExecuteNonQuery(sSQLCommand, FR6Conn)
    End Sub

    Private Shared Function QuoteName(ByVal sName As String) As String
        ' Doubling every closing bracket keeps a name inside its brackets, so "a]b" becomes
        ' "[a]]b]".
        Return "[" & sName.Replace("]", "]]") & "]"
    End Function

    Private Sub TmtName_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmtName.Tick
        ' When the label's right edge passes the page's left edge, it jumps to the page width so
        ' that it scrolls in again from the right.
        If lblName.Right <= wc1.SelectedPage.Left Then lblName.Left = wc1.SelectedPage.Width
        lblName.Left = lblName.Left - 5
    End Sub

    Private Sub wc1_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles wc1.Move

    End Sub

    Private Sub wc1_PaddingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wc1.PaddingChanged

    End Sub

    Public Class clsDataAccess
        Public Shared Function ExecuteDataSet(ByVal SQLCommand As String, ByVal SQLConnection As SqlClient.SqlConnection)

            Dim objDataAdapter As New SqlClient.SqlDataAdapter
            Dim objSQLCommand As New SqlClient.SqlCommand(SQLCommand, SQLConnection)
            objSQLCommand.CommandType = CommandType.Text
            ' A CommandTimeout of 0 lets the command run without a time limit.
            objSQLCommand.CommandTimeout = 0
            ' ExecuteNonQuery needs an open connection. The same command text then runs again
            ' through Fill below.
            objSQLCommand.ExecuteNonQuery()

            objDataAdapter.SelectCommand = objSQLCommand

            Dim objDataSet As New DataSet
            objDataAdapter.Fill(objDataSet)
            objDataAdapter.Dispose()

            Return objDataSet

        End Function

        Public Shared Function ExecuteDataReader(ByVal SQLCommand As String, ByVal SQLConnection As SqlClient.SqlConnection)

            Dim objSQLCommand As New SqlClient.SqlCommand
            objSQLCommand.CommandText = SQLCommand
            objSQLCommand.CommandTimeout = 0
            objSQLCommand.Connection = SQLConnection

            ' The caller owns the returned reader and must close it before running other commands
            ' on this connection.
            Return objSQLCommand.ExecuteReader()

        End Function

        Public Shared Function ExecuteNonQuery(ByVal SQLCommand As String, ByVal SQLConnection As SqlClient.SqlConnection)
            Dim objSQLCommand As New SqlClient.SqlCommand(SQLCommand, SQLConnection)
            objSQLCommand.CommandTimeout = 0

            Dim nAffectedRows As Long
            ' The count of rows affected comes back as the function's untyped return value.
            nAffectedRows = objSQLCommand.ExecuteNonQuery()
            objSQLCommand = Nothing

            Return nAffectedRows
        End Function

        Public Shared Sub DelTableData(ByVal DelCommand As String)
            ' No CommandTimeout is set, so this uses the SqlCommand default of 30 seconds, unlike
            ' the helpers above.
            Dim objSQLCommand As New SqlClient.SqlCommand(DelCommand, FR6Conn)
            objSQLCommand.ExecuteNonQuery()
        End Sub

        Public Shared Sub InsTableData(ByVal InsCommand As String)
            Dim objSQLCommand As New SqlClient.SqlCommand(InsCommand, FR6Conn)
            objSQLCommand.ExecuteNonQuery()
        End Sub

        Public Shared Function FormatNo(ByVal m_Number As Integer)

            Dim sDocNo As String = ""
            ' Trim removes the leading sign space that Str adds, so the case is the digit count
            ' minus one. For example, 42 gives "42", case 1, and the result "00042". A value with
            ' more than five characters matches no case and returns "".
            Select Case Len(Trim(Str(m_Number))) - 1
                Case 0
                    sDocNo = "0000" & Trim(Str(m_Number))
                Case 1
                    sDocNo = "000" & Trim(Str(m_Number))
                Case 2
                    sDocNo = "00" & Trim(Str(m_Number))
                Case 3
                    sDocNo = "0" & Trim(Str(m_Number))
                Case 4
                    sDocNo = Trim(Str(m_Number))
            End Select

            Return sDocNo

        End Function

    End Class

    Public Enum Base
        Ten = 10
        TwentySix = 26
        ThirtySix = 36
    End Enum

    Public Enum NoOfChar
        OneDigit = 1
        TwoDigit = 2
        ThreeDigit = 3
        FourDigit = 4
        FiveDigit = 5
        SixDigit = 6
        SevenDigit = 7
        EightDigit = 8
        NineDigit = 9
        TenDigit = 10
    End Enum

    Public Enum pictureLabel
        Min
    End Enum

    Public Delegate Sub UpdateTextHandler(ByVal s As Object)

End Class

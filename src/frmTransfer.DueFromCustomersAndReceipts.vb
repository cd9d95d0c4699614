' Moves customer dues and receipts from the FR5 database into FR6 TransactionMaster,
' TransactionChild and RefMaster rows as generated migration vouchers.
' TransferDueFromCustomerTransaction turns grouped received amounts into one balanced two-row
' voucher per group, then calls TransferReceipt, ShrinkDB and EnableDisableLog(True).
' TransferReceipt writes all outstanding memo balances under a single serial: one header, one
' child row per entity, one closing balancing row and one RefMaster row per memo. Both methods
' share form-level state (FR5Conn, FR6Conn, ds, ProcRow, ProcCount, I, fgFR6T2, blnError) and must
' resync the AutoNumber serial counter before calling GenerateSerialNumber.
Imports System.Data.SqlClient
Imports System.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports DataTransfer.clsMain
Imports System.Text.RegularExpressions
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Variables "
#End Region

#Region "Transfer Due From Customer"
    ''' <summary>
    ''' Returns blnError, which is True only when no header insert failed outside the duplicate-key
    ''' retry. Failures in child inserts are logged and skipped without changing the result.
    ''' </summary>
    Private Function TransferDueFromCustomerTransaction() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ' Resets the progress counters and datasets shared with the other transfer routines,
            ' so nothing from an earlier run remains in ds(0) or ds(1).
            gblImageId = 0
            ProcRow = 1
            ProcCount = 0
            ProcRow = 2
            ProcCount = 0
            ProcRow = 3
            ProcCount = 0
            ds(0) = Nothing
            ds(1) = Nothing
            ' The early return leaves the function before TransferReceipt, ShrinkDB and
            ' EnableDisableLog run.
            If isCheckAccountAtPartialMigration = True Then
                Return True
            End If
            Dim rCount As Double = 0
            Dim VoucherNo As String = 1
            Dim AccountName As String = ""
            Dim AccountID As String = 0
            Dim ContraAcc As String = 2
            Dim CcID As String = 1
            Dim ProcCountTemp As Integer = 0
            Dim TotalAmountTemp As Double = 0.0
            Dim IsError As Integer = 0
            Dim intcnt As Integer = 0
            Dim SerialNumber As Double = 0.0
            ' Only positive receipts of company '0001' with TempID -1 and a real payment mode are
            ' read. Rows are summed per date, payment mode and sale-order flag. For example,
            ' receipts of 100 and 50 on one day by one mode become one row with Amount 150.
            ' Because ModeOfPaymentID is grouped but not selected, two modes sharing an
            ' AccountCode still produce separate rows.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT D.ReceivedDate, " & _
                "ISNULL(D.IsSaleOrder, 0) AS IsSaleOrder, SUM(isNull(D.ReceivedAmount,0)) AS Amount, M.AccountCode FROM DueFromCustomers AS D INNER JOIN ModeOfPayment AS M" & _
                " ON M.ModeOfPaymentID = D.ModeOfPaymentID WHERE D.CompanyCode='0001' AND D.ReceivedAmount > 0 AND D.TempID = -1 AND D.ModeOfPaymentID <> 0" & _
                " GROUP BY D.ReceivedDate, D.ModeOfPaymentID, ISNULL(D.IsSaleOrder, 0), M.AccountCode" & _
                " ORDER BY D.ReceivedDate, ISNULL(D.IsSaleOrder, 0), M.AccountCode", FR5Conn)
            Dim strSQL As String = ""
            ' Sets the AutoNumber LastNumber for TransactionMaster.SerialNumber from the value
            ' CheckFr6Data reads in FR6. GenerateSerialNumber then continues from the data
            ' actually present instead of from a stale counter.
            strSQL = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
            For Each dr As DataRow In ds(0).Tables(0).Rows
                ' Maps the account by name: the FR5 AccountCode gives an FR5 AccountMaster name,
                ' and that name is looked up in FR6. When either lookup finds nothing (FR6 answers
                ' -1), AccountID stays at 1.
                AccountID = 1
                FR6Conn.Close()
                FR5Conn.Close()
                If ReturnFieldNameFromFR5(dr.Item("AccountCode"), "AccountMaster", "AccountCode").Rows.Count > 0 Then
                    AccountName = ReturnFieldNameFromFR5(dr.Item("AccountCode"), "AccountMaster", "AccountCode").Rows(0).Item("Name").ToString
                    AccountID = ReturnFieldIdFromFR6(AccountName, "AccountMaster", "AccountName", "AccountID")
                    If CDbl(AccountID) = -1 Then AccountID = 1
                End If
                ProcCountTemp = ProcCountTemp + 1
                TotalAmountTemp = TotalAmountTemp + (dr.Item("Amount"))
                FR5Conn.Close()
                FR6Conn.Close()
                Dim VoucherID As String = 3
                ' Both connections are reopened before the writes below, because the lookup
                ' helpers above run with them closed.
                FR5Conn.Open()
                FR6Conn.Open()
                ' VchIDYMD is derived from the received date by GetYMD in "Daily" mode and is part
                ' of the header written below.
                Dim strVoucherDate As String = GetYMD(CDate(dr.Item("ReceivedDate").ToString()), "Daily")
                strSQL = ""
                ' The mapped FR6 account is flagged for bill-wise detail before any rows are
                ' posted to it.
                strSQL = "Update AccountMaster Set BillWiseDetail=1 where Accountid=" & AccountID
                clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
                Try
                    ' SerialNumber holds the new serial number, not a balance. Each group row gets its
                    ' own serial.
                    SerialNumber = GenerateSerialNumber(FR6Conn, "TransactionMaster", "SerialNumber", 1, Nothing)
                    clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)values('" & SerialNumber & "','" & dr.Item("ReceivedDate").ToString() & "','" & strVoucherDate & "'," & VoucherNo & ", " & VoucherID & ",'System generated voucher during Migration.',1)")
                Catch ex As Exception
                    ' On a duplicate key the header is retried with the same SerialNumber, but
                    ' with RandomNumber() in place of the date-derived VchIDYMD. The retry is
                    ' logged, and IsError is not set.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)values('" & SerialNumber & "','" & dr.Item("ReceivedDate").ToString() & "','" & RandomNumber() & "'," & VoucherNo & ", " & VoucherID & ",'System generated voucher during Migration.',1)")
                        CreateLog("TransferDueFromCustomerTransaction -- " & " TransactionMaster Change to " & UserNumber)
                    Else
                        CreateLog("TransferDueFromCustomerTransaction -- " & " " & ex.Message)
                        ' Any other header failure sets IsError, which makes the final result False.
                        ' The child inserts below still run.
                        IsError = 1
                    End If
                End Try
                Try
                    ' Sale-order receipts post against contra account 9 and all others against 2.
                    ' ContraAcc keeps this value only for the current row.
                    If dr.Item("isSaleOrder") = 1 Then
                        ContraAcc = 9
                    Else
                        ContraAcc = 2
                    End If
                    ' The two rows mirror each other, so each voucher balances. For Amount 150,
                    ' the ToBy 43 row debits AccountID 150 with ContraAcc as contra, and the ToBy
                    ' 42 row credits ContraAcc 150 with AccountID as contra.
                    clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & SerialNumber & "'," & 43 & "," & "" & AccountID & "," & CcID & ", " & ContraAcc & "," & dr.Item("Amount") & "," & 0 & ",'')")
                    clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & SerialNumber & "'," & 42 & "," & "" & ContraAcc & "," & CcID & ", " & AccountID & "," & 0 & "," & dr.Item("Amount") & ",'')")
                    ' VoucherNo is written as VchNumber. It starts at 1 and advances only when both
                    ' child rows were inserted.
                    VoucherNo = VoucherNo + 1
                    ProcRow = 15
                    fgFR6T2(15, 1) = I
                Catch ex As Exception
                    CreateLog("TransferDueFromCustomerTransaction -- " & " " & ex.Message)
                End Try
            Next
            ds(0) = Nothing

            ' IsError is set only by a failed header insert, so it decides the value stored in
            ' blnError.
            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            CreateLog("TransferDueFromCustomerTransaction -- " & ex.Message)
            blnError = False
        End Try
        ' Runs after both a normal finish and a caught exception.
        TransferReceipt()
        ShrinkDB()
        EnableDisableLog(True)
        Return blnError
    End Function
    ''' <summary>
    ''' Declared without a return type, so it returns blnError as Object. It follows the same
    ''' connection and state reset pattern as TransferDueFromCustomerTransaction.
    ''' </summary>
    Private Function TransferReceipt()
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ProcRow = 1
            ProcCount = 0
            ProcRow = 2
            ProcCount = 0
            ProcRow = 3
            ProcCount = 0
            ds(0) = Nothing
            ds(1) = Nothing

            Dim SerialNumber As Double = 0.0
            Dim VoucherNo As String = 1
            Dim AccountName As String = ""
            Dim AccountID As String = 0
            Dim ContraAcc As String = 2
            Dim CcID As String = 1
            Dim ProcCountTemp As Integer = 0
            Dim TotalAmountTemp As Double = 0.0
            Dim IsError As Integer = 0
            Dim EntCode As Integer = 0
            Dim AmountTemp As Double = 0
            ' Each row is one memo of one entity, with Amount = due minus received. Memos that net
            ' to zero are dropped. For example, due 500 and received 200 gives 300, and due 100
            ' and received 150 gives -50. MemoDate falls back to the latest ReceivedDate when no
            ' memo date exists. Sorting by EntityCode keeps each entity's memos together, and the
            ' entity-change check below relies on that.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT isnull(MAX(D.MemoDate),MAX(D.ReceivedDate)) AS MemoDate, D.MemoID, " & _
                "SUM(ISNULL(D.DueAmount, 0) - ISNULL(D.ReceivedAmount, 0)) AS Amount, D.EntityCode, isnull(E.AccountCode,0) as AccountCode,isnull(E.CardID,0) as CardID, isnull(E.Name,CardID) as Name " & _
                "FROM DueFromCustomers AS D inner join  Entity E on E.EntityCode=D.EntityCode " & _
                "WHERE D.CompanyCode='0001' AND D.TempID = -1 AND ISNULL(D.IsSaleOrder, 0) = 0 " & _
                "GROUP BY D.MemoID, D.EntityCode,E.AccountCode,E.CardID,E.Name " & _
                "HAVING SUM(ISNULL(D.DueAmount, 0) - ISNULL(D.ReceivedAmount, 0)) <> 0 " & _
                "ORDER BY D.EntityCode", FR5Conn)
            Dim strSQL As String = ""
            strSQL = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
            ' A single serial is taken for the whole run, and every row below writes under
            ' SerialNumber.
            SerialNumber = GenerateSerialNumber(FR6Conn, "TransactionMaster", "SerialNumber", 1, Nothing)
            For Each dr As DataRow In ds(0).Tables(0).Rows
                ' The default here is 0, not 1, so a failed code lookup falls through to the
                ' lookup by entity name.
                AccountID = 0
                FR6Conn.Close()
                FR5Conn.Close()
                If ReturnFieldNameFromFR5(dr.Item("AccountCode"), "AccountMaster", "AccountCode").Rows.Count > 0 Then
                    AccountName = ReturnFieldNameFromFR5(dr.Item("AccountCode"), "AccountMaster", "AccountCode").Rows(0).Item("Name").ToString
                    AccountID = ReturnFieldIdFromFR6(AccountName, "AccountMaster", "AccountName", "AccountID")
                    If CDbl(AccountID) = -1 Then AccountID = 0
                End If
                If AccountID = 0 Then
                    AccountID = ReturnFieldIdFromFR6(dr.Item("Name"), "AccountMaster", "AccountName", "AccountID")
                End If
                If CDbl(AccountID) = -1 Then
                    AccountID = 0
                End If
                ' When the entity has no account code and no FR6 account matches its name, an
                ' account is created in group 8. A duplicate name is retried with CardID appended.
                ' The new id is then read back by the plain name, and AccountID falls back to 1 if
                ' that read finds nothing.
                If dr.Item("AccountCode") = 0 And CDbl(AccountID) = 0 Then
                    FR6Conn.Open()
                    Try
                        clsDataAccess.InsTableData("insert into accountmaster(accountname,groupid) values('" & dr.Item("Name").ToString().Replace("'", "''") & "',8)")
                    Catch ex As Exception
                        If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                            clsDataAccess.InsTableData("insert into accountmaster(accountname,groupid )values('" & dr.Item("Name").ToString().Replace("'", "''") & dr.Item("CardID").ToString().Replace("'", "''") & "',8)")
                            CreateLog("TransferReceipt -- " & " Account Change to " & UserNumber)
                        Else
                            CreateLog("TransferReceipt -- " & ex.Message)
                        End If
                    End Try
                    FR6Conn.Close()
                    AccountID = ReturnFieldIdFromFR6(dr.Item("Name"), "AccountMaster", "AccountName", "AccountID")
                    If CDbl(AccountID) = -1 Then AccountID = 1
                End If
                ProcCountTemp = ProcCountTemp + 1
                ' TotalAmountTemp accumulates the signed Amount of every memo and feeds the
                ' closing row written on the last iteration.
                TotalAmountTemp = TotalAmountTemp + (dr.Item("Amount"))
                FR5Conn.Close()
                FR6Conn.Close()
                Dim VoucherID As String = 5
                FR5Conn.Open()
                FR6Conn.Open()
                ' The date comes from the row's MemoDate. Only the first row's date reaches the
                ' header, because the header is written once.
                Dim strVoucherDate As String = GetYMD(CDate(dr.Item("MemoDate").ToString()), "Daily")
                strSQL = ""
                strSQL = "Update AccountMaster Set BillWiseDetail=1 where Accountid=" & AccountID
                clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
                Try
                    ' The header is inserted only for the first row, so VoucherDate is that row's
                    ' MemoDate. If that insert fails, later rows still write children and
                    ' references under SerialNumber.
                    If ProcCountTemp = 1 Then
                        clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)values('" & SerialNumber & "','" & dr.Item("MemoDate").ToString() & "','" & strVoucherDate & "'," & VoucherNo & ", " & VoucherID & ",'Pending Due from Customer. System generated voucher during Migration .',1)")
                    End If
                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)values('" & SerialNumber & "','" & dr.Item("MemoDate").ToString() & "','" & RandomNumber() & "'," & VoucherNo & ", " & VoucherID & ",'Pending Due from Customer. System generated voucher during Migration .',1)")
                        CreateLog("TransferReceipt -- " & " TransactionMaster Change to " & UserNumber)
                    Else
                        CreateLog("TransferReceipt -- " & " " & ex.Message)
                        IsError = 1
                    End If
                End Try
                Try
                    ' EntCode starts at 0, so the first row always starts a new entity. For each
                    ' new entity, the entity's whole outstanding total is queried again and posted
                    ' once to its account. For memos of 300 and -50, the total is 250 and gives
                    ' one debit of 250. A zero or negative total gives a credit of the absolute
                    ' value.
                    If EntCode <> dr.Item("EntityCode") Then
                        ds(1) = clsDataAccess.ExecuteDataSet("SELECT SUM(ISNULL(D.DueAmount, 0) - ISNULL(D.ReceivedAmount, 0)) AS Amount " & _
                                                             "FROM DueFromCustomers AS D inner join  Entity E on E.EntityCode=D.EntityCode " & _
                                                             "WHERE D.CompanyCode='0001' AND D.TempID = -1 AND ISNULL(D.IsSaleOrder, 0) = 0 AND E.EntityCode=" & dr.Item("EntityCode") & _
                                                             "HAVING SUM(ISNULL(D.DueAmount, 0) - ISNULL(D.ReceivedAmount, 0)) <> 0 ", FR5Conn)
                        If ds(1).Tables(0).Rows.Count > 0 Then
                            AmountTemp = ds(1).Tables(0).Rows(0).Item(0)
                        Else
                            AmountTemp = 0
                        End If
                        If AmountTemp > 0 Then
                            clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & SerialNumber & "'," & 43 & "," & "" & AccountID & "," & CcID & ", " & ContraAcc & "," & AmountTemp & "," & 0 & ",'')")
                            AmountTemp = 0
                        Else
                            clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & SerialNumber & "'," & 42 & "," & "" & AccountID & "," & CcID & ", " & ContraAcc & "," & 0 & "," & Math.Abs(AmountTemp) & ",'')")
                            AmountTemp = 0
                        End If

                    End If
                    EntCode = dr.Item("EntityCode")
                    ' On the last row a single ContraAcc row offsets the sum of all memos. For
                    ' entity totals 250 and -40, TotalAmountTemp is 210 and becomes a credit of
                    ' 210 on ContraAcc, with the last row's AccountID as contra. A negative sum
                    ' becomes a debit.
                    If ProcCountTemp = ds(0).Tables(0).Rows.Count Then

                        If TotalAmountTemp > 0 Then
                            clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & SerialNumber & "'," & 42 & "," & "" & ContraAcc & "," & CcID & ", " & AccountID & "," & 0 & "," & TotalAmountTemp & ",'')")
                        Else
                            clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & SerialNumber & "'," & 43 & "," & "" & ContraAcc & "," & CcID & ", " & AccountID & "," & Math.Abs(TotalAmountTemp) & "," & 0 & ",'')")
                        End If

                    End If
                    ' VoucherNo still advances per row, but only the first row's header uses it.
                    VoucherNo = VoucherNo + 1
                    ProcRow = 15
                    fgFR6T2(15, 1) = I
                Catch ex As Exception
                    CreateLog("TransferReceipt -- " & " " & ex.Message)
                End Try

                Try
                    If dr.Item("Amount") > 0 Then
                        clsDataAccess.InsTableData("insert into RefMaster(SerialNumber, AccountID, ToBy,RefType, RefName, RefDate, DebitAmount, CreditAmount)values('" & SerialNumber & "'," & AccountID & "," & 43 & ",46," & "'" & dr.Item("MemoID").ToString().Replace("'", "''") & "','" & dr.Item("MemoDate").ToString() & "'," & dr.Item("Amount") & "," & 0 & ")")
                    Else
                        clsDataAccess.InsTableData("insert into RefMaster(SerialNumber, AccountID, ToBy,RefType, RefName, RefDate, DebitAmount, CreditAmount)values('" & SerialNumber & "'," & AccountID & "," & 42 & ",46," & "'" & dr.Item("MemoID").ToString().Replace("'", "''") & "','" & dr.Item("MemoDate").ToString() & "'," & 0 & "," & Math.Abs(dr.Item("Amount")) & ")")
                    End If
                    I = I + 1
                Catch ex As Exception
                    CreateLog("TransferReceipt -- " & " " & ex.Message)

                End Try
            Next
            ds(0) = Nothing


            ' As in the first transfer, only a header failure that is not a duplicate key marks
            ' the run as failed.
            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            CreateLog("TransferReceipt -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
#End Region

End Class

Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports DevExpress.Utils
Imports DevExpress.XtraWizard
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


#Region "Variables"
#End Region

#Region "Tranfer Accounts Transaction Data"

    ''' <summary>
    ''' Copies vouchers in the global date range from TransactionMaster, TransactionChild and
    ''' RefChild read over FR5Conn into target tables through clsDataAccess.InsTableData, in three
    ''' passes: masters, then child lines, then references. Each pass loads one DataSet into ds(0)
    ''' and inserts it row by row. Every target serial is the source serial with ".0001" appended,
    ''' which is how child and reference rows line up with the masters written first. The counter
    ''' rno feeds grid cells fgFR6T(1..3, 1) and restarts at 1 for each pass. Only a master failure
    ''' sets Flag and makes the result False, while child and reference failures are only logged.
    ''' </summary>
    Private Function TransferAccountsTransactionWithoutLocations() As Boolean
        Dim ContraCode, AccountID, CostCentreCode, ChqNo As String
        Dim PreviousSerial As Double
        Dim intRefType As Integer
        Dim StrVoucherIDNo, VoucherID As String
        Dim rno As Integer
        Dim Flag As Integer
        Dim strSQL As String
        Dim intMasterFound As Integer
        Dim strVoucherYMD As String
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
            ' StrVoucherIDNo becomes the VchNumber of the first master inserted. PreviousSerial
            ' starts at 0, which differs from any serial ending in ".0001", so the first row of
            ' each later pass always triggers its delete in mode No.
            rno = 1
            StrVoucherIDNo = 1
            CostCentreCode = 1
            Flag = 0
            intRefType = 0
            PreviousSerial = 0
            rno = 1
            ' The CASE merges target-side VoucherIDs 3 and 4 into 5, while the NOT IN list drops
            ' source vouchers 3, 4, 10 and 11. No CompanyCode filter is applied, so rows of every
            ' company in the range are read.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT T.SerialNumber, Isnull(T.VoucherDate,'') as VoucherDate, T.VoucherNumber, (CASE WHEN V6.VoucherID = 3 OR V6.VoucherID = 4 THEN 5 ELSE V6.VoucherID END) AS VoucherID,IsNull(T.Narration,'') as Narration FROM TransactionMaster AS T " & ReturnQueryString("VoucherMaster", "T", "V", "V6", "") & " WHERE T.TempID = -1 and T.VoucherID not in (3,4,10,11) AND T.VoucherDate " & Module1.GblDateRange & " Order By T.SerialNumber", FR5Conn)
            For Each row As DataRow In ds(0).Tables(0).Rows
                ' Both connections are closed while the row's values are read and reopened before
                ' the insert, so each insert starts with both of them open.
                FR5Conn.Close()
                FR6Conn.Close()
                VoucherID = row("VoucherID")

                FR5Conn.Open()
                FR6Conn.Open()

                ' This call sits outside the inner Try, so a voucher date that CDate cannot
                ' convert ends the whole transfer through the outer Catch instead of skipping one
                ' row.
                strVoucherYMD = GetYMD(CDate(row("VoucherDate").ToString), "Daily")
                Try
                    ' The date is formatted as dd-MMM-yyyy with the invariant culture, so the
                    ' month abbreviation does not depend on the machine's locale. Source serial 12
                    ' is stored as "12.0001".
                    clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration)values('" & row("SerialNumber").ToString & ".0001','" & CDate(row("VoucherDate")).ToString("dd-MMM-yyyy", Globalization.CultureInfo.InvariantCulture) & "','" & strVoucherYMD & "'," & StrVoucherIDNo & ", " + VoucherID + ",'" & row("Narration").ToString.Replace("'", "''") & "')")
                    ' Only a successful first insert advances this counter. A master saved by the
                    ' retry uses the current value without advancing it, so the next master gets
                    ' the same VchNumber.
                    StrVoucherIDNo += 1
                    ProcRow = 1
                    fgFR6T(1, 1) = rno
                    rno = rno + 1
                Catch ex As Exception
                    ' Both tests must pass: the lowercased message must contain "unique", and the
                    ' original message must contain "duplicate key" with that exact case. The row
                    ' is then retried once with the same serial and RandomNumber() as VchIDYMD.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        Try
                            clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration)values('" & row("SerialNumber").ToString & ".0001','" & CDate(row("VoucherDate")).ToString("dd-MMM-yyyy", Globalization.CultureInfo.InvariantCulture) & "','" & RandomNumber() & "'," & StrVoucherIDNo & ", " + VoucherID + ",'" & row("Narration").ToString.Replace("'", "''") & "')")
                            CreateLog("TransferAccountsTransaction --  TransactionMaster Change to " + UserNumber)
                        Catch ex1 As Exception
                            CreateLog("TransferAccountsTransaction --  " + ex1.Message + "TransactionMaster Serial Number : " + row("SerialNumber").ToString)
                            Flag = 1
                        End Try
                    Else
                        CreateLog("TransferAccountsTransaction --  " + ex.Message + "TransactionMaster Serial Number : " + row("SerialNumber").ToString)
                        ' Flag marks the run as failed, but the loop goes on to the next master.
                        Flag = 1
                    End If
                End Try
            Next

            ds(0) = Nothing
            rno = 1
            strSQL = ""

            ' Account and contra codes with no target match become 1, and cost centres become 1,
            ' so the -1 tests below only catch a -1 taken from the joined tables themselves.
            strSQL = "SELECT TC.SerialNumber, TC.SerialNo, TC.ToBy, isNull(A6.AccountID,1) as AccountCode, IsNull(CC6.CostCenterID,1) as CostCentreCode, isNull(C6.AccountID,1) as ContraCode, TC.DebitAmount,TC.CreditAmount,IsNull(TC.ReconciliationDate,'') as ReconciliationDate " & _
                                         "FROM TransactionChild TC " & _
                                            "INNER JOIN TransactionMaster TM ON TM.SerialNumber=TC.MasterSno " & _
                                            ReturnQueryString("AccountMaster", "TC", "C", "C6", "ContraCode") & _
                                            ReturnQueryString("AccountMaster", "TC", "A", "A6", "") & _
                                            ReturnQueryString("CostCentre", "TC", "CC", "CC6", "CostCentreCode") & _
                                            " WHERE TC.TempID = -1 and TM.TempID<>1  and TM.VoucherID not in (3,4,10,11) AND TM.VoucherDate " & _
                                            Module1.GblDateRange & " ORDER BY TC.SerialNumber"
            ds(0) = clsDataAccess.ExecuteDataSet(strSQL, FR5Conn)

            For Each row As DataRow In ds(0).Tables(0).Rows
                FR5Conn.Close()
                FR6Conn.Close()
                ContraCode = row("ContraCode")
                AccountID = row("AccountCode")
                CostCentreCode = row("CostCentreCode")


                FR5Conn.Open()
                FR6Conn.Open()
                ' The codes are held as strings, so CDbl turns them into numbers for the
                ' comparison.
                If CDbl(AccountID) = -1 Or CDbl(ContraCode) = -1 Then
                    CreateLog("TransferAccountsTransaction -- Unable To Insert Data Into TransactionChild because AccountID or ContraID is not Specify where Serial Number : " & row("SerialNumber").ToString)
                Else
                    Try
                        ' In mode No, target children for a serial are deleted once, before that
                        ' serial's first insert, so a rerun replaces them. Rows are ordered by
                        ' serial, so for serials 12, 12, 13 the code deletes 12.0001, inserts
                        ' twice, then deletes 13.0001 and inserts.
                        If Module1.MigrationMode = Migration.No Then
                            If PreviousSerial <> CDbl(row("SerialNumber").ToString + ".0001") Then
                                clsDataAccess.InsTableData("Delete from TransactionChild where SerialNumber=" + row("SerialNumber").ToString + ".0001")
                            End If
                            PreviousSerial = CDbl(row("SerialNumber").ToString + ".0001")
                        End If
                        ' ToBy 1 becomes 43 and any other value becomes 42. The amounts are
                        ' converted with the invariant culture, so a decimal is always written
                        ' with a point.
                        clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & row("SerialNumber").ToString + ".0001" & "'," & IIf(row("ToBy") = 1, 43, 42) & "," & "" & AccountID & "," & CostCentreCode & ", " & ContraCode & "," & Convert.ToString(row("DebitAmount"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(row("CreditAmount"), Globalization.CultureInfo.InvariantCulture) & ",'" & CStr(row("ReconciliationDate")).Replace("'", "''") & "')")
                        StrVoucherIDNo += 1
                        ProcRow = 2
                        fgFR6T(2, 1) = rno
                        rno = rno + 1
                    Catch ex As Exception
                        CreateLog("TransferAccountsTransaction --  " + ex.Message + "TransactionChild Serial Number : " + row("SerialNumber").ToString)
                    End Try
                End If
            Next
            ' The reset makes the reference pass delete again before its first serial.
            PreviousSerial = 0
            ds(0) = Nothing
            rno = 1
            ChqNo = ""
            AccountID = 1
            intMasterFound = 1
            ' An unmatched account becomes 0 here, not 1. A 0 passes the -1 test below and is
            ' inserted.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT Rc.SerialNo, Rc.RefType, isNull(Rc.RefName,'') as RefName, IsNull(Rc.RefDate,'') as RefDate, Rc.MasterVNo, isNull(A6.AccountID,0) as AccountCode, Rc.ToBy, Rc.DrAmt, Rc.CrAmt" & _
                                                 " FROM RefChild RC" & _
                                                    " INNER JOIN TransactionMaster TM ON TM.SerialNumber=RC.MasterVno " & _
                                                    ReturnQueryString("AccountMaster", "RC", "A", "A6", "") & _
                                                 " WHERE Rc.TempID = -1 and TM.TempID<>1  and TM.VoucherID not in (3,4,10,11) AND TM.VoucherDate " & Module1.GblDateRange & _
                                                 " order by Rc.SerialNumber ", FR5Conn)
            For Each row As DataRow In ds(0).Tables(0).Rows
                FR5Conn.Close()
                FR6Conn.Close()
                AccountID = row("AccountCode")

                ' This lookup runs while both connections are closed. A master serial it does not
                ' find sets intMasterFound to 0, and the reference is then skipped without a log
                ' entry.
                If ReturnFieldNameFromFR5(row("MAsterVNo"), "TransactionMaster", "SerialNumber").Rows.Count > 0 Then
                    intMasterFound = 1
                Else
                    intMasterFound = 0
                End If

                FR5Conn.Open()
                FR6Conn.Open()

                ' RefType values 1 to 4 map to Advance, AgainstRef, NewRef and OnAccount, and any
                ' other value becomes 0.
                If row("RefType") = 1 Then
                    intRefType = RefType.Advance
                ElseIf row("RefType") = 2 Then
                    intRefType = RefType.AgainstRef
                ElseIf row("RefType") = 3 Then
                    intRefType = RefType.NewRef
                ElseIf row("RefType") = 4 Then
                    intRefType = RefType.OnAccount
                Else
                    intRefType = 0
                End If

                If CDbl(AccountID) = -1 Then
                    CreateLog("TransferAccountsTransaction -- Unable To Insert Data Into RefMaster because AccountID is not Specify where  Serial Number : " & row("SerialNo").ToString)
                Else
                    Try
                        If intMasterFound = 1 Then
                            If Module1.MigrationMode = Migration.No Then
                                ' This is the same once-per-serial delete as in the child pass,
                                ' keyed here on the master serial passed through CDbl and CStr.
                                If PreviousSerial <> CDbl(row("MAsterVNo").ToString + ".0001") Then
                                    clsDataAccess.InsTableData("Delete from RefMaster where SerialNumber=" + CStr(CDbl(row("MAsterVNo").ToString + ".0001")) + "")
                                End If
                                PreviousSerial = CDbl(row("MAsterVNo").ToString + ".0001")
                            End If
                            clsDataAccess.InsTableData("insert into RefMaster(SerialNumber, AccountID, ToBy,RefType, RefName, RefDate, DebitAmount, CreditAmount)values('" & row("MAsterVNo").ToString + ".0001" & "'," & AccountID & "," & IIf(row("ToBy") = 1, 43, 42) & "," & intRefType & "," & "'" & row("RefName").ToString.Replace("'", "''") & "','" & row("RefDate").ToString.Replace("'", "''") & "'," & row("DrAmt") & "," & row("CrAmt") & ")")
                        End If
                        ' These counters advance for every reference that passes the account test,
                        ' including those skipped for a missing master, so grid row 3 counts
                        ' processed references rather than inserted ones.
                        StrVoucherIDNo += 1
                        ProcRow = 3
                        fgFR6T(3, 1) = rno
                        rno = rno + 1
                    Catch ex As Exception
                        CreateLog("TransferAccountsTransaction --  " + ex.Message + "RefMaster Serial Number : " + row("SerialNo").ToString)
                    End Try
                End If
            Next
            ds(0) = Nothing

            ' Only master failures set Flag, so failed child or reference rows never change the
            ' result.
            If Flag = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            CreateLog("TransferAccountsTransaction -- " + ex.Message)
            blnError = False
        End Try
        ' ShrinkDB runs after a completed run and after a caught failure alike, and it runs before
        ' blnError is returned.
        ShrinkDB()
        Return (blnError)
    End Function

#End Region

End Class

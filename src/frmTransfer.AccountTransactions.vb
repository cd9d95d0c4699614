' Copies accounting vouchers for company '0001' within GblDateRange in three passes: transaction
' masters, then their child lines, then their reference entries. Rows are read through FR5Conn and
' written with clsDataAccess.InsTableData. Each written serial is the source serial plus a
' location suffix, so child and reference rows reuse their master's new serial, and the masters
' must go first. The passes share InsertSerialNo, which numbers the masters, and RowIndex, which
' feeds the progress cells in fgFR6T. The failure flag k decides the result, and only master
' failures set it.
Imports System.Data.SqlClient
Imports DevExpress.XtraWizard
Imports DevExpress.XtraEditors
Imports C1.Win.C1FlexGrid
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True when every voucher master row was inserted, directly or on the duplicate retry.
    ''' It returns False when a master insert or its retry failed, or an exception escaped.
    ''' Failed child or reference rows are only logged and never change the result.
    ''' </summary>
    Private Function TransferAccountsTransaction() As Boolean

        ' These Strings are filled from numeric columns; VB's implicit conversion lets
        ' InsertSerialNo be incremented and the IDs be compared with -1 further down.
        Dim ContraID, AccountID, CostCentreID, VoucherID, InsertSerialNo, VchIdYMD, RefType As String
        ' k stays 0 unless a master insert fails and is not recovered by its retry.
        Dim k, VchNumber, RowIndex, ReceiptType As Integer
        Dim strSQL As String
        Dim ds1 As DataSet
        Try


            ' Closing and then opening both connections leaves each one freshly open at the start,
            ' whatever state an earlier step left it in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            '--Transfer Transaction Master
            ProcRow = 1
            ProcCount = 0
            '--Transfer Transaction Child 
            ProcRow = 2
            ProcCount = 0
            '--Transfer Ref Master
            ProcRow = 3
            ProcCount = 0
            ' Outside migration mode, a False from CheckAccountsData sets the flag and returns
            ' True at once, which skips all three passes and the ShrinkDB call at the end.
            If MigrationMode = Migration.No Then
                If CheckAccountsData() = False Then
                    isCheckAccountAtPartialMigration = True
                    Return True
                End If
            End If

            ds1 = New DataSet
            ds(0) = Nothing
            ' RowIndex counts successful inserts for one pass and is reset before each loop;
            ' InsertSerialNo starting at 1 becomes the VchNumber of the first master inserted.
            RowIndex = 1
            InsertSerialNo = 1
            CostCentreID = 1
            k = 0
            ReceiptType = 0
            RowIndex = 1
            CheckFr6CountData()
            ' Only rows with TempID = -1 are taken, and voucher IDs 3, 4, 10 and 11 are excluded;
            ' a mapped voucher ID of 3 or 4 is written as 5. Ordering by SerialNumber makes
            ' VchNumber follow source serial order.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT T.SerialNumber, Isnull(T.VoucherDate,'') as VoucherDate, T.VoucherNumber, (CASE WHEN V6.VoucherID = 3 OR V6.VoucherID = 4 THEN 5 ELSE V6.VoucherID END) AS VoucherID,IsNull(T.Narration,'') as Narration " & _
                                     "FROM TransactionMaster AS T " & ReturnQueryString("VoucherMaster", "T", "V", "V6", "") & " WHERE T.TempID = -1 and T.VoucherID not in (3,4,10,11) AND T.CompanyCode='0001' AND T.VoucherDate " & GblDateRange & " Order By T.SerialNumber", FR5Conn)
            For Each dstTransMaster As DataRow In ds(0).Tables(0).Rows
                ' Both connections are closed and reopened around each row, so every insert runs
                ' on newly opened connections.
                FR5Conn.Close()
                FR6Conn.Close()
                VoucherID = dstTransMaster("VoucherID")
                FR5Conn.Open()
                FR6Conn.Open()

                ' A null VoucherDate was turned into '' by the query, and CDate("") throws here,
                ' outside the inner Try, so the outer handler ends the whole run.
                VchIdYMD = GetYMD(CDate(dstTransMaster("VoucherDate").ToString), "Daily")
                Try
                    ' Suffix example: serial 125 at location 7 becomes '125.0007', and at location
                    ' 12 it becomes '125.0012'. VchNumber takes the running InsertSerialNo, so
                    ' masters are numbered 1, 2, 3 in the order of their direct inserts.
                    clsDataAccess.InsTableData("insert into TransactionMaster" & _
                                               "(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,CreateLocationID,LocationID,ModifyLocationID)" & _
                                               "values('" & dstTransMaster("SerialNumber").ToString & IIf(CurrentLocationID < 10, ".000", ".00") & CurrentLocationID & "','" & dstTransMaster("VoucherDate").ToString & "'," & "'" & VchIdYMD & "'," & InsertSerialNo & ", " & VoucherID & ",'" & dstTransMaster("Narration").ToString.Replace("'", "''") & "', " & CurrentLocationID & ", " & CurrentLocationID & ", " & CurrentLocationID & ")")

                    InsertSerialNo = InsertSerialNo + 1
                    ProcRow = 1
                    ' Row 1 of fgFR6T holds the master count; rows 2 and 3 are updated the same
                    ' way by the child and reference passes.
                    fgFR6T(1, 1) = RowIndex
                    RowIndex = RowIndex + 1

                Catch ex As Exception
                    ' Only a unique-key clash is retried, with a random VchIDYMD. A failed retry is
                    ' logged and marks the run as failed, like any other master failure.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        Try
                            clsDataAccess.InsTableData("insert into TransactionMaster" & _
                                                       "(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,CreateLocationID,LocationID,ModifyLocationID)" & _
                                                       "values('" & dstTransMaster("SerialNumber").ToString & IIf(CurrentLocationID < 10, ".000", ".00") & CurrentLocationID & "','" & dstTransMaster("VoucherDate").ToString & "'," & "'" & RandomNumber() & "'," & InsertSerialNo & ", " & VoucherID & ",'" & dstTransMaster("Narration").ToString.Replace("'", "''") & "', " & CurrentLocationID & ", " & CurrentLocationID & ", " & CurrentLocationID & ")")

                            ' A successful retry is only logged and leaves k unchanged, so the run
                            ' still counts as successful.
                            CreateLog("TransferAccountsTransaction --  TransactionMaster Change to " & UserNumber)
                        Catch ex1 As Exception
                            CreateLog("TransferAccountsTransaction --  " & ex1.Message & "TransactionMaster Serial Number : " & dstTransMaster("SerialNumber").ToString)
                            ' A failed retry marks the run as failed, but the loop continues with
                            ' the next master.
                            k = 1
                        End Try
                    Else
                        CreateLog("TransferAccountsTransaction --  " & ex.Message & "TransactionMaster Serial Number : " & dstTransMaster("SerialNumber").ToString)
                        ' Any other master error also sets k, and the loop keeps going.
                        k = 1
                    End If
                End Try


            Next

            ds(0) = Nothing
            RowIndex = 1
            strSQL = ""
            ' Children are taken only under masters that pass the same filters as the master pass.
            ' An unmapped account, contra or cost centre falls back to ID 1 through IsNull, so it
            ' is not skipped.
            strSQL = "SELECT TC.SerialNumber, TC.SerialNo, TC.ToBy, isNull(A6.AccountID,1) as AccountCode, IsNull(CC6.CostCenterID,1) as CostCentreCode, isNull(C6.AccountID,1) as ContraCode, TC.DebitAmount,TC.CreditAmount,IsNull(TC.ReconciliationDate,'') as ReconciliationDate " & _
                            "FROM TransactionChild TC INNER JOIN TransactionMaster TM ON TM.SerialNumber=TC.MasterSno " & _
                            ReturnQueryString("AccountMaster", "TC", "C", "C6", "ContraCode") & ReturnQueryString("AccountMaster", "TC", "A", "A6", "") & ReturnQueryString("CostCentre", "TC", "CC", "CC6", "CostCentreCode") & _
                            " WHERE TM.CompanyCode='0001' AND  TC.TempID = -1 and TM.TempID<>1  and TM.VoucherID not in (3,4,10,11) AND TM.VoucherDate " & GblDateRange & " ORDER BY TC.SerialNumber"
            ds(0) = clsDataAccess.ExecuteDataSet(strSQL, FR5Conn)

            For Each dstTransChild As DataRow In ds(0).Tables(0).Rows
                FR5Conn.Close()
                FR6Conn.Close()
                ContraID = dstTransChild("ContraCode")
                AccountID = dstTransChild("AccountCode")
                CostCentreID = dstTransChild("CostCentreCode")
                FR5Conn.Open()
                FR6Conn.Open()
                ' The skip happens only when a mapped ID is itself -1; it is logged and does not
                ' affect the result.
                If AccountID = -1 Or ContraID = -1 Then
                    CreateLog("TransferAccountsTransaction -- Unable To Insert Data Into TransactionChild because AccountID or ContraID is not Specify where Serial Number : " & dstTransChild("SerialNumber").ToString)
                Else
                    Try
                        ' The same location suffix makes the child's serial match its master's new
                        ' serial. ToBy 1 is written as 43 and any other value as 42; both amounts
                        ' are written unquoted as numbers.
                        clsDataAccess.InsTableData("insert into TransactionChild" & _
                                                   "(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )" & _
                                                   "values('" & dstTransChild("SerialNumber").ToString & IIf(CurrentLocationID < 10, ".000", ".00") & CurrentLocationID & "'," & IIf(dstTransChild("ToBy") = 1, 43, 42) & "," & "" & AccountID & "," & CostCentreID & ", " & ContraID & "," & dstTransChild("DebitAmount") & "," & dstTransChild("CreditAmount") & ",'" & dstTransChild("ReconciliationDate") & "')")

                        ' InsertSerialNo keeps counting here, but the master pass is already
                        ' finished, so no VchNumber uses it.
                        InsertSerialNo = InsertSerialNo + 1
                        ProcRow = 2
                        fgFR6T(2, 1) = RowIndex
                        RowIndex = RowIndex + 1
                    Catch ex As Exception
                        ' A failed child insert is only logged and leaves k untouched.
                        CreateLog("TransferAccountsTransaction --  " & ex.Message & "TransactionChild Serial Number : " & dstTransChild("SerialNumber").ToString)
                    End Try
                End If

            Next

            ds(0) = Nothing
            RowIndex = 1
            RefType = ""
            AccountID = 1
            VchNumber = 1
            ' Here an unmapped account defaults to 0, not 1 as in the child query.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT Rc.SerialNo, Rc.RefType, isNull(Rc.RefName,'') as RefName, IsNull(Rc.RefDate,'') as RefDate, Rc.MasterVNo, isNull(A6.AccountID,0) as AccountCode, Rc.ToBy, Rc.DrAmt, Rc.CrAmt " & _
                                                 "FROM RefChild RC INNER JOIN TransactionMaster TM ON TM.SerialNumber=RC.MasterVno " & _
                                                 ReturnQueryString("AccountMaster", "RC", "A", "A6", "") & " WHERE " & _
                                                 "TM.CompanyCode='0001' AND Rc.TempID = -1 and TM.TempID<>1  and TM.VoucherID not in (3,4,10,11) AND " & _
                                                 "TM.VoucherDate " & GblDateRange & " order by Rc.SerialNumber ", FR5Conn)
            For Each dstRefChild As DataRow In ds(0).Tables(0).Rows
                FR5Conn.Close()
                FR6Conn.Close()
                AccountID = dstRefChild("AccountCode")
                ' VchNumber is reused as a flag. It is 1 when the lookup on the row's MasterVNo
                ' returns any rows; otherwise it is 0 and the row is skipped below without a log
                ' entry.
                If ReturnFieldNameFromFR5(dstRefChild("MAsterVNo"), "TransactionMaster", "SerialNumber").Rows.Count > 0 Then
                    VchNumber = 1
                Else
                    VchNumber = 0
                End If
                FR5Conn.Open()
                FR6Conn.Open()
                ' Source RefType values 1 to 4 map to the Module1.RefType members, and any other
                ' value is written as 0.
                If dstRefChild("RefType") = 1 Then
                    ReceiptType = Module1.RefType.Advance
                ElseIf dstRefChild("RefType") = 2 Then
                    ReceiptType = Module1.RefType.AgainstRef
                ElseIf dstRefChild("RefType") = 3 Then
                    ReceiptType = Module1.RefType.NewRef
                ElseIf dstRefChild("RefType") = 4 Then
                    ReceiptType = Module1.RefType.OnAccount
                Else
                    ReceiptType = 0
                End If
                ' Because of the IsNull default of 0, an unmapped account does not reach this
                ' branch and is inserted with AccountID 0.
                If AccountID = -1 Then
                    CreateLog("TransferAccountsTransaction -- Unable To Insert Data Into RefMaster because AccountID is not Specify where  Serial Number : " & dstRefChild("SerialNo").ToString)
                Else
                    Try
                        If VchNumber = 1 Then
                            ' The serial is built from MasterVNo with the location suffix, which
                            ' ties the reference row to its master's new serial.
                            clsDataAccess.InsTableData("insert into RefMaster" & _
                                                       "(SerialNumber, AccountID, ToBy,RefType, RefName, RefDate, DebitAmount, CreditAmount)" & _
                                                       "values('" & dstRefChild("MAsterVNo").ToString & IIf(CurrentLocationID < 10, ".000", ".00") & CurrentLocationID & "'," & AccountID & "," & IIf(dstRefChild("ToBy") = 1, 43, 42) & "," & ReceiptType & "," & "'" & dstRefChild("RefName").ToString.Replace("'", "''") & "','" & dstRefChild("RefDate").ToString & "'," & dstRefChild("DrAmt") & "," & dstRefChild("CrAmt") & ")")

                            InsertSerialNo = InsertSerialNo + 1
                            ProcRow = 3
                            fgFR6T(3, 1) = RowIndex
                            RowIndex = RowIndex + 1
                        End If

                    Catch ex As Exception
                        ' A failed reference insert is only logged and does not change the result.
                        CreateLog("TransferAccountsTransaction --  " & ex.Message & "RefMaster Serial Number : " & dstRefChild("SerialNo").ToString)
                    End Try
                End If

            Next

            ds(0) = Nothing
            ' Despite its name, blnError = True means success: no master was lost.
            If k = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            ' Any exception that escapes, such as a failed query or an empty voucher date, makes
            ' the result False; ShrinkDB still runs afterwards.
            CreateLog("TransferAccountsTransaction -- " & ex.Message)
            blnError = False
        End Try
        ' ShrinkDB runs after a finished or caught run, but not after the early return in the
        ' partial-migration check.
        ShrinkDB()
        Return blnError

    End Function
#Region "Private Variables"
#End Region

End Class

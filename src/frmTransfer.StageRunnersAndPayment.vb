' Part of the frmTransfer form: a set of stage runners, plus one payment migration, that move data
' from the FR5 connection into the FR6 database and report progress through form fields. Each
' runner calls a fixed list of Transfer functions in order, and each function returns a Boolean.
' After each call the runner sets gblImageId to 1 on success, or to 2 with isEroor on failure, and
' pauses for two seconds. At the end the runner clears ProcRow and ProcCount, raises ShowNext and
' AutoThread, and drops threadTransfer. TransferPayment folds adjusted credit notes into one
' voucher. The last transaction runner resyncs the AutoNumber counters and shrinks the FR6
' database.
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraEditors
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Threading
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Declaration "

#End Region

#Region " Transaction Creator "

    ''' <summary>
    ''' Builds a single TransactionMaster header and one debit/credit pair of TransactionChild lines
    ''' from every grouped 'Adjusted' credit note of company '0001'. The Boolean it returns comes
    ''' from blnError, where True means success.
    ''' </summary>
    Private Function TransferPayment()
        Try
            ' Closing before opening lets Open succeed whether or not the connection was left open
            ' by an earlier stage.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ' Resets the progress display. ProcRow steps through 1, 2 and 3 with ProcCount zeroed
            ' each time, and ends on row 3.
            gblImageId = 0
            ProcRow = 1
            ProcCount = 0
            ProcRow = 2

            ProcCount = 0
            ProcRow = 3
            ProcCount = 0

            ds(0) = Nothing

            ' These fixed values are spliced straight into the INSERT text below. Account,
            ' CostCenter and Contra never change during the run.
            Dim PaymentSerialNo As Double = 0
            Dim VchNumber As String = 1
            Dim Account As String = 51
            Dim CostCenter As String = 1
            Dim Contra As String = 1
            Dim Row As Integer = 0
            Dim CashAmount As Double = 0
            Dim ErrCount As Integer = 0
            Dim Row1 As Integer = 1


            ' Groups the credit notes by MemoID, Remarks, MemoDate, UserID and Type and sums
            ' Amount, so each group becomes one loop pass. Nulls are replaced by '' or by UserID 1
            ' before they reach the string concatenation.
            ds(0) = clsDataAccess.ExecuteDataSet("Select Type,isnull(MemoID,'') as MemoID,sum(amount) as Amount,isnull(Remarks,'') as Remarks,isnull(MemoDate,'') as MemoDate,isnull(UserID,1) as UserID from CreditNote where CompanyCode='0001' AND remarks='Adjusted' group by MemoID,Remarks,MemoDate,UserID,Type", FR5Conn)
            ' Writes the AutoNumber counter for TransactionMaster.SerialNumber before the serial
            ' is generated on the next line. Swapping the two lines would generate the serial from
            ' the old counter.
            clsDataAccess.ExecuteDataSet("Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'", FR6Conn)
            ' One serial number is taken for the whole run, so the header and both child lines
            ' share PaymentSerialNo.
            PaymentSerialNo = GenerateSerialNumber(FR6Conn, "TransactionMaster", "SerialNumber", 1, Nothing)
            For Each mRow As DataRow In ds(0).Tables(0).Rows
                ' Row is 1-based and is compared with the row count further down. CashAmount adds
                ' absolute values, so amounts -100 and 40 total 140.
                Row += 1
                CashAmount += Math.Abs(mRow!Amount)
                ' The connections are closed and reopened on every pass, so each row starts with
                ' freshly opened connections.
                FR5Conn.Close()
                FR6Conn.Close()
                Dim VoucherId As String = 6
                FR5Conn.Open()
                FR6Conn.Open()
                Dim VchIDYMD As String = GetYMD(CDate(mRow("MemoDate").ToString), "Daily")
                Try
                    ' Only the first grouped row creates the header. Later rows only add to
                    ' CashAmount.
                    Select Case Row
                        Case 1
                            clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)values('" & PaymentSerialNo & "','" & mRow!MemoDate.ToString & "','" & VchIDYMD & "'," & VchNumber & ", " & VoucherId & ",'System generated voucher during Migration.',1)")
                    End Select
                Catch ex As Exception
                    ' If the header insert hits a unique/duplicate-key error, it is retried with
                    ' RandomNumber() in place of VchIDYMD. The retry uses the row's Remarks as the
                    ' narration, with quotes doubled so they survive the SQL literal.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)values('" & PaymentSerialNo & "','" & mRow!MemoDate.ToString & "','" & RandomNumber() & "'," & VchNumber & ", " & VoucherId & ",'" & mRow!Remarks.ToString.Replace("'", "''") & "',1)")
                        CreateLog("TransferPayment --  TransactionMaster Change to " & UserNumber)
                    Else
                        ' Any other header failure is logged and sets ErrCount, which makes the
                        ' method return False.
                        CreateLog("TransferPayment --  " & ex.Message)
                        ErrCount = 1
                    End If
                End Try


                ' This Try is separate from the header one, so a header failure still lets the
                ' child lines be attempted.
                Try
                    Select Case Row
                        ' The child lines are written only on the last row, once CashAmount holds
                        ' the full total. With three rows of 10, -20 and 5, Row 3 writes a debit
                        ' of 35 and a credit of 35, so the voucher balances.
                        Case ds(0).Tables(0).Rows.Count
                            '***DebitBy For (Payment)
                            clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & PaymentSerialNo & "'," & 43 & "," & Account & "," & Contra & ", " & CostCenter & "," & CashAmount & "," & 0 & ",'')")
                            clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )values('" & PaymentSerialNo & "'," & 42 & "," & CostCenter & "," & Contra & ", " & Account & "," & 0 & "," & CashAmount & ",'')")
                    End Select
                    ' VchNumber goes up on every row but is only used in the row-1 header insert.
                    ' Row1 writes the 1-based count of processed rows into cell (15,1) of fgFR6T2.
                    VchNumber = VchNumber + 1
                    ProcRow = 15
                    fgFR6T2(15, 1) = Row1
                    Row1 = Row1 + 1
                Catch ex As Exception
                    ' A child-line failure is logged only. It does not touch ErrCount, so the
                    ' result can still be True.
                    CreateLog("TransferPayment --  " & ex.Message)
                End Try
            Next
            ds(0) = Nothing
            ' blnError is True only when no header error outside the duplicate-key retry occurred.
            If ErrCount = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            ' A failure outside the per-row blocks, such as the initial query or serial
            ' generation, makes the method return False.
            CreateLog("TransferPayment -- " & ex.Message)
            blnError = False
        End Try
        ' ShrinkDB runs whether the migration succeeded or failed, before the result is returned.
        ShrinkDB()
        Return blnError
    End Function

#End Region

#Region " Transfer_MasterSet1  "

    ''' <summary>
    ''' Runs the first group of master transfers in the fixed order below. A failure does not stop
    ''' the sequence; it only marks that step with image 2.
    ''' </summary>
    Public Sub Transfer_MasterSet1()
        Dim rValue As Boolean
        ' isEroor is only ever set to True in these runners, so one failed step leaves it set for
        ' the rest of the run.
        rValue = TransferCompanyMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        ' The two-second pause follows every step, whatever its outcome.
        Sleep(2000)

        rValue = TransferRateTypeMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferCRMSchemeMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferTaxTypeMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferSizeMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferCostCenterMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferCardTypeMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferCountryMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferCityMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferGroupMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferWarehouseMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)
        ' Finishing state: progress counters are cleared, and ShowNext and AutoThread are raised.
        Me.ProcRow = 0
        Me.ProcCount = 0
        Me.ShowNext = True
        Me.AutoThread = True
        ' The Try keeps cleanup from throwing if threadTransfer is Nothing or cannot be aborted.
        ' In every case the field ends as Nothing.
        Try
            Me.threadTransfer.Abort()
            Me.threadTransfer = Nothing
        Catch ex As Exception
            Me.threadTransfer = Nothing
        End Try

    End Sub
#End Region

#Region " Transfer_MasterSet2  "

    ''' <summary>
    ''' Second group of master transfers. It uses the same step pattern and the same finishing
    ''' cleanup as Transfer_MasterSet1.
    ''' </summary>
    Public Sub Transfer_MasterSet2()
        Dim rValue As Boolean
        rValue = TransferAccountMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        ' The mode-of-payment master runs before its child table, and the tax master before the
        ' tax child, in the order written here.
        rValue = TransferModeOfPaymentMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferModeOfPaymentChildMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferCustomerMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferBrandMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferMatrixMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferDepartmentMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferProductGroupMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferTaxMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferTaxChildMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferSubGroupMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferUnitMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferMatrixListMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        ' Same finishing state as the other runners. The Abort call is guarded so a missing thread
        ' still ends with the field cleared.
        Me.ProcRow = 0
        Me.ProcCount = 0
        Me.ShowNext = True
        Me.AutoThread = True
        Try
            Me.threadTransfer.Abort()
            Me.threadTransfer = Nothing
        Catch ex As Exception
            Me.threadTransfer = Nothing
        End Try


    End Sub
#End Region

#Region " Transfer_MasterSet3 "

    ''' <summary>
    ''' Third group of master transfers. Products come first, then users, reasons, questions,
    ''' layouts, modifiers, menu and recipes, each paced by a two-second pause.
    ''' </summary>
    Public Sub Transfer_MasterSet3()
        Dim rValue As Boolean
        rValue = TransferProductMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        ' The product child transfer is placed directly after the product master. Each parent in
        ' this list is followed by its child in the same way.
        rValue = TransferProductChildMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferUserMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferCancellationReasonMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferForcedQuestionMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)


        rValue = TransferForcedQuestionChildMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferLayoutMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferLayoutChildMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferRestModifierMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferRestMenuMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        rValue = TransferProductRecipeMaster()
        If rValue = True Then
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.gblImageId = 2
        End If
        Sleep(2000)

        Me.ProcRow = 0
        Me.ProcCount = 0
        Me.ShowNext = True
        Me.AutoThread = True
        Try
            Me.threadTransfer.Abort()
            threadTransfer = Nothing
        Catch ex As Exception
            threadTransfer = Nothing
        End Try


    End Sub
#End Region

#Region " Transafer_Transaction1  "

    ''' <summary>
    ''' Runs five transaction transfers. Each one then steps ProcRow across its own three progress
    ''' rows, with a two-second pause per row.
    ''' </summary>
    Public Sub Transfer_Transaction1()
        Dim rValue As Boolean

        rValue = TransferAccountsTransaction()
        ' The success and failure branches step through the same rows. They differ only in
        ' gblImageId and isEroor, so the display always advances through all 15 rows.
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 1
            Sleep(2000)

            Me.ProcRow = 2
            Sleep(2000)

            Me.ProcRow = 3
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 1
            Sleep(2000)

            Me.ProcRow = 2
            Sleep(2000)

            Me.ProcRow = 3
            Sleep(2000)
        End If

        ' Rows 4-6 belong to the purchase order transfer, 7-9 to purchase, 10-12 to purchase
        ' return and 13-15 to sale order. Counting every pause, the runner waits at least 30
        ' seconds.
        rValue = TransferPurchaseOrderTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 4
            Sleep(2000)

            Me.ProcRow = 5
            Sleep(2000)

            Me.ProcRow = 6
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 4
            Sleep(2000)

            Me.ProcRow = 5
            Sleep(2000)

            Me.ProcRow = 6
            Sleep(2000)
        End If

        rValue = TransferPurchaseTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 7
            Sleep(2000)

            Me.ProcRow = 8
            Sleep(2000)

            Me.ProcRow = 9
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 7
            Sleep(2000)

            Me.ProcRow = 8
            Sleep(2000)

            Me.ProcRow = 9
            Sleep(2000)
        End If


        rValue = TransferPurchaseReturnTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 10
            Sleep(2000)

            Me.ProcRow = 11
            Sleep(2000)

            Me.ProcRow = 12
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 10
            Sleep(2000)

            Me.ProcRow = 11
            Sleep(2000)

            Me.ProcRow = 12
            Sleep(2000)
        End If

        rValue = TransferSaleOrderTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 13
            Sleep(2000)

            Me.ProcRow = 14
            Sleep(2000)

            Me.ProcRow = 15
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 13
            Sleep(2000)

            Me.ProcRow = 14
            Sleep(2000)

            Me.ProcRow = 15
            Sleep(2000)
        End If

        ' Clears the progress state and aborts the worker thread, the same way as the master
        ' runners.
        Me.ProcRow = 0
        Me.ProcCount = 0
        Me.ShowNext = True
        Me.AutoThread = True
        Try
            Me.threadTransfer.Abort()
            threadTransfer = Nothing
        Catch ex As Exception
            threadTransfer = Nothing
        End Try


    End Sub
#End Region

#Region " Transfer_Transaction2 "
    ''' <summary>
    ''' Second transaction stage. It fills progress rows 1 to 15 in grid fgFR6T2, then resyncs the
    ''' counters and shrinks the database.
    ''' </summary>
    Public Sub Transfer_Transaction2()
        Dim rValue As Boolean
        ' Row 1 makes no transfer call. It reports SaleOrderSuccess and SaleOrderRowAffected,
        ' which nothing in this stage sets, so they must already hold values when it starts.
        If Me.SaleOrderSuccess = True Then
            Me.gblImageId = 1
            Me.ProcRow = 1
            Me.fgFR6T2(1, 1) = Me.SaleOrderRowAffected
            Sleep(2000)
        Else
            Me.gblImageId = 2
            Me.ProcRow = 1
            Me.fgFR6T2(1, 1) = Me.SaleOrderRowAffected
            Sleep(2000)

        End If


        ' The sale transfer covers rows 2 to 5, and the sale return transfer covers rows 6 to 9.
        rValue = TransferSaleTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 2
            Sleep(2000)
            Me.ProcRow = 3
            Sleep(2000)
            Me.ProcRow = 4
            Sleep(2000)
            Me.ProcRow = 5
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 2
            Sleep(2000)
            Me.ProcRow = 3
            Sleep(2000)
            Me.ProcRow = 4
            Sleep(2000)
            Me.ProcRow = 5
            Sleep(2000)
        End If

        rValue = TransferSaleReturnTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 6
            Sleep(2000)
            Me.ProcRow = 7
            Sleep(2000)
            Me.ProcRow = 8
            Sleep(2000)
            Me.ProcRow = 9
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 6
            Sleep(2000)
            Me.ProcRow = 7
            Sleep(2000)
            Me.ProcRow = 8
            Sleep(2000)
            Me.ProcRow = 9
            Sleep(2000)
        End If

        ' The row spans get shorter here: physical stock takes rows 10-11, production consumption
        ' row 12, stock transfer 13-14 and credit note 15.
        rValue = TransferPhysicalStockTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 10
            Sleep(2000)
            Me.ProcRow = 11
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 10
            Sleep(2000)
            Me.ProcRow = 11
            Sleep(2000)
        End If

        ' For this step and the credit note step, one pause after the If replaces the per-row
        ' pauses.
        rValue = TransferProdConsTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 12
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 12
        End If
        Sleep(2000)

        rValue = TransferStockTransferTransaction()
        If rValue = True Then
            Me.gblImageId = 1
            Me.ProcRow = 13
            Sleep(2000)
            Me.ProcRow = 14
            Sleep(2000)
        Else
            Me.isEroor = True
            Me.gblImageId = 2
            Me.ProcRow = 13
            Sleep(2000)
            Me.ProcRow = 14
            Sleep(2000)

        End If

        rValue = TransferCreditNoteTransaction()
        If rValue = True Then
            Me.ProcRow = 15
            Me.gblImageId = 1
        Else
            Me.isEroor = True
            Me.ProcRow = 15
            Me.gblImageId = 2
        End If
        Sleep(2000)

        ' These run only after every transfer. The AutoNumber counters then reflect the migrated
        ' rows, and the shrink runs after all inserts are done.
        UpdateAutoNumber()
        ShrinkDB()
        Me.ProcRow = 0
        Me.ProcCount = 0
        Me.ShowNext = True
        Me.AutoThread = True
        Try
            Me.threadTransfer.Abort()
            threadTransfer = Nothing
        Catch ex As Exception
            threadTransfer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets AutoNumber.LastNumber for fourteen table/field pairs to the value CheckFr6Data returns
    ''' for that pair. A pair with no matching AutoNumber row updates nothing and raises no error.
    ''' </summary>
    Private Sub UpdateAutoNumber()
        Try
            Dim AutoNumberUpdate As String = ""
            ' All updates share one Try. If one fails, it is logged and every pair after it is
            ' left unchanged.
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("PurchaseHeader", "SerialNumber") & " where TableName='PurchaseHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("PurchaseReturnHeader", "SerialNumber") & " where TableName='PurchaseReturnHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("SaleHeader", "SerialNumber") & " where TableName='SaleHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("SaleReturnHeader", "SerialNumber") & " where TableName='SaleReturnHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            ' OutBoxData, CustomerFeedback and CustomerPointRedeem use their own key fields, not
            ' SerialNumber. The FieldName in the WHERE clause must match the column passed to
            ' CheckFr6Data.
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("OutBoxData", "ID") & " where TableName='OutBoxData' and FieldName='ID'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("RestKOT", "SerialNumber") & " where TableName='RestKOT' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("PurchaseOrderHeader", "SerialNumber") & " where TableName='PurchaseOrderHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("SaleOrderHeader", "SerialNumber") & " where TableName='SaleOrderHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("StockTransferHeader", "SerialNumber") & " where TableName='StockTransferHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("PhysicalStockHeader", "SerialNumber") & " where TableName='PhysicalStockHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("CustomerFeedback", "FeedbackId") & " where TableName='CustomerFeedback' and FieldName='FeedbackId'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("CustomerPointRedeem", "RedeemID") & " where TableName='CustomerPointRedeem' and FieldName='RedeemID'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

            AutoNumberUpdate = ""
            AutoNumberUpdate = "Update AutoNumber Set LastNumber=" & CheckFr6Data("ProdConsHeader", "SerialNumber") & " where TableName='ProdConsHeader' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(AutoNumberUpdate, FR6Conn)

        Catch ex As Exception
            CreateLog("Error Updating AutoNumber : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties Activitylog, then shrinks the FR6 database, its files and tempdb, all on FR6Conn. It
    ''' is called from both TransferPayment and Transfer_Transaction2.
    ''' </summary>
    Private Sub ShrinkDB()
        Try
            ' Truncating the log table first removes its rows before the database is shrunk.
            clsDataAccess.ExecuteDataSet("Truncate table Activitylog", FR6Conn)
            ' The database name is escaped for its context. Single quotes are doubled inside the
            ' N'' string literal, and closing brackets are doubled inside the [] identifier below.
            clsDataAccess.ExecuteDataSet("DBCC SHRINKDATABASE(N'" & m_FR6Data.Replace("'", "''") & "')", FR6Conn)
            clsDataAccess.ExecuteDataSet("BACKUP LOG [" & m_FR6Data.Replace("]", "]]") & "] WITH TRUNCATE_ONLY", FR6Conn)
            ' File ids 1 and 2 are the database's first two files. TRUNCATEONLY releases only
            ' unused space at the end of each file and moves no pages.
            clsDataAccess.ExecuteDataSet("DBCC SHRINKFILE (1, TRUNCATEONLY)", FR6Conn)
            clsDataAccess.ExecuteDataSet("DBCC SHRINKFILE (2, TRUNCATEONLY)", FR6Conn)
            clsDataAccess.ExecuteDataSet("DBCC SHRINKDATABASE(N'tempdb')", FR6Conn)
        Catch ex As Exception
            CreateLog("Error During Shrink DB : " & ex.Message)
        End Try
    End Sub

#End Region

End Class

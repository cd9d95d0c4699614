' Copies sale orders from the FR5 database into FR6 and then posts them to accounts. One query
' returns a row per order detail line, joined with its header and footer, sorted by serial number.
' A loop writes one FR6 SaleOrderHeader when the serial changes and a SaleOrderDetail for each
' row. A second query feeds SaleOrderPayment rows; then header round-off amounts are recomputed
' and TransferDataToAccount runs. The code shares form-level state (FR5Conn, FR6Conn, ds(0), I,
' the fgFR6T progress grid, blnError, SaleOrderSuccess, GblDateRange), and row failures are
' written through CreateLog.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.SqlClient
Imports System.Security
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports System.Data.Odbc

Imports System.Security.Cryptography
Imports DevExpress.XtraWizard
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports System.Net.Mail
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports FR5DBAccess6
Imports Microsoft.SqlServer.Management.Smo
Imports DevExpress.Data.Filtering
Imports System.Text.RegularExpressions

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns blnError: True when no exception escaped and IsError stayed 0; False when IsError
    ''' was set or the outer Catch ran.
    ''' </summary>
    Private Function TransferSaleOrderTransaction() As Boolean
        ' Serial number of an order whose header or a detail line failed; its later rows are
        ' skipped. It starts at 0 as a Double default.
        Dim FailedSerialNumber As Double
        ' Serial of the last row that reached the end of the loop body; a header is inserted only
        ' when the current serial differs. Because it starts at 0, the first row writes a header.
        Dim PreviousSerialNumber As Double
        ' Carries the previous detail line's product ID, across orders too, for the
        ' ModifierProductID column of sale type 5 lines.
        Dim ModifierProductID As String
        ' Text written to VchIDYMD; set per row from the shape of MemoID.
        Dim YMD As String

        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0

            ' Resets the progress counter for grid rows 13, 14 and 15 in turn; ProcRow is left at
            ' 15.
            ProcRow = 13
            ProcCount = 0
            ProcRow = 14
            ProcCount = 0
            ProcRow = 15
            ProcCount = 0

            ' Counts headers written and is shown in fgFR6T(13, 1).
            Dim VoucherSrNo As Int64 = 1
            ' Set to 1 by skipped products, failed detail lines and failed payments; it decides
            ' the returned flag.
            Dim IsError As Integer = 0
            ' Each company row overwrites the settings, so with several rows the last one wins.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            For Each DRow As DataRow In ds(0).Tables(0).Rows
                ' A null UseMultiLocation is read as 0, the single-location path.
                IsMultiLocation = IIf(IsDBNull(DRow(1)), 0, DRow(1))
                CompanyName = DRow(0).ToString
            Next

            ds(0) = Nothing
            Dim FR5SQL As String = ""
            ' The ReturnQueryString fragments supply the joins for the aliases A6, T6, TM61 to
            ' TM64, C6, W6 and WL6 used in the select list, and the isnull defaults fill in values
            ' when those joins find nothing. MIN(UserID) picks one user when several share a
            ' PrintName. Only rows with TempID = -1 and a MemoDate in GblDateRange are read.
            ' Sorting by SerialNumber keeps each order's lines together, which the header and
            ' failure logic in the loop depend on.
            FR5SQL = "SELECT SH.SerialNumber, isnull(SH.MemoID,'') as MemoID, isnull(SH.VoucherNumber,'') as VoucherNumber, isnull(SH.MemoDate,'') as MemoDate, " & _
                    "isnull(SH.MemoTime,'') as MemoTime, isnull(SH.WarehouseID,'0001') AS LocationCode, SH.IsPrinted,isnull(A6.AccountID,3) as AccountCode, " & _
                    "ISNULL(W6.WarehouseID, 1) AS WarehouseID6, ISNULL(WL6.LocationID, 1) AS LocationID6, isNull(U.UserID,'1') as OperatorCode, " & _
                    "isnull(SD.IsComplimentary,0) as IsComplimentary, SD.ProductID, SD.ChildID, isnull(SD.Remarks,'') as Remarks, SD.Quantity, SD.MaxRetailPrice, SD.SellingPrice, " & _
                    "isnull(SD.DiscountAmount,0) as DiscountAmount, isnull(SD.DiscountCRM,0) as DiscountCRM, isnull(SD.DiscountFinal,0) as DiscountFinal, isnull(SD.DiscountManual,0) as DiscountManual, isnull(SD.DiscountProduct,0) as DiscountProduct, " & _
                    "isnull(SD.DiscountProductAmount,0) as DiscountProductAmount, SD.FinalSaleAmount, SD.FinalSaleRate, SD.ProductType, isnull(SD.SalesPersonCommission,0) as SalePersonCommission, " & _
                    "isnull(SD.SalesPersonID,1) as SalesPersonID, SD.TaxAmount1, SD.TaxAmount2, SD.TaxAmount3, SD.TaxAmount4, SD.TaxAmountFinal, isNull(TM61.AccountID,1) as TaxCode1, " & _
                    "isNull(TM62.AccountID,1) as TaxCode2, isNull(TM63.AccountID,1) as TaxCode3,isNull(TM64.AccountID,1) as TaxCode4, isnull(T6.TaxID,1) as TaxID, " & _
                    "isNull(SD.TaxRate,0) as TaxRate, isNull(SD.TaxRate1,0) as TaxRate1, isNull(SD.TaxRate2,0) as TaxRate2, isNull(SD.TaxRate3,0) as TaxRate3," & _
                    "isNull(SD.TaxRate4,0) as TaxRate4, isnull(C6.CustomerID,'00001') as CustomerCode, SF.BillTotal, SF.RoundOffAmount," & _
                    "SF.TenderAmount, SF.BalanceDueReturn, isnull(SF.DiscountValue,0) as DiscountValue, " & _
                   "isnull(SF.ParentCustomerCode,0) as ParentCustomerCode, SF.SubTotal, isnull(SF.CRMBillPoints,0) as CRMBillPoints FROM SaleOrderHeader AS SH INNER JOIN SaleOrderDetail AS SD ON " & _
                   "SH.SerialNumber = SD.SerialNumber INNER JOIN SaleOrderFooter AS SF ON SD.SerialNumber = SF.SerialNumber " & ReturnQueryString("AccountMaster", "SH", "A", "A6", "") & _
                   ReturnQueryString("TaxMaster", "SD", "T", "T6", "") & _
                   ReturnQueryString("AccountMaster", "SD", "TM1", "TM61", "TaxCode1") & _
                    ReturnQueryString("AccountMaster", "SD", "TM2", "TM62", "TaxCode2") & _
                    ReturnQueryString("AccountMaster", "SD", "TM3", "TM63", "TaxCode3") & _
                    ReturnQueryString("AccountMaster", "SD", "TM4", "TM64", "TaxCode4") & ReturnQueryString("Entity", "SF", "E5", "C6", "CustomerCode") & _
                   ReturnQueryString("WarehouseMaster", "SH", "W5", "W6", "") & ReturnQueryString("WarehouseLocation", "SH", "WL5", "WL6", "") & _
                   " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & "..UserMaster GROUP BY PrintName) AS U ON " & _
                   "SH.OperatorCode = U.PrintName " & _
                   "WHERE SH.CompanyCode='0001' AND SH.TempID = -1 AND SH.MemoDate " & GblDateRange & _
                   " ORDER BY SH.SerialNumber,SD.ProductID"

            ds(0) = clsDataAccess.ExecuteDataSet(FR5SQL, FR5Conn)

            Dim CustomerCode As String = "00001"
            Dim AccountCode As Integer = 4
            Dim OperatorCode As Integer = 1
            Dim TaxID As Integer = 1
            Dim TaxID1 As Integer = 1
            Dim TaxID2 As Integer = 1
            Dim TaxID3 As Integer = 1
            Dim TaxID4 As Integer = 1
            Dim VoucherSerialNo As Integer = 1
            Dim Flag As Integer = 0
            Dim IncludeInRate As Integer = 0

            Dim AccountSerialNumber As String
            Dim ProductID As String
            Dim VoucherNo As String
            Dim WarehouseName As String

            ' Converted to text here; each row overwrites it.
            AccountSerialNumber = 0.0001
            Dim LocationID As String = 1
            Dim WarehouseID As String = 1
            Dim ModeOfPaymentID As String = "1"
            Dim Narration As String = ""
            Dim SalesPersonID As String = "1"
            Dim LayoutID As String = "1"
            Dim POSWarehouse As String = 1
            Dim vchIDPrefix As String

            ' Counts detail lines written and is shown in fgFR6T(14, 1).
            I = 1
            For Each DR3 As DataRow In ds(0).Tables(0).Rows
                Dim ChildID As String
                ' Both connections stay closed while the lookups below run and are reopened before
                ' the inserts.
                FR5Conn.Close()
                FR6Conn.Close()
                ' Multi-location mode fixes WarehouseID at 1, takes LocationID from the mapped
                ' location and derives POSWarehouse from the serial's suffix. In single-location
                ' mode POSWarehouse keeps its initial 1 for the whole run.
                If IsMultiLocation Then
                    WarehouseID = 1
                    LocationID = DR3("LocationID6")
                    ' The warehouse key is the text after the "." in SerialNumber; no match gives 1.
                    POSWarehouse = 1
                    ' Split(".")(1) needs a "." in the serial text, so serial 1045.3 gives key
                    ' "3". A whole-number serial has no second part; the exception skips the inner
                    ' Try and reaches the outer Catch, which ends the transfer.
                    If ReturnFieldNameFromFR5(DR3("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        WarehouseName = ReturnFieldNameFromFR5(DR3("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        ' A warehouse named "[NONE]" maps to 1; other names are looked up in the
                        ' FR6 LocationMaster by name.
                        If StrComp(WarehouseName, "[NONE]") = 0 Then
                            POSWarehouse = 1
                        Else
                            POSWarehouse = ReturnFieldIdFromFR6(WarehouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If
                    ' A lookup result of -1 is read as not found and replaced with 1.
                    If LocationID = -1 Then LocationID = 1
                    If POSWarehouse = -1 Then POSWarehouse = 1
                Else
                    WarehouseID = DR3("WarehouseID6")
                End If
                CustomerCode = DR3("CustomerCode")
                AccountCode = DR3("AccountCode")
                OperatorCode = DR3("OperatorCode").ToString

                ProductID = DR3("ProductId")
                ChildID = DR3("ChildID").ToString
                ' A negative rate marks tax included in the price. For example, -5 sets
                ' IncludeInRate to 1, and Math.Abs later stores 5 as the rate.
                If DR3("TaxRate") < 0 Then
                    IncludeInRate = 1
                Else
                    IncludeInRate = 0
                End If
                ' OPENING memos get voucher numbers 1, 2, 3 and so on from VoucherSerialNo, in row
                ' order, with the prefix "OPENING" and no YMD.
                If DR3("MemoID").ToString = "OPENING" Then
                    VoucherNo = VoucherSerialNo
                    vchIDPrefix = "OPENING"
                    YMD = ""
                    VoucherSerialNo = VoucherSerialNo + 1
                    Flag = 1
                Else
                    Flag = 0
                    ' The last "/" segment is the voucher number. Four segments, such as
                    ' "A/B/C/25", give prefix "A/B", number "25" and a daily YMD from MemoDate.
                    ' Other counts keep everything before the last "/": "INV/77" gives prefix
                    ' "INV" and number "77".
                    If InStr(DR3("MemoID"), "/") > 0 Then
                        Dim VchNoArr() As String = DR3("MemoID").ToString.Split("/")

                        VoucherNo = VchNoArr(UBound(VchNoArr))
                        If UBound(VchNoArr) = 3 Then
                            vchIDPrefix = VchNoArr(0) & "/" & VchNoArr(1)
                            YMD = GetYMD(CDate(DR3("MemoDate").ToString), "Daily")
                        Else
                            vchIDPrefix = Mid(DR3("MemoID").ToString, 1, Len(DR3("MemoID").ToString) - Len(VoucherNo) - 1)
                            YMD = ""
                        End If
                    Else
                        ' A MemoID with no "/" is used whole as the voucher number, with no
                        ' prefix.
                        VoucherNo = DR3("MemoID").ToString
                        vchIDPrefix = ""
                        YMD = ""
                    End If
                End If
                ' An empty voucher number, as from MemoID "INV/" or an empty MemoID, becomes 1
                ' with a random YMD, and the change is logged.
                If VoucherNo = "" Then
                    YMD = RandomNumber()
                    VoucherNo = 1
                    CreateLog("TransferSaleOrderTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & DR3("SerialNumber").ToString)
                End If
                SalesPersonID = DR3("SalesPersonID")

                TaxID = DR3("TaxID")
                TaxID1 = DR3("TaxCode1")
                TaxID2 = DR3("TaxCode2")
                TaxID3 = DR3("TaxCode3")
                TaxID4 = DR3("TaxCode4")

                AccountSerialNumber = DR3("VoucherNumber").ToString & ".0001"
                FR5Conn.Open()
                FR6Conn.Open()
                ' A row with no product is logged and skipped. Its order's header may already have
                ' been written by an earlier row.
                If StrComp(ProductID, "") = 0 Or ProductID Is Nothing Then
                    CreateLog("TransferSaleOrderTransaction --  No Data found for product : " & DR3("ProductId"))
                    IsError = 1
                    Continue For
                End If

                Try
                    ' Rows arrive one per detail line, sorted by SerialNumber, so every row of an
                    ' order is contiguous. Once a header fails, FailedSerialNumber holds its
                    ' serial and the remaining lines of that order are skipped here.
                    If FailedSerialNumber = DR3("SerialNumber") Then Continue For
                    ' A header is written only on the first row of each serial; later rows of the
                    ' same order only add detail lines.
                    If PreviousSerialNumber <> DR3("SerialNumber") Then
                        Try


                            ' Text values have their single quotes doubled, while numbers,
                            ' including VchNumber, are joined in unquoted, so VoucherNo must be
                            ' numeric text. CreateLocationID and ModifyLocationID both get
                            ' POSWarehouse. LocationID gets the mapped location only in
                            ' multi-location mode and 1 otherwise.
                            clsDataAccess.InsTableData("insert into SaleOrderHeader(SerialNumber, VoucherDate, VchIDPrefix, " & _
                  "VchIDYMD, VchNumber, VoucherID,LayoutID, DateTimeIn, CustomerID, LinkCustomerID," & _
                  "Narration, OtherCharges, OtherDiscount, BillAmount,IsPrinted,AccountSerialNumber, CreateLocationID, LocationID, ModifyLocationID, " & _
                  "UserID)  values(" & _
                  DR3("SerialNumber").ToString & ",'" & DR3("MemoDate").ToString & "'," & "'" & vchIDPrefix.Replace("'", "''") & "','" & YMD & "'," & VoucherNo & ",14," & _
                  LayoutID & "," & "'" & CStr(CDate(DR3("MemoDate")) + " " + DR3("MemoTime")).Replace("'", "''") & "'," & _
                  "'" & CustomerCode.Replace("'", "''") & "',1,'" & DR3("MemoID").ToString.Replace("'", "''") & "',0,0," & DR3("RoundOffAmount") & "," & _
                  DR3("IsPrinted") & ",0," & POSWarehouse & "," & IIf(IsMultiLocation, LocationID, 1) & "," & POSWarehouse & "," & OperatorCode & _
                  ")")
                            ProcRow = 13
                            fgFR6T(13, 1) = VoucherSrNo
                            VoucherSrNo = VoucherSrNo + 1
                        Catch ex As Exception
                            ' A duplicate unique-key error retries the header once, with a random
                            ' YMD and the same voucher number. If the retry throws, the outer
                            ' Catch for this row deletes the order and marks it failed.
                            If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                                clsDataAccess.InsTableData("insert into SaleOrderHeader(SerialNumber, VoucherDate, VchIDPrefix, " & _
                           "VchIDYMD, VchNumber, VoucherID,LayoutID, DateTimeIn, CustomerID, LinkCustomerID," & _
                           "Narration, OtherCharges, OtherDiscount, BillAmount,IsPrinted,AccountSerialNumber, CreateLocationID, LocationID, ModifyLocationID, " & _
                           "UserID)  values(" & _
                           DR3("SerialNumber").ToString & ",'" & DR3("MemoDate").ToString & "'," & "'" & vchIDPrefix.Replace("'", "''") & "','" & RandomNumber() & "'," & VoucherNo & ",14," & _
                           LayoutID & "," & "'" & CStr(CDate(DR3("MemoDate")) + " " + DR3("MemoTime")).Replace("'", "''") & "'," & _
                           "'" & CustomerCode.Replace("'", "''") & "',1,'" & DR3("MemoID").ToString.Replace("'", "''") & "',0,0," & DR3("RoundOffAmount") & "," & _
                           DR3("IsPrinted") & ",0," & POSWarehouse & "," & IIf(IsMultiLocation, LocationID, 1) & "," & POSWarehouse & "," & OperatorCode & _
                           ")")

                                ProcRow = 13
                                fgFR6T(13, 1) = VoucherSrNo
                                VoucherSrNo = VoucherSrNo + 1
                                CreateLog("TransferSaleOrderTransaction -- SaleOrderHeader VoucherNo Change To : " & UserNumber & _
                                           " where  Serial Number : " & DR3("SerialNumber").ToString)


                            Else
                                ' Any other header error removes a partly written header and marks
                                ' the serial so its detail lines are skipped. This path does not
                                ' set IsError.
                                FailedSerialNumber = DR3("SerialNumber")
                                clsDataAccess.ExecuteDataSet("Delete from SaleOrderHeader where SerialNumber=" & FailedSerialNumber, FR6Conn)
                                CreateLog("TransferSaleOrderTransaction -- SaleOrderHeader data not Saved where  Serial Number : " & DR3("SerialNumber").ToString)
                                Continue For
                            End If

                        End Try
                    End If
                    ' On the first row of the run, ModifierProductID is still empty, so the line's
                    ' own product is used.
                    If ModifierProductID = "" Then ModifierProductID = ProductID

                    ' Each tax amount is SellingPrice × |rate| × Quantity / 100; for example,
                    ' price 200, rate 5 and quantity 3 give 30. ModifierProductID takes the
                    ' previous line's product only when ReturnSaleType returns 5; otherwise it
                    ' takes the line's own product.
                    clsDataAccess.InsTableData("insert into SaleOrderDetail(SerialNumber, SaleType, ProductID, ChildID, LocationCode, ModifierProductID," & _
                            "Quantity, MRP, SaleRate, Remarks, ProductTypeID,  TaxID, TaxRate, IncludeInRate, TaxID1, " & _
                            "TaxRate1, TaxAmount1, TaxID2, TaxRate2, TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, " & _
                            "TaxAmount4, DiscountProduct, DiscountManual, DiscountFinal, FinalSaleRate,SalesPersonID ) values(" & _
                            DR3("SerialNumber").ToString & "," & ReturnSaleType(DR3("isComplimentary")) & ",'" & ProductID.Replace("'", "''") & "', " & _
                            "'" & ChildID.Replace("'", "''") & "','001','" & CStr(IIf(ReturnSaleType(DR3("isComplimentary")) = 5, ModifierProductID, ProductID)).Replace("'", "''") & "'," & _
                            DR3("Quantity") & "," & DR3("MaxRetailPrice") & "," & DR3("SellingPrice") & "," & _
                            "'" & DR3("Remarks").ToString.Replace("'", "''") & "'," & ReturnProductType(DR3("ProductType")) & "," & TaxID & "," & Math.Abs(DR3("TaxRate")) & "," & _
                            IncludeInRate & "," & TaxID1 & "," & Math.Abs(DR3("TaxRate1")) & "," & Val(DR3("SellingPrice") * Math.Abs(DR3("TaxRate1")) * DR3("Quantity") / 100) & "," & TaxID2 & "," & Math.Abs(DR3("TaxRate2")) & _
                            "," & Val(DR3("SellingPrice") * Math.Abs(DR3("TaxRate2")) * DR3("Quantity") / 100) & "," & TaxID3 & "," & Math.Abs(DR3("TaxRate3")) & _
                            "," & Val(DR3("SellingPrice") * Math.Abs(DR3("TaxRate3")) * DR3("Quantity") / 100) & "," & TaxID4 & "," & Math.Abs(DR3("TaxRate4")) & _
                            "," & Val(DR3("SellingPrice") * Math.Abs(DR3("TaxRate4")) * DR3("Quantity") / 100) & "," & DR3("DiscountProduct") & "," & _
                            DR3("DiscountManual") & "," & DR3("DiscountFinal") & "," & DR3("FinalSaleRate") & "," & SalesPersonID & " " & _
                            ")")

                    ' Remembers this product as the modifier for the next line.
                    ModifierProductID = ProductID
                    ProcRow = 14
                    fgFR6T(14, 1) = I
                    I = I + 1


                Catch ex As Exception
                    ' A failed detail line deletes the order header and its lines and marks the
                    ' serial, so no more lines of that order are inserted.
                    FailedSerialNumber = DR3("SerialNumber")
                    clsDataAccess.ExecuteDataSet("Delete from SaleOrderHeader where SerialNumber=" & FailedSerialNumber, FR6Conn)
                    clsDataAccess.ExecuteDataSet("Delete from SaleOrderDetail where SerialNumber=" & FailedSerialNumber, FR6Conn)
                    CreateLog("TransferSaleOrderTransaction --  " & ex.Message & "SaleOrder Serial Number : " & DR3("SerialNumber").ToString)
                    IsError = 1
                End Try
                ' Rows that leave through Continue For do not update this value; the
                ' FailedSerialNumber check skips the rest of a failed order.
                PreviousSerialNumber = DR3("SerialNumber")

            Next

            'Fetching Data For Footer (Payment Details)
            ds(0) = Nothing
            ' Reads one row per payment. The header join serves only the MemoDate filter.
            ' ReturnQueryString supplies the M6 alias, and MOPID falls back to 1.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT SF.SerialNumber, SF.RoundOffAmount, SF.TenderAmount, " & _
                                                 "SF.BalanceDueReturn, ISNULL(M6.MOPID, 1) AS ModeOfPaymentID, SP.MOPAmount, SP.DocumentNo, SP.BankName FROM SaleOrderFooter AS SF INNER JOIN " & _
                                                 "SaleOrderPayment AS SP ON SF.SerialNumber = SP.SerialNumber INNER JOIN " & _
                                                 "SaleOrderHeader AS SH ON SF.SerialNumber = SH.SerialNumber " & ReturnQueryString("ModeOfPayment", "SP", "M5", "M6", "") & _
                                                 " WHERE SF.TempID = -1 AND SH.MemoDate " & GblDateRange & " ORDER BY SF.SerialNumber", FR5Conn)
            I = 1
            For Each DR3 As DataRow In ds(0).Tables(0).Rows
                FR6Conn.Close()
                FR5Conn.Close()
                ModeOfPaymentID = DR3("ModeOfPaymentID")
                FR6Conn.Open()
                Try
                    ' TenderAmount and ReturnAmount are always written as 0. A payment whose order
                    ' header is absent in FR6 fails with a foreign key conflict and is logged as
                    ' not transferred.
                    clsDataAccess.InsTableData("insert into SaleOrderPayment(SerialNumber, MOPID, Amount, TenderAmount, " & _
                    "ReturnAmount, DocumentNo, BankName) values(" & _
                    DR3("SerialNumber").ToString & "," & ModeOfPaymentID & "," & _
                    "" & DR3("MOPAmount") & _
                    "," & 0 & "," & 0 & ",'" & DR3("DocumentNo").ToString.Replace("'", "''") & "','" & _
                    DR3("BankName").ToString.Replace("'", "''") & "')")
                    SaleOrderSuccess = True
                Catch ex As Exception
                    If ex.Message.Contains("'The INSERT statement conflicted with the FOREIGN KEY constraint") Then
                        CreateLog("TransferSaleOrderTransaction --  No Data Transfer for Serial Number : " & DR3("SerialNumber").ToString)
                    Else
                        CreateLog("TransferSaleOrderTransaction --  " & ex.Message & "SaleOrderPayment Serial Number : " & DR3("SerialNumber").ToString)
                    End If
                    IsError = 1
                End Try
                ' Holds the number of payment rows processed, failed ones included.
                SaleOrderRowAffected = I
                I = I + 1
            Next
            ' Set True once the payment loop finishes, even if rows failed; only the outer Catch
            ' sets it False.
            SaleOrderSuccess = True

            ' Has no WHERE clause, so RoundOffAmt is recomputed for every FR6 header, not just the
            ' ones written in this run.
            clsDataAccess.ExecuteDataSet("Update SaleOrderHeader Set RoundOffAmt=BillAmount - CAST(subtotal AS float)", FR6Conn)
            Me.Footer4.Text = "Transfer Sale Order to Account"
            ' Posting to accounts runs even when rows failed; Footer4 shows the step while it
            ' runs.
            Call TransferDataToAccount(TransactionEntry.SaleOrder)
            Me.Footer4.Text = ""
            If IsError = 0 Then
                blnError = True
            Else : blnError = False
            End If
        Catch ex As Exception
            ' An exception here stops all remaining rows and makes the method return False.
            CreateLog("TransferSaleOrderTransaction -- " & ex.Message)
            SaleOrderSuccess = False
            blnError = False
        End Try
        ' Runs on both the success path and the failure path before the method returns.
        Call ShrinkDB()
        Return blnError
    End Function

End Class

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Transfer SaleReturn Transaction"

    Private Function TransferSaleReturnTransaction() As Boolean

        Try
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0

            'Folder Progress Define
            ProcRow = 6
            ' Rows 6, 7 and 9 of fgFR6T2 receive the header, detail and payment counts written in
            ' the loops below.
            ProcCount = 0
            ProcRow = 7
            ProcCount = 0
            ProcRow = 8
            ProcCount = 0
            ProcRow = 9
            ProcCount = 0

            ' Any row that is logged as failed sets this to 1, and the function then returns False
            ' even when the rest of the run completes.
            Dim IsError As Integer = 0

            'Check Multilocation
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            Dim r As DataRow
            ' Only the last company row's values are kept; IsMultiLocation decides below whether
            ' each row maps the location or only the warehouse.
            For Each r In ds(0).Tables(0).Rows
                IsMultiLocation = IIf(IsDBNull(r(1)), 0, r(1))
                CompanyName = r(0).ToString
                I += 1
            Next
            ds(0) = Nothing

            ' The query returns one row per return detail line, with the header and footer columns
            ' repeated on each. It keeps only rows whose header, detail and footer all have TempID
            ' -1. Ordering by SerialNumber keeps each return's lines together, which the
            ' header-once check at the insert depends on. Lookups that find no match fall back to
            ' ID 1, account 3 or customer '00001'. DiscountProduct is the sum of the product and
            ' CRM discounts, the four tax amounts are rounded to two decimals, and each PrintName
            ' maps to its lowest UserID.
            Dim strSql As String = ""
            'Footer for getting Vch No 
            strSql = "SELECT SH.SerialNumber, isnull(SH.MemoID,'') as MemoID, isnull(SH.VoucherNumber,0) as VoucherNumber" _
                        & ", isnull(SH.MemoDate,'') as MemoDate, isnull(SH.MemoTime,'') as MemoTime, isnull(SH.WarehouseID,'0001') AS LocationCode" _
                        & ", isnull(SH.IsPrinted,0) as IsPrinted, isnull(A6.AccountID,3) as AccountCode, isNull(U.UserID,'1') as OperatorCode" _
                        & ", isnull(SD.IsComplimentary,0) as IsComplimentary,SD.ProductID, SD.ChildID, isnull(SD.Remarks,'') as Remarks, SD.Quantity" _
                        & ", SD.MaxRetailPrice, SD.SellingPrice, isnull(SD.Discount,0) as Discount, ISNULL(W6.WarehouseID, 1) AS WarehouseID6" _
                        & ", ISNULL(WL6.LocationID, 1) AS LocationID6, SD.Tax, SD.TaxAmount, isnull(SD.DiscountAmount,0) as DiscountAmount, isnull(SD.DiscountCRM,0) as DiscountCRM, isnull(SD.DiscountFinal,0) as DiscountFinal, isnull(SD.DiscountManual,0) as DiscountManual, isnull(SD.DiscountProduct,0) + isnull(SD.DiscountCRM,0) as DiscountProduct, isnull(SD.DiscountProductAmount,0) as DiscountProductAmount" _
                        & ", SD.FinalSaleAmount, SD.FinalSaleRate, SD.ProductType, isnull(SD.SalesPersonCommission,0) as SalesPersonCommission" _
                        & ", isnull(SP6.SalesPersonID,1) as SalesPersonID, Convert(Decimal(10,2),SD.TaxAmount1) as TaxAmount1, Convert(Decimal(10,2),SD.TaxAmount2) as TaxAmount2, Convert(Decimal(10,2),SD.TaxAmount3) as TaxAmount3, Convert(Decimal(10,2),SD.TaxAmount4) as TaxAmount4" _
                        & ", SD.TaxAmountFinal, isNull(TM61.AccountID,1) as TaxCode1, isNull(TM62.AccountID,1) as TaxCode2, isNull(TM63.AccountID,1) as TaxCode3, isNull(TM64.AccountID,1) as TaxCode4" _
                        & ", isnull(T6.TaxID,1) as TaxID , isNull(SD.TaxRate,0) as TaxRate, isNull(SD.TaxRate1,0) as TaxRate1" _
                        & ", isNull(SD.TaxRate2,0) as TaxRate2, isNull(SD.TaxRate3,0) as TaxRate3, isNull(SD.TaxRate4,0) as TaxRate4" _
                        & ", isnull(C6.CustomerID,'00001') as CustomerCode, SF.BillTotal, SF.RoundOffAmount,SF.TenderAmount, SF.BalanceDueReturn, isnull(SF.DiscountValue,0) as DiscountValue, isnull(SF.ParentCustomerCode,1) as ParentCustomerCode" _
                        & ", SF.SubTotal, isnull(SF.CRMBillPoints,0) as CRMBillPoints" _
                        & " FROM SaleHeaderReturn AS SH INNER JOIN SaleDetailReturn AS SD" _
                        & " ON SH.SerialNumber = SD.SerialNumber INNER JOIN SaleFooterReturn AS SF" _
                        & " ON SD.SerialNumber = SF.SerialNumber " _
                        & ReturnQueryString("AccountMaster", "SH", "A", "A6", "") _
                        & ReturnQueryString("TaxMaster", "SD", "T", "T6", "") _
                        & ReturnQueryString("AccountMaster", "SD", "TM1", "TM61", "TaxCode1") _
                        & ReturnQueryString("AccountMaster", "SD", "TM2", "TM62", "TaxCode2") _
                        & ReturnQueryString("AccountMaster", "SD", "TM3", "TM63", "TaxCode3") _
                        & ReturnQueryString("AccountMaster", "SD", "TM4", "TM64", "TaxCode4") _
                        & ReturnQueryString("Entity", "SF", "E5", "C6", "CustomerCode") _
                        & ReturnQueryString("Entity", "SD", "SP5", "SP6", "SalesPersonID") _
                        & ReturnQueryString("WarehouseMaster", "SH", "W5", "W6", "") _
                        & ReturnQueryString("WarehouseLocation", "SH", "WL5", "WL6", "") & _
                        " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & "..UserMaster GROUP BY PrintName) AS U ON SH.OperatorCode = U.PrintName WHERE SH.CompanyCode='0001' AND SH.TempID = -1 AND SF.TempID = -1 AND SD.TempID = -1 AND SH.MemoDate " & GblDateRange & " ORDER BY SH.SerialNumber,SD.ProductID"

            ds(0) = clsDataAccess.ExecuteDataSet(strSql, FR5Conn)

            Dim CustomerCode As String = "00001"
            Dim AccountCode As Integer = 4
            Dim OperatorCode As Integer = 1
            Dim TaxID As Integer = 1
            Dim TaxCode1 As Integer = 1
            Dim TaxCode2 As Integer = 1
            Dim TaxCode3 As Integer = 1
            Dim TaxCode4 As Integer = 1
            ' Sequential voucher number given to OPENING memos. It starts at 1 and advances once
            ' per OPENING line that has a product, so an opening return with two lines uses two
            ' numbers.
            Dim VoucherNo As Integer = 1
            Dim CheckVoucherNo As Integer = 0
            Dim CheckTaxRate As Integer = 0
            Dim AccountSerialNumber As String = 0.0001
            Dim strLocationID As String = "1"
            Dim WarehouseID6 As String = "1"
            Dim MOPID As String = "1"
            Dim strProductID As String = ""
            Dim strSalesPersonID As String = "1"
            Dim RateType As String = "1"
            Dim LocationID6 As String = "1"
            Dim strWarehouseName As String
            Dim ProductID As String
            Dim ChildID As String
            Dim ParentProductID As String
            ' ErrorSerialNumber holds the serial of the last return whose insert failed, so its
            ' remaining lines are skipped. oldSerialNumber holds the serial of the previous
            ' processed row, so the header is inserted only once per return.
            Dim ErrorSerialNumber As Double
            Dim oldSerialNumber As Double
            I = 1

            ' Counts inserted headers for grid row 6, starting at 1.
            Dim VchNo As Long = 1


            For Each row As DataRow In ds(0).Tables(0).Rows
                FR5Conn.Close()
                FR6Conn.Close()
                ' With multiple locations, WarehouseID6 is fixed at 1, the header location comes
                ' from the mapped LocationID6 column, and the create/modify location is found by
                ' warehouse name. Otherwise only the warehouse is mapped, and both location
                ' variables keep their previous values.
                If IsMultiLocation Then
                    WarehouseID6 = "1"
                    strLocationID = row("LocationID6")
                    LocationID6 = 1
                    ' The warehouse key is the text after the "." in SerialNumber. Its name is
                    ' looked up in LocationMaster, the "[NONE]" warehouse maps to 1, and no match
                    ' leaves the value at 1.
                    If ReturnFieldNameFromFR5(row("SerialNumber").ToString.Split("."c)(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        strWarehouseName = ReturnFieldNameFromFR5(row("SerialNumber").ToString.Split("."c)(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        If strWarehouseName = "[NONE]" Then
                            LocationID6 = 1
                        Else
                            LocationID6 = ReturnFieldIdFromFR6(strWarehouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If
                    ' A lookup result of -1 counts as no match and falls back to 1.
                    If strLocationID = -1 Then
                        strLocationID = 1
                    End If
                    If LocationID6 = -1 Then
                        LocationID6 = 1
                    End If
                Else
                    WarehouseID6 = row("WarehouseID6")
                End If

                CustomerCode = row("CustomerCode")
                AccountCode = row("AccountCode")
                OperatorCode = row("OperatorCode").ToString
                ProductID = row("ProductId")
                ChildID = row("ChildID").ToString
                ' Lines without a product are logged and skipped, and oldSerialNumber is not
                ' updated for them.
                If ProductID = "" Or ProductID Is Nothing Then
                    CreateLog("TransferSaleReturnTransaction --  No Data found for product : " & row("ProductId"))
                    IsError = 1
                Else
                    ' A negative source TaxRate marks tax as included in the rate; every rate is
                    ' written as its absolute value.
                    If row("TaxRate") < 0 Then CheckTaxRate = 1 Else CheckTaxRate = 0

                    Dim oldMemoNo As String
                    Dim oldMemoNoYMD As String
                    Dim oldVchNo As String

                    If row("MemoID").ToString = "OPENING" Then
                        oldVchNo = VoucherNo
                        oldMemoNo = "OPENING"
                        oldMemoNoYMD = ""
                        VoucherNo += 1
                        CheckVoucherNo = 1
                    Else
                        CheckVoucherNo = 0
                        ' The last "/" segment becomes the voucher number. With four segments, the
                        ' prefix is the first two and YMD comes from the memo date. Otherwise the
                        ' prefix is everything before the last "/": "SR/27" gives voucher 27 and
                        ' prefix "SR" (5 - 2 - 1 = 2 characters). Without a "/", the whole MemoID
                        ' is the voucher number.
                        If InStr(row("MemoID"), "/") > 0 Then
                            Dim MemoIDParts() As String
                            MemoIDParts = row("MemoID").ToString.Split("/"c)
                            oldVchNo = MemoIDParts(UBound(MemoIDParts))
                            If UBound(MemoIDParts) = 3 Then
                                oldMemoNo = MemoIDParts(0) & "/" & MemoIDParts(1)
                                oldMemoNoYMD = GetYMD(row("MemoDate").ToString, "Daily")
                            Else
                                oldMemoNo = Mid(row("MemoID").ToString, 1, Len(row("MemoID").ToString) - Len(oldVchNo) - 1)
                                oldMemoNoYMD = ""
                            End If
                        Else
                            oldVchNo = row("MemoID").ToString
                            oldMemoNo = ""
                            oldMemoNoYMD = ""
                        End If
                    End If
                    ' An empty voucher number, as from a MemoID ending in "/", becomes 1 with a
                    ' RandomNumber value as YMD, and the change is logged.
                    If oldVchNo = "" Then
                        oldMemoNoYMD = RandomNumber()
                        oldVchNo = 1
                        CreateLog("TransferSaleReturnTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & row("SerialNumber").ToString)
                    End If

                    strSalesPersonID = row("SalesPersonID")
                    TaxID = row("TaxID")
                    TaxCode1 = row("TaxCode1")
                    TaxCode2 = row("TaxCode2")
                    TaxCode3 = row("TaxCode3")
                    TaxCode4 = row("TaxCode4")
                    AccountSerialNumber = row("VoucherNumber").ToString & ".0001"


                    FR5Conn.Open()
                    FR6Conn.Open()

                    Try
                        ' Once a return has failed, its remaining lines jump straight to the next
                        ' row.
                        If ErrorSerialNumber = row("SerialNumber") Then GoTo NextRow
                        ' The header is inserted only on the first row of each serial number;
                        ' later rows of the same return add detail lines only.
                        If oldSerialNumber <> row("SerialNumber") Then
                            Try
                                ' The header uses VoucherID 17 and keeps the original MemoID in
                                ' Narration after "Old MemoID: ". It takes BillAmount from the
                                ' footer's RoundOffAmount, writes zero CRM points and
                                ' AccountSerialNumber 0, and uses LocationID6 for the create and
                                ' modify locations. LocationID is the mapped location only with
                                ' multiple locations, otherwise 1.
                                frmTransfer.clsDataAccess.InsTableData("insert into SaleReturnHeader(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID,LayoutID, DateTimeIn, CustomerID, LinkCustomerID,Narration, OtherCharges, OtherDiscount, BillAmount, CRMPoints, CRMPointsToParent, IsPrinted, SaleAccountID, AccountSerialNumber, CreateLocationID, LocationID, ModifyLocationID, UserID)  values(" & row("SerialNumber").ToString & ",'" & row("MemoDate").ToString & "'," & "'" & oldMemoNo.Replace("'", "''") & "','" & oldMemoNoYMD & "'," & oldVchNo & ",17," & RateType & "," & "'" & CDate(row("MemoDate")) + " " + row("MemoTime") & "'," & "'" & CustomerCode.Replace("'", "''") & "',1,'Old MemoID: " & row("MemoID").ToString.Replace("'", "''") & "',0," & "0," & row("RoundOffAmount") & ",0,0," & row("IsPrinted") & "," & AccountCode & "," & "0," & LocationID6 & "," & IIf(IsMultiLocation, strLocationID, 1) & "," & LocationID6 & "," & OperatorCode & ")")
                                ProcRow = 6
                                fgFR6T2.Item(6, 1) = VchNo
                                VchNo += 1
                            Catch ex As Exception
                                ' A duplicate key is retried once with a RandomNumber value as
                                ' VchIDYMD, keeping the prefix and voucher number. If the retry
                                ' throws, the outer handler deletes the return's header and detail
                                ' lines.
                                If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                                    frmTransfer.clsDataAccess.InsTableData("insert into SaleReturnHeader(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID,LayoutID, DateTimeIn, CustomerID, LinkCustomerID,Narration, OtherCharges, OtherDiscount, BillAmount, CRMPoints, CRMPointsToParent, IsPrinted, SaleAccountID, AccountSerialNumber, CreateLocationID, LocationID, ModifyLocationID, UserID)  values(" & row("SerialNumber").ToString & ",'" & row("MemoDate").ToString & "'," & "'" & oldMemoNo.Replace("'", "''") & "','" & RandomNumber() & "'," & oldVchNo & ",17," & RateType & "," & "'" & CDate(row("MemoDate")) + " " + row("MemoTime") & "'," & "'" & CustomerCode.Replace("'", "''") & "',1,'Old MemoID: " & row("MemoID").ToString.Replace("'", "''") & "',0," & "0," & row("RoundOffAmount") & ",0,0," & row("IsPrinted") & "," & AccountCode & "," & "0," & LocationID6 & "," & IIf(IsMultiLocation, strLocationID, 1) & "," & LocationID6 & "," & OperatorCode & ")")
                                    ProcRow = 6
                                    fgFR6T2.Item(6, 1) = VchNo
                                    VchNo += 1
                                    CreateLog("TransferSaleReturnTransaction -- SaleReturnHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & row("SerialNumber").ToString)
                                Else
                                    ' Any other header failure marks the serial, removes any
                                    ' header row for it and logs the error. The detail insert
                                    ' below still runs for this row, and later rows of the serial
                                    ' are skipped.
                                    ErrorSerialNumber = row("SerialNumber")
                                    frmTransfer.clsDataAccess.ExecuteDataSet("Delete from SaleReturnHeader where SerialNumber=" & ErrorSerialNumber, FR6Conn)
                                    CreateLog("TransferSaleReturnTransaction --  " & ex.Message & "SaleHeader Serial Number : " & row("SerialNumber").ToString)
                                    IsError = 1
                                End If
                            End Try
                        End If

                        ' On the first processed line there is no previous product, so the line's
                        ' own product is used. In the detail insert, sale type 5 lines store the
                        ' previously processed line's product as ModifierProductID. Each tax
                        ' amount keeps its source sign when Quantity is negative and is made
                        ' positive otherwise: with Quantity -2 and TaxAmount1 -10 the value stays
                        ' -10, and with Quantity 2 it becomes 10. WarehouseID6 goes into the
                        ' detail's WarehouseID.
                        If ParentProductID = "" Then ParentProductID = ProductID

                        'Inserting Sale Return Record or Detail
                        frmTransfer.clsDataAccess.InsTableData("insert into SaleReturnDetail(SerialNumber, SaleType, ProductID, ChildID, LocationCode, ModifierProductID," _
                                                              & "Quantity, MRP, SaleRate, Remarks, ProductTypeID,  TaxID, TaxRate, IncludeInRate, TaxID1, TaxRate1, TaxAmount1, TaxID2, TaxRate2, TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, TaxAmount4, DiscountProduct, DiscountManual, DiscountFinal, FinalSaleRate,SalesPersonID ,WarehouseID) " _
                                  & "values(" & row("SerialNumber").ToString & "," & ReturnSaleType(row("isComplimentary")) & ",'" & ProductID.Replace("'", "''") & "', " & "'" & ChildID.Replace("'", "''") & "','001','" & IIf(ReturnSaleType(row("isComplimentary")) = 5, ParentProductID, ProductID).ToString.Replace("'", "''") & "'," & row("Quantity") & "," & row("MaxRetailPrice") & "," & row("SellingPrice") & "," & "'" & row("Remarks").ToString.Replace("'", "''") & "'," & ReturnProductType(row("ProductType")) & "," & TaxID & "," & Math.Abs(row("TaxRate")) & "," & CheckTaxRate & "," & TaxCode1 & "," & Math.Abs(row("TaxRate1")) & "," & IIf(row("Quantity") < 0, row("TaxAmount1"), Math.Abs(row("TaxAmount1"))) & "," & "" & TaxCode2 & "," & Math.Abs(row("TaxRate2")) & "," & IIf(row("Quantity") < 0, row("TaxAmount2"), Math.Abs(row("TaxAmount2"))) & "," & TaxCode3 & "," & Math.Abs(row("TaxRate3")) & "," & IIf(row("Quantity") < 0, row("TaxAmount3"), Math.Abs(row("TaxAmount3"))) & "," & "" & TaxCode4 & "," & Math.Abs(row("TaxRate4")) & "," & IIf(row("Quantity") < 0, row("TaxAmount4"), Math.Abs(row("TaxAmount4"))) & "," & row("DiscountProduct") & "," & row("DiscountManual") & "," & row("DiscountFinal") & "," & row("FinalSaleRate") & "," & strSalesPersonID & "," & WarehouseID6 & " " & ")")

                        ParentProductID = ProductID

                        ' Grid row 7 shows how many detail lines have been inserted so far.
                        ProcRow = 7
                        fgFR6T2.Item(7, 1) = I
                        I += 1
                    Catch ex As Exception
                        ' A failed detail line deletes the return's header and every detail line
                        ' already inserted for it, and marks the serial so no more of its lines
                        ' are inserted.
                        ErrorSerialNumber = row("SerialNumber")
                        frmTransfer.clsDataAccess.ExecuteDataSet("Delete from SaleReturnHeader where SerialNumber=" & ErrorSerialNumber, FR6Conn)
                        frmTransfer.clsDataAccess.ExecuteDataSet("Delete from SaleReturnDetail where SerialNumber=" & ErrorSerialNumber, FR6Conn)
                        CreateLog("TransferSaleReturnTransaction --  " & ex.Message & "SaleReturn Serial Number : " & row("SerialNumber").ToString)
                        IsError = 1
                    End Try
                    ' This is recorded after the try, also when the insert failed, so the next row
                    ' of the same serial does not insert the header again.
                    oldSerialNumber = row("SerialNumber")
                End If
NextRow:
            Next

            ds(0) = Nothing

            'Modeofpayment
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT SF.SerialNumber, SF.RoundOffAmount, SF.TenderAmount, SF.BalanceDueReturn, ISNULL(M6.MOPID, 1) AS ModeOfPaymentID, SP.MOPAmount, SP.DocumentNo, SP.BankName" _
                      & " FROM SaleFooterReturn AS SF INNER JOIN SalePaymentReturn AS SP ON SF.SerialNumber = SP.SerialNumber" _
                      & " INNER JOIN SaleHeaderReturn AS SH ON SF.SerialNumber = SH.SerialNumber " _
                      & ReturnQueryString("ModeOfPayment", "SP", "M5", "M6", "") _
                      & " WHERE SH.CompanyCode='0001' AND SF.TempID = -1 AND SH.MemoDate " & GblDateRange & " ORDER BY SF.SerialNumber", FR5Conn)
            ' Payments are read in a separate pass, independent of the detail loop, for returns in
            ' the same date range; the counter restarts for grid row 9.
            I = 1
            For Each row As DataRow In ds(0).Tables(0).Rows
                FR6Conn.Close()
                FR5Conn.Close()
                MOPID = row("ModeOfPaymentID")
                FR6Conn.Open()
                'Inserting Sale Return Record
                Try
                    ' Only the mode-of-payment amount is carried over. TenderAmount and
                    ' ReturnAmount are written as 0, and an unmapped mode of payment becomes 1.
                    frmTransfer.clsDataAccess.InsTableData("insert into SaleReturnPayment(SerialNumber, MOPID, Amount, TenderAmount, ReturnAmount, DocumentNo, BankName) " _
                                  & "values(" & row("SerialNumber").ToString & "," & MOPID & "," & "" & row("MOPAmount") & "," & 0 & "," & 0 & ",'" & row("DocumentNo").ToString.Replace("'", "''") & "','" & row("BankName").ToString.Replace("'", "''") & "')")
                    ProcRow = 9
                    fgFR6T2.Item(9, 1) = I
                    I += 1
                Catch ex As Exception
                    ' A payment whose return header was not transferred fails the foreign key and
                    ' is logged as not transferred; in either case the run is marked as failed.
                    If ex.Message.Contains("The INSERT statement conflicted with the FOREIGN KEY constraint") Then
                        CreateLog("TransferSaleReturnTransaction --  No Data Transfer for Serial Number : " & row("SerialNumber").ToString)
                    Else
                        CreateLog("TransferSaleReturnTransaction --  " & ex.Message & "SaleReturnPayment Serial Number : " & row("SerialNumber").ToString)
                    End If

                    IsError = 1
                End Try

            Next

            ' This runs over every SaleReturnHeader row, not only this date range. RoundOffAmt is
            ' BillAmount minus subtotal, e.g. 500.25 - 500 = 0.25.
            frmTransfer.clsDataAccess.ExecuteDataSet("Update SaleReturnHeader Set RoundOffAmt=BillAmount - CAST(subtotal AS float)", FR6Conn)

            'Transfer Sale Return Amount to account 
            Footer5.Text = "Transfer Sale Return Amount"
            ' Posting to accounts runs only after all headers, details and payments have been
            ' inserted.
            Call TransferDataToAccount(TransactionEntry.SaleReturn)
            Footer5.Text = ""

            ' True means the run finished and no row was logged as failed.
            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            CreateLog("TransferSaleReturnTransaction -- " & ex.Message)
            blnError = False
        End Try

        ' The database is shrunk whether or not the transfer succeeded.
        ShrinkDB()

        Return blnError
    End Function

#End Region

End Class

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Transfer Sale Transaction"

    ' SaleHeader, SaleDetail and SaleFooter to FR6 SaleHeader and SaleDetail; SalePayment to FR6
    ' SalePayment. Returns True only when no row failed.
    Private Function TransferSaleTransaction() As Boolean

        Try
            ' Closing first lets Open succeed whether or not an earlier step left the connection
            ' open; the same close-then-open pattern is used throughout.
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0

            'Folder Progress Define
            ProcRow = 2
            ProcCount = 0
            ProcRow = 3
            ProcCount = 0
            ProcRow = 4
            ProcCount = 0
            ProcRow = 5
            ProcCount = 0

            ' IsError stays 0 until any header, line or payment fails, and only then decides the
            ' result; one failure anywhere makes the whole run report False.
            Dim IsError As Integer = 0

            'Check Multilocation
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            Dim r As DataRow
            For Each r In ds(0).Tables(0).Rows
                ' A null UseMultiLocation counts as 0, so the single-location branch is taken for
                ' every line below; the flag is fixed for the whole run.
                IsMultiLocation = IIf(IsDBNull(r(1)), 0, r(1))
                CompanyName = r(0).ToString
                I += 1
            Next
            ds(0) = Nothing

            Dim strSql As String = ""
            ' One row per sale line; the footer and the lookups ride along on every line.
            strSql = "SELECT SH.SerialNumber, isnull(SH.MemoID,'') as MemoID, isnull(SH.VoucherNumber,0) as VoucherNumber" _
                        & ", isnull(SH.MemoDate,'') as MemoDate, isnull(SH.MemoTime,'') as MemoTime, isnull(SH.WarehouseID,'0001') AS LocationCode" _
                        & ", isnull(SH.IsPrinted,0) as IsPrinted, isnull(A6.AccountID,3) as AccountCode, isNull(U.UserID,'1') as OperatorCode" _
                        & ", isnull(SD.IsComplimentary,0) as IsComplimentary,SD.ProductID, SD.ChildID, isnull(SD.Remarks,'') as Remarks, SD.Quantity" _
                        & ", SD.MaxRetailPrice, SD.SellingPrice, isnull(SD.Discount,0) as Discount, ISNULL(W6.WarehouseID, 1) AS WarehouseID6" _
                        & ", ISNULL(WL6.LocationID, 1) AS LocationID6, SD.Tax, SD.TaxAmount, isnull(SD.DiscountAmount,0) as DiscountAmount, isnull(SD.DiscountCRM,0) as DiscountCRM, isnull(SD.DiscountFinal,0) as DiscountFinal, isnull(SD.DiscountManual,0) as DiscountManual, isnull(SD.DiscountProduct,0) + isnull(SD.DiscountCRM,0) as DiscountProduct, isnull(SD.DiscountProductAmount,0) as DiscountProductAmount" _
                        & ", SD.FinalSaleAmount, SD.FinalSaleRate, isnull(SD.ProductType,0) as ProductType, isnull(SD.SalesPersonCommission,0) as SalesPersonCommission" _
                        & ", isnull(SP6.SalesPersonID,1) as SalesPersonID, Convert(Decimal(10,2),isnull(SD.TaxAmount1,0)) as TaxAmount1, Convert(Decimal(10,2),isnull(SD.TaxAmount2,0)) as TaxAmount2, Convert(Decimal(10,2),isnull(SD.TaxAmount3,0)) as TaxAmount3, Convert(Decimal(10,2),isnull(SD.TaxAmount4,0)) as TaxAmount4" _
                        & ", SD.TaxAmountFinal, isNull(TM61.AccountID,1) as TaxCode1, isNull(TM62.AccountID,1) as TaxCode2, isNull(TM63.AccountID,1) as TaxCode3, isNull(TM64.AccountID,1) as TaxCode4" _
                        & ", isnull(T6.TaxID,1) as TaxID , isNull(SD.TaxRate,0) as TaxRate, isNull(SD.TaxRate1,0) as TaxRate1" _
                        & ", isNull(SD.TaxRate2,0) as TaxRate2, isNull(SD.TaxRate3,0) as TaxRate3, isNull(SD.TaxRate4,0) as TaxRate4" _
                        & ", isnull(C6.CustomerID,'00001') as CustomerCode, SF.BillTotal, isnull(SF.RoundOffAmount,0) as RoundOffAmount,SF.TenderAmount, SF.BalanceDueReturn, isnull(SF.DiscountValue,0) as DiscountValue, isnull(SF.ParentCustomerCode,1) as ParentCustomerCode" _
                        & ", SF.SubTotal, isnull(SF.CRMBillPoints,0) as CRMBillPoints" _
                        & " FROM SaleHeader AS SH INNER JOIN SaleDetail AS SD" _
                        & " ON SH.SerialNumber = SD.SerialNumber INNER JOIN SaleFooter AS SF" _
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

            ' Rows come back ordered by SerialNumber, then ProductID, so all lines of one sale are
            ' adjacent. The loop relies on this to write a header only when the serial changes.
            ' Only rows whose header, detail and footer all have TempID -1 and whose MemoDate
            ' falls in GblDateRange are read.
            ds(0) = clsDataAccess.ExecuteDataSet(strSql, FR5Conn)

            Dim CustomerCode As String = "00001"
            ' AccountCode and the other defaults below are overwritten from each row; the query
            ' supplies its own defaults when an FR6 match is missing.
            Dim AccountCode As Integer = 4
            Dim OperatorCode As Integer = 1
            Dim TaxID As Integer = 1
            Dim TaxCode1 As Integer = 1
            Dim TaxCode2 As Integer = 1
            Dim TaxCode3 As Integer = 1
            Dim TaxCode4 As Integer = 1
            ' VoucherNo numbers OPENING memos only: the first gets 1, the next 2, and so on across
            ' the run.
            Dim VoucherNo As Integer = 1
            Dim CheckTaxRate As Integer = 0
            Dim strLocationID As String = "1"
            Dim WarehouseID6 As String = "1"
            Dim MOPID As String = "1"
            Dim strSalesPersonID As String = "1"
            Dim LocationID6 As String = "1"
            Dim strWarehouseName As String
            Dim ProductID As String
            Dim ChildID As String
            Dim ParentProductID As String = ""
            ' ErrorSerialNumber holds the last serial that failed, so its later lines are skipped;
            ' oldSerialNumber holds the previous line's serial, so the header is written once per
            ' sale.
            Dim ErrorSerialNumber As Double
            Dim oldSerialNumber As Double
            Dim dtDateTimeIn As Date
            ' Values bind positionally to @p0..@p14 in the ExecuteInsert calls. VoucherID is fixed
            ' at 16, LayoutID and LinkCustomerID at 1, and the charge, discount and CRM fields at
            ' 0. BillAmount (@p8) receives the footer's RoundOffAmount column.
            Dim strSaleHeaderSQL As String = "insert into SaleHeader(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID,LayoutID, DateTimeIn, CustomerID, LinkCustomerID,Narration, OtherCharges, OtherDiscount, BillAmount, CRMPoints, CRMPointsToParent, IsPrinted, SaleAccountID, AccountSerialNumber, CreateLocationID, LocationID, ModifyLocationID, UserID)" _
                                             & " values(@p0,@p1,@p2,@p3,@p4,16,1,@p5,@p6,1,@p7,0,0,@p8,0,0,@p9,@p10,0,@p11,@p12,@p13,@p14)"
            I = 1

            ' VchNo counts inserted headers, shown in two progress cells.
            Dim VchNo As Long = 1


            For Each row As DataRow In ds(0).Tables(0).Rows
                ' Both connections are closed for the per-line lookups and reopened just before
                ' the inserts.
                FR5Conn.Close()
                FR6Conn.Close()
                If IsMultiLocation Then
                    WarehouseID6 = "1"
                    strLocationID = row("LocationID6")
                    ' The text after the "." in SerialNumber is used as the FR5 WareHouseID; for
                    ' example, 5.3 gives "3". If no warehouse row is found, LocationID6 keeps the
                    ' previous line's value because it is declared outside the loop.
                    If ReturnFieldNameFromFR5(row("SerialNumber").ToString.Split("."c)(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        strWarehouseName = ReturnFieldNameFromFR5(row("SerialNumber").ToString.Split("."c)(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        ' "[NONE]" maps to location 1. Any other name is matched by LocationName
                        ' in FR6 LocationMaster.
                        If strWarehouseName = "[NONE]" Then
                            LocationID6 = 1
                        Else
                            LocationID6 = ReturnFieldIdFromFR6(strWarehouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If
                    ' A -1 from either lookup falls back to location 1.
                    If strLocationID = -1 Then
                        strLocationID = 1
                    End If
                    If LocationID6 = -1 Then
                        LocationID6 = 1
                    End If
                Else
                    ' In single-location mode only the warehouse comes from the query's W6 join,
                    ' which defaults to 1. LocationID6 and strLocationID keep their initial "1".
                    WarehouseID6 = row("WarehouseID6")
                End If

                CustomerCode = row("CustomerCode")
                AccountCode = row("AccountCode")
                ' OperatorCode is an Integer, so the text is converted; the query defaults it to
                ' '1'.
                OperatorCode = row("OperatorCode").ToString
                ProductID = row("ProductID").ToString
                ChildID = row("ChildID").ToString
                ' A line with no ProductID is skipped before the connections reopen and without
                ' updating oldSerialNumber, but it still marks the run as failed.
                If ProductID = "" Or ProductID Is Nothing Then
                    CreateLog("TransferSaleTransaction --  No Data found for product : " & row("ProductID").ToString)
                    IsError = 1
                Else
                    ' IncludeInRate is set per line from the sign of its tax rate.
                    CheckTaxRate = IIf(row("TaxRate") < 0, 1, 0)

                    Dim oldMemoNo As String
                    Dim oldMemoNoYMD As String
                    Dim oldVchNo As String

                    ' MemoID "A/B/C/n" gives prefix A/B, daily YMD and number n; "P/n" or other
                    ' slash forms give prefix P and number n; a bare "n" is the number alone.
                    If row("MemoID").ToString = "OPENING" Then
                        ' An OPENING memo gets prefix "OPENING", no YMD, and the next number from
                        ' VoucherNo.
                        oldVchNo = VoucherNo
                        oldMemoNo = "OPENING"
                        oldMemoNoYMD = ""
                        VoucherNo += 1
                    Else
                        ' Worked cases: "A/B/C/12" splits into 4 parts (UBound 3), giving prefix
                        ' "A/B", number "12" and a daily YMD from MemoDate. "P/7" has UBound 1, so
                        ' Mid takes 3-1-1 = 1 character, "P". "X/Y/7" gives prefix "X/Y".
                        If InStr(row("MemoID"), "/") > 0 Then
                            Dim MemoIDParts() As String
                            MemoIDParts = row("MemoID").ToString.Split("/"c)
                            ' The last part is the number; a trailing slash leaves it empty, which
                            ' the fallback below handles.
                            oldVchNo = MemoIDParts(UBound(MemoIDParts))
                            If UBound(MemoIDParts) = 3 Then
                                oldMemoNo = MemoIDParts(0) & "/" & MemoIDParts(1)
                                oldMemoNoYMD = GetYMD(CDate(row("MemoDate")), "Daily")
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
                    ' An empty number, from an empty MemoID or a trailing slash, becomes 1 with a
                    ' RandomNumber YMD, and the change is logged.
                    If oldVchNo = "" Then
                        oldMemoNoYMD = RandomNumber()
                        oldVchNo = 1
                        CreateLog("TransferSaleTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & row("SerialNumber").ToString)
                    End If

                    ' DateTimeIn is the memo date at the memo time.
                    dtDateTimeIn = CDate(row("MemoDate")).Date
                    ' MemoTime's time of day is added only when it parses. For example, the memo
                    ' date at 00:00 plus "14:30" gives 14:30 that day.
                    If row("MemoTime").ToString <> "" AndAlso IsDate(row("MemoTime").ToString) Then
                        dtDateTimeIn = dtDateTimeIn.Add(CDate(row("MemoTime").ToString).TimeOfDay)
                    End If

                    ' These FR6 ids come from the query joins and default to 1 there when no match
                    ' exists.
                    strSalesPersonID = row("SalesPersonID")
                    TaxID = row("TaxID")
                    TaxCode1 = row("TaxCode1")
                    TaxCode2 = row("TaxCode2")
                    TaxCode3 = row("TaxCode3")
                    TaxCode4 = row("TaxCode4")

                    ' The inserts below need both connections open again.
                    FR5Conn.Open()
                    FR6Conn.Open()

                    Try
                        ' Once a serial has failed, each remaining line of it jumps to NextRow,
                        ' bypassing the insert and the oldSerialNumber update.
                        If ErrorSerialNumber = row("SerialNumber") Then GoTo NextRow
                        ' Because of the query's ordering, this is true only for the first line of
                        ' each serial.
                        If oldSerialNumber <> row("SerialNumber") Then
                            ' The header goes in on the first line of each serial. AccountSerialNumber
                            ' 0 marks it as not yet posted to accounts.
                            Try
                                ' CreateLocationID and ModifyLocationID take LocationID6.
                                ' LocationID takes strLocationID in multi-location mode and 1
                                ' otherwise. Narration keeps the FR5 MemoID text.
                                ExecuteInsert(strSaleHeaderSQL, _
                                    row("SerialNumber"), row("MemoDate"), oldMemoNo, oldMemoNoYMD, oldVchNo, _
                                    dtDateTimeIn, CustomerCode, "Old MemoID: " & row("MemoID").ToString, _
                                    row("RoundOffAmount"), row("IsPrinted"), AccountCode, _
                                    CInt(LocationID6), CInt(IIf(IsMultiLocation, strLocationID, 1)), CInt(LocationID6), OperatorCode)
                                ' The header count is shown in columns 2 and 4 of the progress
                                ' grid's first row.
                                ProcRow = 2
                                fgFR6T2.Item(2, 1) = VchNo
                                fgFR6T2.Item(4, 1) = VchNo
                                VchNo += 1
                            Catch ex As Exception
                                ' A duplicate-key error retries once with a RandomNumber YMD,
                                ' keeping the prefix and number. If the retry throws, that
                                ' exception reaches the line-level Catch below, which deletes the
                                ' serial's lines and header.
                                If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                                    ExecuteInsert(strSaleHeaderSQL, _
                                        row("SerialNumber"), row("MemoDate"), oldMemoNo, RandomNumber(), oldVchNo, _
                                        dtDateTimeIn, CustomerCode, "Old MemoID: " & row("MemoID").ToString, _
                                        row("RoundOffAmount"), row("IsPrinted"), AccountCode, _
                                        CInt(LocationID6), CInt(IIf(IsMultiLocation, strLocationID, 1)), CInt(LocationID6), OperatorCode)
                                    ProcRow = 2
                                    fgFR6T2.Item(2, 1) = VchNo
                                    fgFR6T2.Item(4, 1) = VchNo
                                    VchNo += 1
                                    CreateLog("TransferSaleTransaction -- SaleHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & row("SerialNumber").ToString)
                                Else
                                    ' The serial is marked as failed; its lines are skipped.
                                    ErrorSerialNumber = row("SerialNumber")
                                    ' The delete removes any header row left for this serial
                                    ' before its lines are skipped.
                                    ExecuteInsert("Delete from SaleHeader where SerialNumber=@p0", row("SerialNumber"))
                                    CreateLog("TransferSaleTransaction --  " & ex.Message & "SaleHeader Serial Number : " & row("SerialNumber").ToString)
                                    IsError = 1
                                    GoTo NextRow
                                End If
                            End Try
                        End If

                        ' ParentProductID starts as the first product and afterwards holds the
                        ' previous line's product, even across serials.
                        If ParentProductID = "" Then ParentProductID = ProductID

                        'Inserting Sale Record or Detail
                        ExecuteInsert("insert into SaleDetail(SerialNumber, SaleType, ProductID, ChildID, LocationCode, ModifierProductID," _
                                      & "Quantity, MRP, SaleRate, Remarks, ProductTypeID,  TaxID, TaxRate, IncludeInRate, TaxID1, TaxRate1, TaxAmount1, TaxID2, TaxRate2, TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, TaxAmount4, DiscountProduct, DiscountManual, DiscountFinal, FinalSaleRate,SalesPersonID ,WarehouseID) " _
                                      & "values(@p0,@p1,@p2,@p3,'001',@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23,@p24,@p25,@p26,@p27,@p28,@p29,@p30)", _
                            row("SerialNumber"), ReturnSaleType(row("isComplimentary")), ProductID, ChildID, _
                            IIf(ReturnSaleType(row("isComplimentary")) = 5, ParentProductID, ProductID).ToString, _
                            row("Quantity"), row("MaxRetailPrice"), row("SellingPrice"), row("Remarks").ToString, _
                            ReturnProductType(row("ProductType")), TaxID, Math.Abs(row("TaxRate")), CheckTaxRate, _
                            TaxCode1, Math.Abs(row("TaxRate1")), IIf(row("Quantity") < 0, row("TaxAmount1"), Math.Abs(row("TaxAmount1"))), _
                            TaxCode2, Math.Abs(row("TaxRate2")), IIf(row("Quantity") < 0, row("TaxAmount2"), Math.Abs(row("TaxAmount2"))), _
                            TaxCode3, Math.Abs(row("TaxRate3")), IIf(row("Quantity") < 0, row("TaxAmount3"), Math.Abs(row("TaxAmount3"))), _
                            TaxCode4, Math.Abs(row("TaxRate4")), IIf(row("Quantity") < 0, row("TaxAmount4"), Math.Abs(row("TaxAmount4"))), _
                            row("DiscountProduct"), row("DiscountManual"), row("DiscountFinal"), row("FinalSaleRate"), _
                            CInt(strSalesPersonID), CInt(WarehouseID6))

                        ' ParentProductID is updated only after a successful insert, so a failed
                        ' line does not become the next line's parent.
                        ParentProductID = ProductID

                        ProcRow = 3
                        fgFR6T2.Item(3, 1) = I
                        I += 1
                    Catch ex As Exception
                        ' A failed line removes the serial's lines and header; its remaining lines
                        ' are skipped.
                        ErrorSerialNumber = row("SerialNumber")
                        ' Lines are deleted before the header.
                        ExecuteInsert("Delete from SaleDetail where SerialNumber=@p0", row("SerialNumber"))
                        ExecuteInsert("Delete from SaleHeader where SerialNumber=@p0", row("SerialNumber"))
                        CreateLog("TransferSaleTransaction --  " & ex.Message & "Sale Serial Number : " & row("SerialNumber").ToString)
                        IsError = 1
                    End Try
                    ' oldSerialNumber is updated even after a failure; the later lines of that
                    ' serial are then caught by the ErrorSerialNumber check.
                    oldSerialNumber = row("SerialNumber")
                End If
NextRow:
            Next

            ds(0) = Nothing

            'Modeofpayment
            FR5Conn.Close()
            FR5Conn.Open()
            ' Payments are read with the same filter, regardless of whether their sale
            ' transferred; a payment whose sale is missing from FR6 fails at insert.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT SF.SerialNumber, SF.RoundOffAmount, SF.TenderAmount, SF.BalanceDueReturn, ISNULL(M6.MOPID, 1) AS ModeOfPaymentID, isnull(SP.MOPAmount,0) as MOPAmount, SP.DocumentNo, SP.BankName" _
                      & " FROM SaleFooter AS SF INNER JOIN SalePayment AS SP ON SF.SerialNumber = SP.SerialNumber" _
                      & " INNER JOIN SaleHeader AS SH ON SF.SerialNumber = SH.SerialNumber " _
                      & ReturnQueryString("ModeOfPayment", "SP", "M5", "M6", "") _
                      & " WHERE SH.CompanyCode='0001' AND SH.TempID = -1 AND SF.TempID = -1 AND SH.MemoDate " & GblDateRange & " ORDER BY SF.SerialNumber", FR5Conn)
            I = 1
            For Each row As DataRow In ds(0).Tables(0).Rows
                FR6Conn.Close()
                FR5Conn.Close()
                ' MOPID comes from the M6 join and defaults to 1. TenderAmount and ReturnAmount
                ' are stored as 0.
                MOPID = row("ModeOfPaymentID")
                FR6Conn.Open()
                'Inserting Sale Payment Record
                Try
                    ExecuteInsert("insert into SalePayment(SerialNumber, MOPID, Amount, TenderAmount, ReturnAmount, DocumentNo, BankName) " _
                                  & "values(@p0,@p1,@p2,0,0,@p3,@p4)", _
                        row("SerialNumber"), CInt(MOPID), row("MOPAmount"), row("DocumentNo").ToString, row("BankName").ToString)
                    ProcRow = 5
                    fgFR6T2.Item(5, 1) = I
                    I += 1
                Catch ex As Exception
                    ' A foreign-key conflict gets a short log line; any other error logs its
                    ' message. Both count as a failure.
                    If ex.Message.Contains("The INSERT statement conflicted with the FOREIGN KEY constraint") Then
                        CreateLog("TransferSaleTransaction --  No Data Transfer for Serial Number : " & row("SerialNumber").ToString)
                    Else
                        CreateLog("TransferSaleTransaction --  " & ex.Message & "SalePayment Serial Number : " & row("SerialNumber").ToString)
                    End If

                    IsError = 1
                End Try

            Next

            FR6Conn.Close()
            FR6Conn.Open()
            ' This update has no WHERE clause, so it recomputes RoundOffAmt for every SaleHeader
            ' row in FR6. For example, a BillAmount of 100.40 and a subtotal of 100 give 0.40. The
            ' returned data set is discarded.
            clsDataAccess.ExecuteDataSet("Update SaleHeader Set RoundOffAmt=BillAmount - CAST(subtotal AS float)", FR6Conn)

            'Transfer Sale Amount to account 
            Footer5.Text = "Transfer Sale Amount"
            ' Posting to accounts runs even when some rows failed.
            Call TransferDataToAccount(TransactionEntry.Sale)
            Footer5.Text = ""

            ' blnError True means success: every header, line and payment went in.
            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            CreateLog("TransferSaleTransaction -- " & ex.Message)
            blnError = False
        End Try

        ' ShrinkDB runs after both the normal and the exception path, because it sits outside the
        ' Try.
        ShrinkDB()

        Return blnError
    End Function

#End Region

End Class

' Copies purchases whose memo date falls in the global date range from the FR5 connection into the
' FR6 purchase tables, then posts them to accounts. One joined query returns a row per purchase
' line, ordered by serial number. The loop writes a PurchaseHeader when the serial number changes
' and a PurchaseDetail for every row. Serial numbers that fail are remembered so their later rows
' are skipped. After each row, the header's round-off is recomputed from the stored totals.
' Finally the TransactionMaster auto-number is updated and TransferDataToAccount posts the
' purchases.
Imports DataTransfer.clsDataAccess
Imports DataTransfer.clsGeneral
Imports VB = Microsoft.VisualBasic
Imports DataTransfer.GeneralFunctions


Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm
    ''' <summary>
    ''' Returns True only when every purchase row went through without a logged error. It returns
    ''' False if any row failed or if anything outside the per-row handlers threw; in both cases the
    ''' run continues or ends without raising.
    ''' </summary>
    Private Function TransferPurchaseTransactionWithRoundOff() As Boolean

        ' Serial number of the most recent purchase whose header or lines failed. Later rows with
        ' the same serial number are skipped until a different purchase starts.
        Dim ErrorPurchaseSrlNo As Double
        ' Serial number of the last row processed. A header is inserted only when the current
        ' row's serial number differs from it, so this depends on the ORDER BY keeping a
        ' purchase's lines together.
        Dim PreviousSerialNumber As Double
        Dim VoucherPrefix As String
        Dim YMD As String

        Try

            ' Each connection is closed and then reopened, so it starts open whatever state an
            ' earlier transfer left it in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0

            ProcRow = 7 : ProcCount = 0

            ProcRow = 8 : ProcCount = 0

            ProcRow = 9 : ProcCount = 0

            Dim TrsNo As Long = 1
            'For MultiLocation

            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            ' If CompanyMaster has several rows, the last row read sets IsMultiLocation and
            ' CompanyName. A null UseMultiLocation counts as 0.
            I = 1
            For Each dr As DataRow In ds(0).Tables(0).Rows
                IsMultiLocation = IIf(IsDBNull(dr.Item(1)), 0, dr.Item(1))
                CompanyName = dr.Item(0).ToString
                I = I + 1
            Next
            ds(0) = Nothing
            Dim strSql As String = ""

            ' The ISNULL defaults make every code and ID column non-null, so the loop can assign
            ' them straight to numbers. The UserMaster subquery takes MIN(UserID) per PrintName,
            ' so two users sharing a print name still join only one row. Rows with TempId 1 in any
            ' of the three purchase tables are left out.
            strSql = "SELECT PH.SerialNumber, IsNull(PH.MemoID,'') as MemoID,isNull(PH.VoucherNumber,0) as VoucherNumber, IsNull(PH.MemoDate,'') as MemoDate, " _
                    & "ISNULL(S6.AccountID, 1) AS SupplierCode, IsNull(PH.BillNo,'') as BillNo, IsNull(PH.BillDate,'') as BillDate, " _
                    & "IsNull(PH.ChallanNo,'') as ChallanNo, ISNULL(W6.WarehouseID, 1) AS WarehouseID6, " _
                    & "ISNULL(WL6.LocationID, 1) AS LocationID6, IsNull(PH.ChallanDate,'') as ChallanDate, IsNull(PH.WarehouseID,'0001') as LocationCode," _
                    & "ISNULL(A6.AccountID,4) as AccountCode, isNull(U.UserID,'1') as OperatorCode,IsNull(PH.RecordDate,'') as RecordDate, PD.ProductID, " _
                    & "PD.ChildID,PD.Quantity, IsNull(PD.WarehouseID,'0001') as WarehouseID , PD.CostPrice, " _
                    & "PD.SellingPrice, IsNull(PD.Remarks,'') as Remarks,IsNull(PD.POSerial,0) as POSerial,IsNull(PD.ExemptedPurchaseValue,0) as ExemptedPurchaseValue , " _
                    & "IsNull(PF.BillDiscount,0) as BillDiscount, IsNull(PF.OtherDiscount,0) as OtherDiscount, IsNull(PF.PackingCharges,0) as PackingCharges, " _
                    & "IsNull(PF.OtherCharges,0) as OtherCharges, IsNull(PF.RoundOffAmount,0) as RoundOffAmount, isNull(PF.IsDeclReq,0) as IsDeclReq, " _
                    & "IsNull(PF.DueDate,MemoDate) as DueDate,isnull(T6.TaxID,1) as TaxID,isNull(PF.TaxRate,0) as TaxRate, PF.TaxAmount, isNull(TM61.AccountID,1) as TaxCode1, " _
                    & "isNull(PF.TaxRate1,0) as TaxRate1, PF.TaxAmount1, isNull(TM62.AccountID,1) as TaxCode2, isNull(PF.TaxRate2,0) as TaxRate2, PF.TaxAmount2,isNull(TM63.AccountID,1) as TaxCode3, " _
                    & "isNull(PF.TaxRate3,0) as TaxRate3, PF.TaxAmount3, isNull(TM64.AccountID,1) as TaxCode4,isNull(PF.TaxRate4,0) as TaxRate4, PF.TaxAmount4, PF.SubTotal, " _
                    & "isNull(PF.BillDiscountAmount,0) as BillDiscountAmount, IsNull(PF.OtherDiscountAmount,0) as OtherDiscountAmount,isnull(PF.BillDiscount,0) as BillDiscount, " _
                    & "isnull(PF.OtherDiscount,0) as OtherDiscount  " _
                    & "FROM PurchaseHeader AS PH INNER JOIN PurchaseDetail AS PD ON PH.SerialNumber = PD.SerialNumber " _
                    & "INNER JOIN PurchaseFooter AS PF ON PH.SerialNumber = PF.SerialNumber " _
                    & ReturnQueryString("AccountMaster", "PH", "S", "S6", "SupplierCode") _
                    & ReturnQueryString("AccountMaster", "PH", "A", "A6", "") _
                    & ReturnQueryString("TaxMaster", "PF", "T", "T6", "") _
                    & ReturnQueryString("AccountMaster", "PF", "TM1", "TM61", "TaxCode1") _
                    & ReturnQueryString("AccountMaster", "PF", "TM2", "TM62", "TaxCode2") _
                    & ReturnQueryString("AccountMaster", "PF", "TM3", "TM63", "TaxCode3") _
                    & ReturnQueryString("WarehouseMaster", "PH", "W5", "W6", "") _
                    & ReturnQueryString("WarehouseLocation", "PH", "WL5", "WL6", "") _
                    & ReturnQueryString("AccountMaster", "PF", "TM4", "TM64", "TaxCode4") _
                    & " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & "..UserMaster GROUP BY PrintName) AS U ON PH.OperatorCode = U.PrintName " _
                    & "WHERE PH.CompanyCode='0001' AND pd.TempId<>1 and ph.tempid<>1 and pf.tempid<>1 AND PH.MemoDate " & GblDateRange _
                    & " ORDER BY PH.SerialNumber,PD.SrlNo "

            ds(0) = clsDataAccess.ExecuteDataSet(strSql, FR5Conn)
            Dim supplierid As Integer = 1
            Dim accountid As Integer = 4
            Dim operatorid As Integer = 1
            Dim TaxID As Integer = 1
            Dim TaxID1 As Integer = 1
            Dim TaxID2 As Integer = 1
            Dim TaxID3 As Integer = 1
            Dim TaxID4 As Integer = 1
            ' Voucher numbers for OPENING purchases are counted here. The counter goes up on every
            ' OPENING row, not once per purchase.
            Dim OpeningVoucherNo As Integer = 1
            Dim ProductID As String
            Dim isOpening = 0
            Dim isNegative = 0
            Dim VoucherNo As String
            Dim AccountSerialNumber As String = 0.0001
            Dim MlocationID As String = 1
            Dim WarehouseID As String = 1
            Dim isError As Integer = 0
            Dim LocationId As String = 1
            Dim CostPriceGst As Double = 0
            I = 1
            For Each dr As DataRow In ds(0).Tables(0).Rows 'Row Fetch
                ' Both connections stay closed during the location and voucher lookups below. They
                ' are reopened just before the inserts.
                FR5Conn.Close()
                FR6Conn.Close()

                ' In multi-location mode, WarehouseID is fixed at 1. The location comes from the
                ' text after the '.' in the serial number, so "123.0002" looks up "0002" in
                ' WarehouseMaster. A serial number without a '.' makes the split index fail, and
                ' the outer handler then ends the whole transfer.
                If IsMultiLocation = True Then
                    WarehouseID = "1"
                    MlocationID = dr("LocationID6")
                    LocationId = 1
                    If ReturnFieldNameFromFR5(dr("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        Dim LocationName As String = ReturnFieldNameFromFR5(dr("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        ' The warehouse name "[NONE]" maps to location 1. Any other name is
                        ' matched against LocationMaster by name.
                        If LocationName = "[NONE]" Then
                            LocationId = 1
                        Else
                            LocationId = ReturnFieldIdFromFR6(LocationName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If
                    ' A result of -1 from either location source is replaced by 1.
                    If MlocationID = -1 Then MlocationID = 1
                    If LocationId = -1 Then LocationId = 1
                Else
                    WarehouseID = dr("WarehouseID6")
                End If
                supplierid = dr("SupplierCode")
                accountid = dr("AccountCode")
                operatorid = dr("OperatorCode").ToString
                ProductID = dr("ProductId")
                Dim ChildID As String = dr("ChildID").ToString
                ' A negative tax rate is stored as its absolute value, with IncludeInRate set to
                ' 1.
                If Val(dr("TaxRate").ToString) < 0 Then
                    isNegative = 1
                Else
                    isNegative = 0
                End If
                ' OPENING purchases ignore the memo ID. They get the next counter value, a fixed
                ' prefix, an empty YMD part, and the opening-only voucher and account values in
                ' the header insert.
                If dr("MemoID").ToString = "OPENING" Then 'To Create Opening Order ignore memoid 
                    VoucherNo = OpeningVoucherNo
                    VoucherPrefix = "OPENING"
                    YMD = ""
                    OpeningVoucherNo += 1
                    isOpening = 1

                Else
                    isOpening = 0
                    ' The text after the last '/' becomes the voucher number. For example,
                    ' "PUR/27" gives voucher "27".
                    If InStr(dr("MemoID"), "/") > 0 Then
                        Dim MemoId As String() = dr("MemoID").ToString.Split("/")
                        VoucherNo = MemoId(UBound(MemoId))
                        ' A memo ID with exactly four parts, such as "AB/CD/X/15", keeps only the
                        ' first two as the prefix ("AB/CD"). Its YMD part is derived from the memo
                        ' date.
                        If UBound(MemoId) = 3 Then
                            VoucherPrefix = MemoId(0) & "/" & MemoId(1)
                            YMD = GetYMD(dr("MemoDate").ToString, "Daily")
                        Else
                            ' Takes everything before the last '/'. For "PUR/27", the length 6
                            ' minus (2+1) is 3, which gives "PUR".
                            VoucherPrefix = Mid(dr("MemoID").ToString, 1, Len(dr("MemoID").ToString) - (Len(VoucherNo) + 1))
                            YMD = ""
                        End If
                    Else
                        VoucherNo = dr("MemoID").ToString
                        VoucherPrefix = ""
                        YMD = ""
                    End If
                End If
                ' An empty voucher number comes from an empty memo ID or one ending in '/'. It
                ' becomes voucher 1 with a random YMD part, so it is unlikely to clash with
                ' another voucher.
                If VoucherNo = "" Then
                    YMD = RandomNumber()
                    VoucherNo = 1
                    CreateLog("TransferPurchaseTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & dr("SerialNumber").ToString)
                End If

                TaxID = dr("TaxID")
                TaxID1 = dr("TaxCode1")
                TaxID2 = dr("TaxCode2")
                TaxID3 = dr("TaxCode3")
                TaxID4 = dr("TaxCode4")
                AccountSerialNumber = dr("VoucherNumber").ToString & ".0001"
                FR5Conn.Open()
                FR6Conn.Open()
                ' A row with no product is logged and skipped without touching
                ' PreviousSerialNumber. The round-off update for this row is also skipped.
                If ProductID = "" Or ProductID Is Nothing Then
                    CreateLog("TransferPurchaseTransaction --  No Data found for product : " & dr("ProductId"))
                    isError = 1
                    Continue For
                End If

                Try
                    ' Remaining lines of a purchase that already failed jump past the inserts and
                    ' past the round-off update.
                    If ErrorPurchaseSrlNo = dr("SerialNumber") Then
                        GoTo LoopNext
                    End If
                    ' Only the first row of each purchase writes the header. Every row, including
                    ' the first, then writes a detail line.
                    If PreviousSerialNumber <> dr("SerialNumber") Then

                        Try

                            ' Combined charges are OtherCharges plus PackingCharges. When they are
                            ' negative they move into OtherDiscount as a positive amount and
                            ' OtherCharges is written as 0. For example, discount amounts 20 and 5
                            ' with charges 10 and -25 give OtherDiscount 40 and OtherCharges 0.
                            ' Single quotes in text fields are doubled, and BillNo is cut to 30
                            ' characters.
                            clsDataAccess.InsTableData("insert into PurchaseHeader(SerialNumber, VoucherDate, VchIDPrefix,VchIDYMD,VchNumber, VoucherID, AccountID, SupplierRef," _
                                                & "SupplierRefDate, DueDate,POSerialNumber, OtherDiscount,OtherCharges,  BillAmount,PurchaseAccountID,CreateLocationId, " _
                                                & " LocationID,ModifyLocationId,AccountSerialNumber, UserID,isOpening,Narration) " _
                                                & " values(" & dr.Item("SerialNumber").ToString & ",'" & dr.Item("MemoDate").ToString & "'," _
                                                & "'" & Replace(VoucherPrefix, "'", "''") & "','" & YMD & "'," & VoucherNo & "," & IIf(isOpening = 0, 12, 8) & "," & supplierid & "," _
                                                & "'" & Replace(Mid(dr.Item("BillNo").ToString, 1, 30), "'", "''") & "'," _
                                                & "'" & dr.Item("BillDate").ToString & "','" & dr.Item("DueDate").ToString & "'," _
                                                & "" & IIf(IsDBNull(dr.Item("POSerial").ToString), 0, IIf(IsDBNull(dr.Item("POSerial")), 0, dr.Item("POSerial").ToString)) & "," _
                                                & "" & Val(dr.Item("OtherDiscountAmount").ToString) + Val(dr.Item("BillDiscountAmount").ToString) + (IIf(Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString) < 0, Math.Abs(Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString)), 0)) & "," & IIf(Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString) < 0, 0, Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString)) & "," & "" _
                                                & dr.Item("RoundOffAmount") & "," & "" & IIf(isOpening = 0, accountid, 52) & "," & LocationId & "," & IIf(IsMultiLocation = True, MlocationID, 1) & "," & LocationId & ",0," & operatorid & "," & isOpening & ",'Old MemoID: " & Replace(dr("MemoID").ToString, "'", "''") & "')")

                            ' Row 7 of the progress grid shows how many headers have been written.
                            ProcRow = 7 : fgFR6T(7, 1) = TrsNo : TrsNo += 1


                        Catch ex As Exception

                            ' On a unique-key clash the header is retried once with a random
                            ' VchIDYMD, so the voucher number can stay the same. Any other insert
                            ' error skips this purchase without deleting anything and marks the
                            ' run as failed.
                            If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                                ' If this retry also throws, the exception leaves this handler and
                                ' reaches the enclosing Catch, which deletes the purchase and logs
                                ' the error.
                                clsDataAccess.InsTableData("insert into PurchaseHeader(SerialNumber, VoucherDate, VchIDPrefix,VchIDYMD,VchNumber, VoucherID, AccountID, SupplierRef," _
                                                   & "SupplierRefDate, DueDate,POSerialNumber, OtherDiscount,OtherCharges,  BillAmount,PurchaseAccountID,CreateLocationId, " _
                                                   & " LocationID,ModifyLocationId,AccountSerialNumber, UserID,isOpening,Narration) " _
                                                   & " values(" & dr.Item("SerialNumber").ToString & ",'" & dr.Item("MemoDate").ToString & "'," _
                                                   & "'" & Replace(VoucherPrefix, "'", "''") & "','" & RandomNumber() & "'," & VoucherNo & "," & IIf(isOpening = 0, 12, 8) & "," & supplierid & "," _
                                                   & "'" & Replace(Mid(dr.Item("BillNo").ToString, 1, 30), "'", "''") & "'," _
                                                   & "'" & dr.Item("BillDate").ToString & "','" & dr.Item("DueDate").ToString & "'," _
                                                   & "" & IIf(IsDBNull(dr.Item("POSerial").ToString), 0, IIf(IsDBNull(dr.Item("POSerial")), 0, dr.Item("POSerial").ToString)) & "," _
                                                   & "" & Val(dr.Item("OtherDiscountAmount").ToString) + Val(dr.Item("BillDiscountAmount").ToString) + (IIf(Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString) < 0, Math.Abs(Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString)), 0)) & "," & IIf(Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString) < 0, 0, Val(dr.Item("OtherCharges").ToString) + Val(dr.Item("PackingCharges").ToString)) & "," & "" _
                                                   & dr.Item("RoundOffAmount") & "," & "" & IIf(isOpening = 0, accountid, 52) & "," & LocationId & "," & IIf(IsMultiLocation = True, MlocationID, 1) & "," & LocationId & ",0," & operatorid & "," & isOpening & ",'Old MemoID: " & Replace(dr("MemoID").ToString, "'", "''") & "')")

                                ProcRow = 4 : fgFR6T(7, 1) = TrsNo : TrsNo += 1
                                CreateLog("TransferPurchaseTransaction -- PurchaseHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & dr("SerialNumber").ToString)
                            Else
                                CreateLog("TransferPurchaseTransaction -- PurchaseHeader data not Saved where  Serial Number : " & dr("SerialNumber").ToString)
                                ErrorPurchaseSrlNo = dr("SerialNumber")
                                isError = 1
                                GoTo LoopNext
                            End If
                        End Try
                    End If

                    ' The cost used for tax amounts is reduced by the bill and other discount
                    ' percentages together. For example, cost 200 with 5% and 5% gives 200 -
                    ' 200*10/100 = 180.
                    CostPriceGst = dr("CostPrice")
                    If Val(dr("BillDiscount")) + Val(dr("OtherDiscount")) > 0 Then
                        CostPriceGst = CostPriceGst - (CostPriceGst * (Val(dr("BillDiscount")) + Val(dr("OtherDiscount"))) / 100)
                    Else
                        CostPriceGst = dr("CostPrice")
                    End If
                    ' Each of the four tax amounts is the discounted cost times the absolute rate
                    ' times the quantity, divided by 100. For example, 180 at 9% for quantity 3
                    ' gives 48.6. The footer's own TaxAmount columns are not used here.
                    ' DiscPercent stores the sum of the two discount percentages.
                    clsDataAccess.InsTableData("insert into PurchaseDetail(SerialNumber, ProductID, ChildID, LocationCode, Quantity, PurchaseCost, SellingRate, WarehouseID, TaxID, TaxRate," _
                                               & "IncludeInRate, TaxID1, TaxRate1, TaxAmount1, TaxID2, TaxRate2, TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, TaxAmount4, POSerialNumber,DiscPercent) " _
                                               & "values(" & dr.Item("SerialNumber").ToString & ",'" & Replace(ProductID, "'", "''") & "', " & "'" & Replace(ChildID, "'", "''") & "','001'," & dr.Item("Quantity") _
                                               & "," & dr.Item("CostPrice") & "," & dr.Item("SellingPrice") & "," & "" & WarehouseID & "," & TaxID & "," & Math.Abs(dr("TaxRate")) & "," & isNegative & "," & TaxID1 & "," & Math.Abs(dr("TaxRate1")) & "," & Val((CostPriceGst * Math.Abs(dr("TaxRate1"))) * dr("Quantity") / 100) & "," & "" & TaxID2 & "," & Math.Abs(dr("TaxRate2")) & "," & Val((CostPriceGst * Math.Abs(dr("TaxRate2"))) * dr("Quantity") / 100) & "," & TaxID3 & "," & Math.Abs(dr("TaxRate3")) & "," & Val((CostPriceGst * Math.Abs(dr("TaxRate3"))) * dr("Quantity") / 100) & "," & "" & TaxID4 & "," & Math.Abs(dr("TaxRate4")) & "," & Val((CostPriceGst * Math.Abs(dr("TaxRate4"))) * dr("Quantity") / 100) & ",0," & Val(dr("BillDiscount")) + Val(dr("OtherDiscount")) & ")")
                    ' Row 8 of the progress grid shows how many detail lines have been written.
                    ProcRow = 8 : fgFR6T(8, 1) = I : I += 1

                Catch ex As Exception
                    ' The header and the lines already written of the failing purchase are deleted
                    ' so that no partial purchase is posted. A failure of those deletes is ignored.
                    ErrorPurchaseSrlNo = dr("SerialNumber")
                    Try
                        ' These deletes go through the FR6 connection, which was reopened before
                        ' the inserts.
                        clsDataAccess.ExecuteDataSet("Delete from PurchaseHeader where SerialNumber=" & ErrorPurchaseSrlNo, FR6Conn)
                        clsDataAccess.ExecuteDataSet("Delete from PurchaseDetail where SerialNumber=" & ErrorPurchaseSrlNo, FR6Conn)
                    Catch ex1 As Exception
                    End Try
                    CreateLog("TransferPurchaseTransaction --  " & ex.Message & "Purchase Serial Number : " & dr("SerialNumber").ToString)
                    isError = 1
                End Try

                ' This is also set after a failed row. The round-off update below then runs
                ' against a header that has just been deleted.
                PreviousSerialNumber = dr("SerialNumber")
                strSql = ""
                ' Runs after every written line of a purchase, so the run after its last line sets
                ' the final value. The value is computed from the header columns as they stand
                ' then. For example, BillAmount 1000, subtotal 900, TaxTotal 90, OtherCharges 5
                ' and OtherDiscount 2 give 1000-900-90-5+2 = 7.
                strSql = "Update PurchaseHeader Set RoundOffAmt=BillAmount - CAST(subtotal AS float)-CAST(TaxTotal AS float)- OtherCharges + OtherDiscount where SerialNumber=" & PreviousSerialNumber
                clsDataAccess.ExecuteDataSet(strSql, FR6Conn)
LoopNext:
            Next

            strSql = ""
            ' The TransactionMaster serial-number counter is set to the value CheckFr6Data
            ' returns, before the purchases are posted to accounts.
            strSql = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(strSql, FR6Conn)
            Footer4.Text = "Transfer Purchase to Account"
            ' Posting runs even when some purchases failed. Only the purchases that remain in FR6
            ' are there to be posted.
            TransferDataToAccount(TransactionEntry.Purchase)
            ds(0) = Nothing
            Footer4.Text = ""
            ProcRow = 9

            ' isError stays 0 only if no row was skipped or rolled back. Any logged row failure
            ' makes the function return False.
            If isError = 0 Then blnError = True Else blnError = False
        Catch ex As Exception
            CreateLog("TransferPurchaseTransaction -- " & ex.Message)
            blnError = False
        End Try
        ' ShrinkDB runs after both the normal path and the outer error path, before the result is
        ' returned.
        ShrinkDB()
        Return blnError
    End Function

End Class

' Copies purchase-return transactions from the FR5 database into the FR6 tables
' PurchaseReturnHeader and PurchaseReturnDetail, then rebalances the headers and posts them to
' accounts. One joined query returns one row per return line, sorted by SerialNumber and then
' ProductID. The loop writes a header on the first row of each SerialNumber and a detail row for
' each row. State carries from row to row: the previous serial, the serial that failed, and the
' running tax totals. Progress rows 10, 11 and 12 of fgFR6T count headers, details and the final
' posting, and the Boolean result is True only when no row failed and no step raised an error.
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


#Region "Transfer Purchase Return Transaction"

    ''' <summary>
    ''' Returns blnError, which is set True only when intErrorFlag stayed 0 through the loop and the
    ''' outer Catch was never reached. Any skipped product, rejected header or failed line makes the
    ''' result False, though the other returns are still written and posted.
    ''' </summary>
    Private Function TransferPurchaseReturnTransaction() As Boolean
        Dim strProductId, strVchIdYMD As String
        Dim dblErrorSlNo, dblOldSlNo As Double
        Dim lngRow As Long
        Dim strQuery As String
        Dim intSupplierId, intLedgerId As Integer
        Dim intOperatorId As Integer
        Dim lngReturnAutoId As Long
        Dim strChildId As String
        Dim strConvVoucherNo() As String
        Dim strVchIdPrefix As String
        Dim intCheckNegative, intIsOpening, intErrorFlag, intOpeningNo As Integer
        Dim strVchNumber As String
        Dim strAccountSerialNumber As String
        Dim intTaxID, intTaxID1, intTaxID2, intTaxID3, intTaxID4 As Integer
        Dim dblSubTotal As Double
        Dim strLocationID6, strWHouse6LocID, strWarehouseID6 As String
        Dim strMultiWarehouseName As String
        Dim dblTaxAmt1, dblTaxAmt2, dblTaxAmt3, dblTaxAmt4 As Double
        Dim dblTaxTot1, dblTaxTot2, dblTaxTot3, dblTaxTot4 As Double
        Try
            dblTaxAmt1 = 0 : dblTaxAmt2 = 0 : dblTaxAmt3 = 0 : dblTaxAmt4 = 0
            dblTaxTot1 = 0 : dblTaxTot2 = 0 : dblTaxTot3 = 0 : dblTaxTot4 = 0

            ' Each connection is closed before it is opened, so Open never meets a connection that
            ' is already open from an earlier step.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0

            ' Rows 10, 11 and 12 are the same progress rows that fgFR6T later updates for headers,
            ' details and posting.
            ProcRow = 10
            ProcCount = 0
            ProcRow = 11
            ProcCount = 0
            ProcRow = 12
            ProcCount = 0

            ' Counts the headers written, starting at 1, and is shown in fgFR6T(10, 1).
            lngReturnAutoId = 1
            intErrorFlag = 0
            ' If Companymaster holds several rows, the last one read sets IsMultiLocation and
            ' CompanyName. A null UseMultiLocation counts as 0.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            For Each dataRow As System.Data.DataRow In ds(0).Tables(0).Rows
                IsMultiLocation = IIf(IsDBNull(dataRow.Item(1)), 0, dataRow.Item(1))
                CompanyName = dataRow.Item(0).ToString
            Next
            ds(0) = Nothing
            strQuery = ""

            ' Footer discounts and charges are regrouped so that neither is negative. For example,
            ' a discount sum of 50 with a charge sum of -20 gives OtherDiscount 70 and
            ' OtherCharges 0. A discount sum of -10 with a charge sum of 30 gives OtherDiscount 0
            ' and OtherCharges 40. Footer values repeat on every line row of the same return.
            strQuery = "SELECT PH.SerialNumber, IsNull(PH.MemoID,'') as MemoID,isNull(PH.VoucherNumber,0) as VoucherNumber, IsNull(PH.MemoDate,'') as MemoDate, " & _
                    "ISNULL(S6.AccountID, 1) AS SupplierCode, ISNULL(W6.WarehouseID, 1) AS WarehouseID6, ISNULL(WL6.LocationID, 1) AS LocationID6, " & _
                    "IsNull(PH.WarehouseID,'0001') as LocationCode,ISNULL(A6.AccountID,4) as AccountCode, isNull(U.UserID,'1') as OperatorCode," & _
                    "IsNull(PH.RecordDate,'') as RecordDate, PD.ProductID, PD.ChildID,PD.Quantity,PD.CostPrice, " & _
                    "IsNull(PD.ExemptedPurchaseValue,0) as ExemptedPurchaseValue , IsNull(PF.RoundOffAmount,0) as RoundOffAmount," & _
                    " isNull(PF.IsDeclReq,0) as IsDeclReq, IsNull(PF.DueDate,MemoDate) as DueDate," & _
                    "isnull(T6.TaxID,1) as TaxID,isNull(PF.TaxRate,0) as TaxRate, isNull(PF.TaxAmount,0) as TaxAmount, " & _
                    "isNull(TM61.AccountID,1) as TaxCode1, isNull(PF.TaxRate1,0) as TaxRate1,  isNull(PF.TaxAmount1,0) as TaxAmount1, " & _
                    "isNull(TM62.AccountID,1) as TaxCode2, isNull(PF.TaxRate2,0) as TaxRate2,  isNull(PF.TaxAmount2,0) as TaxAmount2," & _
                    "isNull(TM63.AccountID,1) as TaxCode3, isNull(PF.TaxRate3,0) as TaxRate3,  isNull(PF.TaxAmount3,0) as TaxAmount3, " & _
                    "isNull(TM64.AccountID,1) as TaxCode4,isNull(PF.TaxRate4,0) as TaxRate4,  isNull(PF.TaxAmount4,0) as TaxAmount4," & _
                    "isnull(PF.SubTotal,0) as SubTotal , (CASE WHEN isNull(PF.BillDiscountAmount,0) + IsNull(PF.OtherDiscountAmount,0) < 0 THEN 0 ELSE isNull(PF.BillDiscountAmount,0)" & _
                    " + IsNull(PF.OtherDiscountAmount,0) END) + (CASE WHEN IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0) < 0 THEN ABS(IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0)) ELSE 0 END) AS" & _
                    " OtherDiscount, (CASE WHEN isNull(PF.BillDiscountAmount,0) + IsNull(PF.OtherDiscountAmount,0) < 0 THEN ABS(isNull(PF.BillDiscountAmount,0)" & _
                    " + IsNull(PF.OtherDiscountAmount,0)) ELSE 0 END) + (CASE WHEN IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0) > 0 THEN ABS(IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0)) ELSE 0 END) AS" & _
                    " OtherCharges, isnull(PF.BillDiscount,0) as BillDiscountPercent, isnull(PF.OtherDiscount,0) as OtherDiscountPercent," & _
                    " isNull(PF.BillDiscountAmount,0) AS BillDiscountAmount, IsNull(PF.OtherDiscountAmount,0) AS OtherDiscountAmount" & _
                    " FROM PurchaseHeaderReturn AS PH INNER JOIN PurchaseDetailReturn AS PD ON PH.SerialNumber = PD.SerialNumber INNER JOIN" & _
                    " PurchaseFooterReturn AS PF ON PH.SerialNumber = PF.SerialNumber "

            ' The appended text brings in the aliases S6, A6, T6, TM61 to TM64, W6 and WL6 that
            ' the select list uses. Where they give null, the ISNULL defaults there apply, such as
            ' supplier 1 and ledger 4.
            strQuery = strQuery + ReturnQueryString("AccountMaster", "PH", "S", "S6", "SupplierCode")
            strQuery = strQuery + ReturnQueryString("AccountMaster", "PH", "A", "A6", "")
            strQuery = strQuery + ReturnQueryString("TaxMaster", "PF", "T", "T6", "")
            strQuery = strQuery + ReturnQueryString("AccountMaster", "PF", "TM1", "TM61", "TaxCode1")
            strQuery = strQuery + ReturnQueryString("AccountMaster", "PF", "TM2", "TM62", "TaxCode2")
            strQuery = strQuery + ReturnQueryString("AccountMaster", "PF", "TM3", "TM63", "TaxCode3")
            strQuery = strQuery + ReturnQueryString("WarehouseMaster", "PH", "W5", "W6", "")
            strQuery = strQuery + ReturnQueryString("WarehouseLocation", "PH", "WL5", "WL6", "")
            strQuery = strQuery + ReturnQueryString("AccountMaster", "PF", "TM4", "TM64", "TaxCode4")
            ' MIN(UserID) picks one user when several share a PrintName, and an unmatched operator
            ' becomes '1'. Only rows with TempID -1 in all three tables and a MemoDate in
            ' GblDateRange are read. The ORDER BY keeps each return's lines adjacent, and both the
            ' once-per-return header and the last-line tax remainder depend on that.
            strQuery = strQuery + " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " + Module1.m_FR6Data + "..UserMaster GROUP BY PrintName) AS U" + _
                    " ON PH.OperatorCode = U.PrintName" + _
                    " WHERE PH.CompanyCode='0001' AND PH.TempID = -1 AND PD.TempID = -1 AND PF.TempID = -1 AND PH.MemoDate " & Module1.GblDateRange & " ORDER BY PH.SerialNumber,PD.ProductID"
            ds(0) = clsDataAccess.ExecuteDataSet(strQuery, FR5Conn)

            ' These are starting values only, because each row overwrites them before they are
            ' used.
            intSupplierId = 1
            intLedgerId = 4
            intOperatorId = 1
            strAccountSerialNumber = 0.0001
            intTaxID = 1 : intTaxID1 = 1 : intTaxID2 = 1 : intTaxID3 = 1 : intTaxID4 = 1
            intOpeningNo = 1
            intIsOpening = 0
            intCheckNegative = 0
            strLocationID6 = 1
            strWarehouseID6 = 1
            strWHouse6LocID = 1
            dblSubTotal = 0.0
            I = 1 : lngRow = 0


            For Each dataRow As System.Data.DataRow In ds(0).Tables(0).Rows
                lngRow = lngRow + 1
                'Code to insert Table PurchaseReturnHeader
                FR5Conn.Close()
                FR6Conn.Close()

                ' With multiple locations, the detail WarehouseID is fixed at 1 and the header
                ' locations come from the row. The FR5 warehouse is taken from the text after "."
                ' in SerialNumber, so a serial of 12.0003 looks up "0003".
                If IsMultiLocation = True Then
                    strWarehouseID6 = 1

                    strLocationID6 = dataRow.Item("LocationID6")
                    strWHouse6LocID = 1

                    If ReturnFieldNameFromFR5(dataRow.Item("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        strMultiWarehouseName = ReturnFieldNameFromFR5(dataRow.Item("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0).Item("WarehouseName").ToString

                        ' A warehouse named "[NONE]" maps to location 1. Any other name is looked
                        ' up by LocationName in the FR6 LocationMaster. A value of -1 in either
                        ' location is then replaced by 1.
                        If strMultiWarehouseName = "[NONE]" Then
                            strWHouse6LocID = 1
                        Else
                            strWHouse6LocID = ReturnFieldIdFromFR6(strMultiWarehouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If

                    If strLocationID6 = -1 Then
                        strLocationID6 = 1
                    End If

                    If strWHouse6LocID = -1 Then
                        strWHouse6LocID = 1
                    End If
                Else
                    ' With a single location, only the warehouse comes from the query. The
                    ' header's LocationID is written as 1 through the IIf in the insert.
                    strWarehouseID6 = dataRow.Item("WarehouseID6")
                End If

                intSupplierId = dataRow("SupplierCode") : intLedgerId = dataRow("AccountCode") : intOperatorId = dataRow("OperatorCode").ToString

                strProductId = dataRow("ProductId")

                ' The row is skipped before any insert and before dblOldSlNo is set. If it was the
                ' first row of a return, the next row of that return writes the header instead.
                If strProductId = "" Or strProductId Is Nothing Then
                    CreateLog("TransferPurchaseReturnTransaction --  No Data found for product : " & dataRow("ProductId"))
                    intErrorFlag = 1
                    Continue For
                End If

                strChildId = dataRow("ChildID").ToString

                ' A negative TaxRate marks the line as IncludeInRate = 1. All rates are stored as
                ' absolute values.
                If dataRow("TaxRate") < 0 Then
                    intCheckNegative = 1
                Else
                    intCheckNegative = 0
                End If

                ' An "OPENING" memo is numbered in sequence from intOpeningNo, with the prefix
                ' "OPENING". For a MemoID with "/", the last part is the number. With exactly four
                ' parts, such as "PR/A/X/17", the prefix is "PR/A" and VchIDYMD comes from
                ' MemoDate. Otherwise the prefix is everything before the last "/", so "PR/17"
                ' gives "PR".
                If dataRow("MemoID").ToString = "OPENING" Then
                    strVchNumber = intOpeningNo
                    strVchIdPrefix = "OPENING"
                    strVchIdYMD = ""
                    intOpeningNo = intOpeningNo + 1
                    intIsOpening = 1
                Else
                    intIsOpening = 0
                    If InStr(dataRow("MemoID"), "/") > 0 Then
                        strConvVoucherNo = dataRow.Item("MemoID").ToString.Split("/")
                        strVchNumber = strConvVoucherNo(UBound(strConvVoucherNo))
                        If UBound(strConvVoucherNo) = 3 Then
                            strVchIdPrefix = strConvVoucherNo(0) & "/" & strConvVoucherNo(1)
                            strVchIdYMD = GetYMD(dataRow.Item("MemoDate").ToString, "Daily")
                        Else
                            ' The prefix is everything before the last "/". For example, "A/B/9"
                            ' has length 5 and the number "9", so it keeps the first 5 - 1 - 1 = 3
                            ' characters, "A/B".
                            strVchIdPrefix = Mid(dataRow("MemoID").ToString, 1, Len(dataRow("MemoID").ToString) - Len(strVchNumber) - 1)
                            strVchIdYMD = ""
                        End If
                    Else
                        ' A MemoID with no "/" is used whole as the voucher number, with an empty
                        ' prefix.
                        strVchNumber = dataRow.Item("MemoID").ToString
                        strVchIdPrefix = ""
                        strVchIdYMD = ""
                    End If
                End If

                ' This case happens when MemoID ends in "/", such as "PR/", or is empty. The
                ' voucher number then becomes 1 and VchIDYMD takes RandomNumber().
                If strVchNumber = "" Then
                    strVchIdYMD = RandomNumber()
                    strVchNumber = 1
                    CreateLog("TransferPurchaseReturnTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & dataRow("SerialNumber").ToString)
                End If

                intTaxID = dataRow("TaxID") : intTaxID1 = dataRow("TaxCode1") : intTaxID2 = dataRow("TaxCode2") : intTaxID3 = dataRow("TaxCode3") : intTaxID4 = dataRow("TaxCode4")

                strAccountSerialNumber = dataRow("VoucherNumber").ToString & ".0001"

                FR5Conn.Open()
                FR6Conn.Open()
                Try
                    ' Once any row of a return fails, its remaining rows are skipped. GoTo NextRow
                    ' also bypasses the dblOldSlNo update below.
                    If dblErrorSlNo = dataRow("SerialNumber") Then
                        GoTo NextRow
                    End If
                    ' A SerialNumber different from the last processed row starts a new return.
                    ' The four footer tax amounts are loaded as the totals to split across its
                    ' lines, and the header is inserted. VoucherID is fixed at 13 and
                    ' POSerialNumber and AccountSerialNumber are written as 0. RoundOffAmount goes
                    ' to BillAmount, and the original MemoID is kept in Narration. Single quotes
                    ' are doubled in the text values.
                    If dblOldSlNo <> dataRow("SerialNumber") Then
                        dblTaxTot1 = Val(dataRow("TaxAmount1")) : dblTaxTot2 = Val(dataRow("TaxAmount2")) : dblTaxTot3 = Val(dataRow("TaxAmount3")) : dblTaxTot4 = Val(dataRow("TaxAmount4"))
                        Try
                            clsDataAccess.InsTableData("insert into PurchaseReturnHeader(SerialNumber, VoucherDate, VchIDPrefix,VchIDYMD,VchNumber, VoucherID, AccountID, POSerialNumber,OtherDiscount, OtherCharges, " & _
                          " BillAmount,PurchaseAccountID,CreateLocationId, " & _
                          " LocationID,ModifyLocationId,AccountSerialNumber, UserID,Narration) " & _
                          " values(" & dataRow("SerialNumber").ToString & ",'" & dataRow("MemoDate").ToString & "','" & Replace(strVchIdPrefix, "'", "''") & "','" & Replace(strVchIdYMD, "'", "''") & "'," & strVchNumber & ", 13," & intSupplierId & ",0," & Val(dataRow("OtherDiscount").ToString) & "," & Val(dataRow("OtherCharges").ToString) & "," & dataRow("RoundOffAmount") & "," & intLedgerId & "," & strWHouse6LocID & "," & IIf(IsMultiLocation, strLocationID6, 1) & "," & strWHouse6LocID & ",0," & intOperatorId & ",'Old MemoID: " & Replace(dataRow("MemoID").ToString, "'", "''") & "')")
                            ProcRow = 10
                            ' The running header count is shown on progress row 10.
                            fgFR6T(10, 1) = lngReturnAutoId
                            lngReturnAutoId = lngReturnAutoId + 1
                        Catch ex As Exception
                            ' Only a unique duplicate-key error is retried, once, with
                            ' RandomNumber() as VchIDYMD. Any other error skips the whole return
                            ' and makes the result False.
                            If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                                ' If this retry also throws, the exception leaves this Catch and
                                ' reaches the outer Catch of this row. That Catch deletes the
                                ' return and marks its serial as failed.
                                clsDataAccess.InsTableData("insert into PurchaseReturnHeader(SerialNumber, VoucherDate, VchIDPrefix,VchIDYMD,VchNumber, VoucherID, AccountID, POSerialNumber,OtherDiscount, OtherCharges, " & _
                          " BillAmount,PurchaseAccountID,CreateLocationId, " & _
                          " LocationID,ModifyLocationId,AccountSerialNumber, UserID,Narration) " & _
                          " values(" & dataRow("SerialNumber").ToString & ",'" & dataRow("MemoDate").ToString & "','" & Replace(strVchIdPrefix, "'", "''") & "','" & RandomNumber() & "'," & strVchNumber & ", 13," & intSupplierId & ",0," & Val(dataRow("OtherDiscount").ToString) & "," & Val(dataRow("OtherCharges").ToString) & "," & dataRow("RoundOffAmount") & "," & intLedgerId & "," & strWHouse6LocID & "," & IIf(IsMultiLocation, strLocationID6, 1) & "," & strWHouse6LocID & ",0," & intOperatorId & ",'Old MemoID: " & Replace(dataRow("MemoID").ToString, "'", "''") & "')")
                                ProcRow = 10
                                fgFR6T(10, 1) = lngReturnAutoId
                                lngReturnAutoId = lngReturnAutoId + 1
                                CreateLog("TransferPurchaseReturnTransaction -- PurchaseReturnHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & dataRow("SerialNumber").ToString)
                            Else
                                CreateLog("TransferPurchaseReturnTransaction -- PurchaseReturnHeader data not Saved where  Serial Number : " & dataRow("SerialNumber").ToString)
                                dblErrorSlNo = dataRow("SerialNumber")
                                intErrorFlag = 1
                                ' Jumping to NextRow skips the detail insert, so no line of this
                                ' return is written.
                                GoTo NextRow
                            End If
                        End Try
                    End If
                    ' The line value is cost times quantity, cut by this line's share of the bill
                    ' and other discounts. For example, cost 10 times quantity 5 gives 50. With
                    ' discounts of 20 on a SubTotal of 200, 50 - 50 * 20 / 200 = 45.
                    dblSubTotal = dataRow("CostPrice") * dataRow("Quantity")
                    If Val(dataRow("BillDiscountAmount")) + Val(dataRow("OtherDiscountAmount")) > 0 Then
                        dblSubTotal = dblSubTotal - (dblSubTotal * (Val(dataRow("BillDiscountAmount")) + Val(dataRow("OtherDiscountAmount"))) / Val(dataRow("SubTotal")))
                    End If

                    dblTaxAmt1 = 0 : dblTaxAmt2 = 0 : dblTaxAmt3 = 0 : dblTaxAmt4 = 0
                    ' When TaxAmount is 0, all four line tax amounts stay 0. Otherwise each line
                    ' except the last gets its rate applied, rounded to 2 places and subtracted
                    ' from the running total, and the last line takes what remains. For example, a
                    ' footer tax of 5.00 at 5% on lines of 33.33 and 66.67 gives 1.67, then 3.33,
                    ' so the lines add up exactly to the footer.
                    If dataRow("TaxAmount") <> 0 Then
                        ' lngRow has already been incremented, so Rows(lngRow) is the row after
                        ' this one. If that row is missing or belongs to another SerialNumber,
                        ' this is the return's last line.
                        If ds(0).Tables(0).Rows.Count > lngRow Then
                            If dataRow("SerialNumber") = ds(0).Tables(0).Rows(lngRow).Item("SerialNumber") Then
                                dblTaxAmt1 = FormatNumber(Val(dblSubTotal * Math.Abs(dataRow("TaxRate1")) / 100), 2)
                                dblTaxAmt2 = FormatNumber(Val(dblSubTotal * Math.Abs(dataRow("TaxRate2")) / 100), 2)
                                dblTaxAmt3 = FormatNumber(Val(dblSubTotal * Math.Abs(dataRow("TaxRate3")) / 100), 2)
                                dblTaxAmt4 = FormatNumber(Val(dblSubTotal * Math.Abs(dataRow("TaxRate4")) / 100), 2)

                                dblTaxTot1 = dblTaxTot1 - dblTaxAmt1
                                dblTaxTot2 = dblTaxTot2 - dblTaxAmt2
                                dblTaxTot3 = dblTaxTot3 - dblTaxAmt3
                                dblTaxTot4 = dblTaxTot4 - dblTaxAmt4
                            Else
                                dblTaxAmt1 = dblTaxTot1
                                dblTaxAmt2 = dblTaxTot2
                                dblTaxAmt3 = dblTaxTot3
                                dblTaxAmt4 = dblTaxTot4
                            End If
                        Else
                            dblTaxAmt1 = dblTaxTot1
                            dblTaxAmt2 = dblTaxTot2
                            dblTaxAmt3 = dblTaxTot3
                            dblTaxAmt4 = dblTaxTot4
                        End If
                    End If

                    ' LocationCode is always '001', SellingRate is 0 and POSerialNumber is 0.
                    ' DiscPercent is the sum of the bill and other discount percents.
                    ' strWarehouseID6 is 1 whenever multiple locations are in use.
                    clsDataAccess.InsTableData("insert into PurchaseReturnDetail(SerialNumber, ProductID, ChildID, LocationCode, Quantity, PurchaseCost, SellingRate, WarehouseID, TaxID, TaxRate," & _
                    "IncludeInRate, TaxID1, TaxRate1, TaxAmount1, TaxID2, TaxRate2, TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, TaxAmount4, POSerialNumber,DiscPercent) " & _
                    "values(" & dataRow("SerialNumber").ToString & ",'" & Replace(strProductId, "'", "''") & "', " & "'" & Replace(strChildId, "'", "''") & "','001'," & dataRow.Item("Quantity") & "," & dataRow.Item("CostPrice") & ",0," & strWarehouseID6 & "," & intTaxID & "," & Math.Abs(dataRow.Item("TaxRate")) & "," & intCheckNegative & "," & intTaxID1 & "," & Math.Abs(dataRow.Item("TaxRate1")) & "," & dblTaxAmt1 & "," & intTaxID2 & "," & Math.Abs(dataRow.Item("TaxRate2")) & "," & dblTaxAmt2 & "," & intTaxID3 & "," & Math.Abs(dataRow.Item("TaxRate3")) & "," & dblTaxAmt3 & "," & intTaxID4 & "," & Math.Abs(dataRow.Item("TaxRate4")) & "," & dblTaxAmt4 & ",0," & Val(dataRow("BillDiscountPercent")) + Val(dataRow("OtherDiscountPercent")) & ")")
                    ProcRow = 11
                    ' The running detail count is shown on progress row 11.
                    fgFR6T(11, 1) = I
                    I = I + 1
                Catch ex As Exception
                    ' The header and the lines already written of the failed return are deleted,
                    ' and dblErrorSlNo makes its later rows skip.
                    dblErrorSlNo = dataRow("SerialNumber")
                    clsDataAccess.ExecuteDataSet("Delete from PurchaseReturnHeader where SerialNumber=" & dblErrorSlNo, FR6Conn)
                    clsDataAccess.ExecuteDataSet("Delete from PurchaseReturnDetail where SerialNumber=" & dblErrorSlNo, FR6Conn)
                    CreateLog("TransferPurchaseReturnTransaction --  " & ex.Message & "PurchaseReturn Serial Number : " & dataRow("SerialNumber").ToString)
                    intErrorFlag = 1
                End Try

                ' This line is reached after a successful insert and also after the Catch above. A
                ' row that failed therefore still counts as the previous serial, and dblErrorSlNo
                ' keeps the rest of that return skipped.
                dblOldSlNo = dataRow("SerialNumber")
NextRow:
            Next
            ds(0) = Nothing
            Dim strQry As String = ""

            ' Triggers stay off through the balancing update and the posting to accounts, and are
            ' turned back on after TransferDataToAccount returns, or in the Catch below if a step
            ' fails.
            strQry = "DISABLE TRIGGER ALL ON PurchaseReturnHeader"
            clsDataAccess.ExecuteDataSet(strQry, FR6Conn)

            ' This statement has no WHERE, so every row in PurchaseReturnHeader is rebalanced, not
            ' only those from this run. The gap BillAmount - subtotal - TaxTotal - OtherCharges +
            ' OtherDiscount goes into OtherCharges when it is positive, or into OtherDiscount when
            ' it is negative. For example, 1000 - 900 - 90 - 5 + 0 = 5 raises OtherCharges from 5
            ' to 10, which brings the gap to 0. A row that is already balanced stays unchanged.
            strQry = "UPDATE PurchaseReturnHeader SET OtherCharges = OtherCharges + (CASE WHEN(BillAmount - CAST(subtotal" & _
                    " AS float)-CAST(TaxTotal AS float) - OtherCharges + OtherDiscount) > 0 THEN (BillAmount - CAST(subtotal AS float)-CAST(TaxTotal" & _
                    " AS float)- OtherCharges + OtherDiscount) ELSE 0 END), OtherDiscount = OtherDiscount + (CASE WHEN (BillAmount - CAST(subtotal AS" & _
                    " float)-CAST(TaxTotal AS float)- OtherCharges + OtherDiscount) < 0 THEN ABS(BillAmount - CAST(subtotal AS float)-CAST(TaxTotal" & _
                    " AS float)- OtherCharges + OtherDiscount) ELSE 0 END)"

            clsDataAccess.ExecuteDataSet(strQry, FR6Conn)

            ' AutoNumber's LastNumber for TransactionMaster.SerialNumber is set from CheckFr6Data
            ' before the posting step.
            strQry = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(strQry, FR6Conn)

            Footer4.Text = "Transfer Purchase Return to Account"

            ' Posting runs even when some rows failed, so every return that was written still
            ' reaches the accounts.
            TransferDataToAccount(TransactionEntry.PurchaseReturn)

            strQry = "ENABLE TRIGGER ALL ON PurchaseReturnHeader"
            clsDataAccess.ExecuteDataSet(strQry, FR6Conn)
            ds(0) = Nothing
            Footer4.Text = ""

            ' Progress row 12 marks the posting stage.
            ProcRow = 12
            ' Any row failure sets intErrorFlag, so the result is False.
            If intErrorFlag = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            ' Any error outside the per-row Try, such as a failed query, a lookup, the rebalancing
            ' update or the posting, ends the transfer here. Triggers are switched back on, a
            ' failure while doing so is ignored, and the result is False.
            CreateLog("TransferPurchaseReturnTransaction -- " & ex.Message)
            Try
                clsDataAccess.ExecuteDataSet("ENABLE TRIGGER ALL ON PurchaseReturnHeader", FR6Conn)
            Catch ex1 As Exception
            End Try
            blnError = False
        End Try
        ' ShrinkDB runs on both the success path and the error path before the result is returned.
        ShrinkDB()
        Return blnError
    End Function


#End Region

End Class

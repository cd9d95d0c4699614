Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraEditors
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Returns True only when ErrCode is still 0 after the loop and no exception reached the outer
    ''' Catch. A failed purchase is logged and rolled back, but the other purchases are still
    ''' transferred and posted.
    ''' </summary>
    Private Function TransferPurchaseTransaction() As Boolean
        Dim strSQL As String
        Dim FailedSerialNumber As Double, PreviousSerialNumber As Double
        Dim DblTaxAmount1 As Double, DblTaxAmount2 As Double, DblTaxAmount3 As Double, DblTaxAmount4 As Double
        Dim DblIgst As Double, DblCgst As Double, DblSgst As Double, DblCess As Double
        Dim ErrCode As Integer, TaxID As Integer, TaxCode1 As Integer, TaxCode2 As Integer, TaxCode3 As Integer, TaxCode4 As Integer
        Dim WarehouseId6 As String
        Dim vchNumber As String, VoucherPrefix As String, VoucherYMD As String
        Dim intvoucherNumber As Integer
        Dim IsOpening As Integer
        Dim IsExempted As Integer
        Dim SupplierCode As Integer, AccountCode As Integer, OperatorCode As Integer
        Dim CostRate As Double
        Dim ProductCode As String, BatchId As String
        Dim LocationId6 As String
        Dim lngvoucherSerial As Long
        Dim SplitArray As String()
        Dim DestLocationId As String, ActualWarehouseName As String
        Dim AccountSerialNumber As String
        Dim SerialNumberDouble As String
        Try
            DblTaxAmount1 = 0
            DblTaxAmount2 = 0
            DblTaxAmount3 = 0
            DblTaxAmount4 = 0
            DblIgst = 0
            DblCgst = 0
            DblSgst = 0
            DblCess = 0

            ' Closing before opening lets the method start whether or not an earlier step left
            ' either connection open.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ' ds(0) is reused as the working data set: first for the company row, then for the
            ' purchase lines, and it is cleared after each use.
            ds(0) = Nothing
            gblImageId = 0
            ' ProcRow and ProcCount are reset for each of the three progress rows used here: 7 for
            ' headers, 8 for lines and 9 for the finished step.
            ProcRow = 7
            ProcCount = 0
            ProcRow = 8
            ProcCount = 0
            ProcRow = 9
            ProcCount = 0
            lngvoucherSerial = 1
            ' Only the last Companymaster row counts, because each iteration overwrites
            ' IsMultiLocation and CompanyName. A null UseMultiLocation reads as 0, which means
            ' single-location mode.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            For Each row As DataRow In ds(0).Tables(0).Rows

                IsMultiLocation = IIf(IsDBNull(row(1)), 0, row(1))
                CompanyName = row(0).ToString
                I = I + 1
            Next
            ds(0) = Nothing
            Dim strqry As String
            strqry = ""
            ' Gives one row per purchase line, carrying its header and footer values, with
            ' defaults for nulls: 1 for unmapped ids, 4 for the purchase account and '0001' for
            ' warehouses. A negative discount total is moved into OtherCharges, and a negative
            ' packing-plus-other total is moved into OtherDiscount. For example, discounts of -10
            ' and charges of 25 give OtherDiscount 0 and OtherCharges 35.
            strqry = "SELECT PH.SerialNumber, IsNull(PH.MemoID,'') as MemoID,isNull(PH.VoucherNumber,0) as VoucherNumber, IsNull(PH.MemoDate,'') as MemoDate, ISNULL(S6.AccountID, 1) AS SupplierCode, IsNull(PH.BillNo,'') as BillNo, IsNull(PH.BillDate,'') as BillDate, IsNull(PH.ChallanNo,'') as ChallanNo, ISNULL(W6.WarehouseID, 1) AS WarehouseID6, ISNULL(WL6.LocationID, 1) AS LocationID6, IsNull(PH.ChallanDate,'') as ChallanDate, IsNull(PH.WarehouseID,'0001') as LocationCode,ISNULL(A6.AccountID,4) as AccountCode, isNull(U.UserID,'1') as OperatorCode,IsNull(PH.RecordDate,'') as RecordDate, PD.ProductID, PD.ChildID,PD.Quantity, IsNull(PD.WarehouseID,'0001') as WarehouseID , PD.CostPrice, PD.SellingPrice, IsNull(PD.Remarks,'') as Remarks,IsNull(PD.POSerial,0) as POSerial,IsNull(PD.ExemptedPurchaseValue,0) as ExemptedPurchaseValue , IsNull(PF.RoundOffAmount,0) as RoundOffAmount, isNull(PF.IsDeclReq,0) as IsDeclReq, IsNull(PF.DueDate,MemoDate) as DueDate,isnull(T6.TaxID,1) as TaxID,isNull(PF.TaxRate,0) as TaxRate,isNull(PF.TaxAmount,0) as TaxAmount, isNull(TM61.AccountID,1) as TaxCode1, isNull(PF.TaxRate1,0) as TaxRate1, isNull(PF.TaxAmount1,0) as TaxAmount1, isNull(TM62.AccountID,1) as TaxCode2, isNull(PF.TaxRate2,0) as TaxRate2, isNull(PF.TaxAmount2,0) as TaxAmount2,isNull(TM63.AccountID,1) as TaxCode3, isNull(PF.TaxRate3,0) as TaxRate3, isNull(PF.TaxAmount3,0) as TaxAmount3, isNull(TM64.AccountID,1) as TaxCode4,isNull(PF.TaxRate4,0) as TaxRate4, isNull(PF.TaxAmount4,0) as TaxAmount4, isNull(PF.SubTotal,0) as SubTotal, (CASE WHEN isNull(PF.BillDiscountAmount,0) + IsNull(PF.OtherDiscountAmount,0) < 0 THEN 0 ELSE isNull(PF.BillDiscountAmount,0) + IsNull(PF.OtherDiscountAmount,0) END) + (CASE WHEN IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0) < 0 THEN ABS(IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0)) ELSE 0 END) AS OtherDiscount, (CASE WHEN isNull(PF.BillDiscountAmount,0) + IsNull(PF.OtherDiscountAmount,0) < 0 THEN ABS(isNull(PF.BillDiscountAmount,0) + IsNull(PF.OtherDiscountAmount,0)) ELSE 0 END) + (CASE WHEN IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0) > 0 THEN ABS(IsNull(PF.PackingCharges,0) + IsNull(PF.OtherCharges,0)) ELSE 0 END) AS OtherCharges, isnull(PF.BillDiscount,0) as BillDiscountPercent, isnull(PF.OtherDiscount,0) as OtherDiscountPercent, isNull(PF.BillDiscountAmount,0) AS BillDiscountAmount, IsNull(PF.OtherDiscountAmount,0) AS OtherDiscountAmount FROM PurchaseHeader AS PH INNER JOIN PurchaseDetail AS PD ON PH.SerialNumber = PD.SerialNumber INNER JOIN PurchaseFooter AS PF ON PH.SerialNumber = PF.SerialNumber "
            ' The select list uses the aliases S6, A6, T6, TM61 to TM64, W6 and WL6, so each of
            ' them must be defined by one of these appended ReturnQueryString clauses.
            strqry &= ReturnQueryString("AccountMaster", "PH", "S", "S6", "SupplierCode")
            strqry &= ReturnQueryString("AccountMaster", "PH", "A", "A6", "")
            strqry &= ReturnQueryString("TaxMaster", "PF", "T", "T6", "")
            strqry &= ReturnQueryString("AccountMaster", "PF", "TM1", "TM61", "TaxCode1")
            strqry &= ReturnQueryString("AccountMaster", "PF", "TM2", "TM62", "TaxCode2")
            strqry &= ReturnQueryString("AccountMaster", "PF", "TM3", "TM63", "TaxCode3")
            strqry &= ReturnQueryString("WarehouseMaster", "PH", "W5", "W6", "")
            strqry &= ReturnQueryString("WarehouseLocation", "PH", "WL5", "WL6", "")

            strqry &= ReturnQueryString("AccountMaster", "PF", "TM4", "TM64", "TaxCode4")
            ' An operator is matched by print name to the lowest UserID carrying that name in the
            ' m_FR6Data UserMaster. Rows with TempId 1 in any of the three tables are left out.
            ' Ordering by SerialNumber keeps each purchase's lines adjacent, which the
            ' write-header-once and last-line tax logic below rely on.
            strqry &= " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & "..UserMaster GROUP BY PrintName) AS U ON PH.OperatorCode = U.PrintName WHERE PH.CompanyCode='0001' AND pd.TempId<>1 and ph.tempid<>1 and pf.tempid<>1 AND PH.MemoDate " & GblDateRange & " ORDER BY PH.SerialNumber,PD.ProductID,PD.SrlNo "

            ds(0) = clsDataAccess.ExecuteDataSet(strqry, FR5Conn)

            ' These are defaults before the loop, and each row overwrites most of them.
            ' intvoucherNumber is the exception: it keeps counting OPENING vouchers across rows.
            SupplierCode = 1
            AccountCode = 4
            OperatorCode = 1
            TaxID = 1
            TaxCode1 = 1
            TaxCode2 = 1
            TaxCode3 = 1
            TaxCode4 = 1
            intvoucherNumber = 1
            IsOpening = 0
            IsExempted = 0
            AccountSerialNumber = 0.0001
            LocationId6 = 1
            WarehouseId6 = 1
            ErrCode = 0
            DestLocationId = 1
            CostRate = 0

            I = 1
            ' intI is the 1-based position of the current row, so Rows(intI) in the 0-based table
            ' is the next row for the lookahead below.
            Dim intI As Long = 0
            For Each rowTransaction As DataRow In ds(0).Tables(0).Rows
                intI = intI + 1
                ' Each row starts with both connections closed, and they are reopened before the
                ' inserts. A row skipped by Continue For leaves them open until the next iteration
                ' closes them.
                FR5Conn.Close()
                FR6Conn.Close()
                ' In multi-location mode, lines go to warehouse 1, and the destination location
                ' comes from the FR5 warehouse named by the serial, matched by name to an FR6
                ' LocationMaster row. Otherwise the mapped WarehouseID6 is used and the location
                ' columns stay at 1.
                If IsMultiLocation = True Then
                    WarehouseId6 = 1
                    LocationId6 = rowTransaction("LocationID6")
                    DestLocationId = 1

                    ' Split(".")(1) takes the text after the decimal point of SerialNumber as the
                    ' FR5 WareHouseID, for example 0001 from 25.0001. A serial without a
                    ' fractional part throws here, outside the inner Try, so the outer Catch ends
                    ' the whole transfer.
                    If Me.ReturnFieldNameFromFR5(rowTransaction("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        ActualWarehouseName = Me.ReturnFieldNameFromFR5(rowTransaction("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        If ActualWarehouseName = "[NONE]" Then
                            DestLocationId = 1
                        Else
                            DestLocationId = ReturnFieldIdFromFR6(ActualWarehouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If
                    ' A value of -1 from either lookup is replaced by 1, the same default used for
                    ' unmatched ids.
                    If LocationId6 = -1 Then LocationId6 = 1
                    If DestLocationId = -1 Then DestLocationId = 1
                Else
                    WarehouseId6 = rowTransaction("WarehouseID6")
                End If

                ' OperatorCode arrives as text from the UserID join and is converted to Integer on
                ' assignment.
                SupplierCode = rowTransaction("SupplierCode")
                AccountCode = rowTransaction("AccountCode")
                OperatorCode = rowTransaction("OperatorCode").ToString
                ProductCode = rowTransaction("ProductId")
                BatchId = rowTransaction("ChildID").ToString

                ' A negative footer TaxRate marks the purchase as exempt. The flag goes into
                ' IncludeInRate, and the rates themselves are always written as absolute values.
                If Val(rowTransaction("TaxRate").ToString) < 0 Then
                    IsExempted = 1
                Else
                    IsExempted = 0
                End If
                ' OPENING memos take sequential numbers with prefix OPENING and are written with
                ' VoucherID 8 and purchase account 52. The counter moves on every line, so a
                ' multi-line opening purchase skips numbers.
                If rowTransaction("MemoID").ToString = "OPENING" Then
                    vchNumber = intvoucherNumber
                    VoucherPrefix = "OPENING"
                    VoucherYMD = ""

                    intvoucherNumber = intvoucherNumber + 1
                    IsOpening = 1
                Else
                    IsOpening = 0
                    ' The text after the last "/" is the voucher number. With four parts, the
                    ' first two form the prefix and VchIDYMD comes from MemoDate, so AB/CD/XY/15
                    ' gives prefix AB/CD and number 15. Any other part count keeps everything
                    ' before the last "/" as the prefix, so AB/15 gives prefix AB.
                    If InStr(rowTransaction("MemoID"), "/") > 0 Then
                        SplitArray = rowTransaction("MemoID").ToString.Split("/")
                        vchNumber = SplitArray(UBound(SplitArray))
                        If UBound(SplitArray) = 3 Then

                            VoucherPrefix = SplitArray(0) & "/" & SplitArray(1)
                            VoucherYMD = GetYMD(rowTransaction("MemoDate").ToString, "Daily")
                        Else
                            VoucherPrefix = Mid(rowTransaction("MemoID").ToString, 1, Len(rowTransaction("MemoID").ToString) - Len(vchNumber) - 1)
                            VoucherYMD = ""
                        End If
                    Else
                        ' Without a "/", the whole MemoID becomes the number, and the prefix and
                        ' VchIDYMD stay empty.
                        vchNumber = rowTransaction("MemoID").ToString
                        VoucherPrefix = ""
                        VoucherYMD = ""
                    End If

                End If
                ' An empty voucher number, such as from a MemoID ending in "/", becomes 1 with a
                ' random VoucherYMD.
                If vchNumber = "" Then
                    VoucherYMD = RandomNumber()
                    vchNumber = 1
                    CreateLog("TransferPurchaseTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & rowTransaction("SerialNumber").ToString)
                End If
                TaxID = rowTransaction("TaxID")
                TaxCode1 = rowTransaction("TaxCode1")
                TaxCode2 = rowTransaction("TaxCode2")
                TaxCode3 = rowTransaction("TaxCode3")
                TaxCode4 = rowTransaction("TaxCode4")
                AccountSerialNumber = rowTransaction("VoucherNumber").ToString & ".0001"


                FR5Conn.Open()
                FR6Conn.Open()
                ' A line with no product is logged and not written, and it also skips the header
                ' logic. If it is a purchase's first line, the header is written by the next line
                ' of that purchase that has a product.
                If ProductCode = "" Or ProductCode Is Nothing Then
                    CreateLog("TransferPurchaseTransaction --  No Data found for product : " & rowTransaction("ProductId"))
                    ErrCode = 1
                Else
                    Try
                        ' FailedSerialNumber holds the last purchase that failed. Its later lines
                        ' are skipped, which works only because a purchase's lines are adjacent.
                        If FailedSerialNumber = rowTransaction("SerialNumber") Then
                            Continue For

                        End If
                        ' The header is written only on a purchase's first line. The footer tax
                        ' totals are loaded here as remainders, which the lines below draw down.
                        If PreviousSerialNumber <> rowTransaction("SerialNumber") Then
                            DblIgst = Val(rowTransaction("TaxAmount1"))
                            DblCgst = Val(rowTransaction("TaxAmount2"))
                            DblSgst = Val(rowTransaction("TaxAmount3"))
                            DblCess = Val(rowTransaction("TaxAmount4"))
                            Try
                                ' VoucherID is 12 for normal purchases and 8 for opening ones.
                                ' BillNo is cut to 30 characters, quotes in text values are
                                ' doubled, and AccountSerialNumber is written as 0.
                                clsDataAccess.InsTableData("insert into PurchaseHeader(SerialNumber, VoucherDate, VchIDPrefix,VchIDYMD,VchNumber, VoucherID, AccountID, SupplierRef,SupplierRefDate, DueDate,POSerialNumber, OtherDiscount,OtherCharges, " &
                                 " BillAmount,PurchaseAccountID,CreateLocationId, " &
                                 " LocationID,ModifyLocationId,AccountSerialNumber, UserID,isOpening,Narration)  values(" & rowTransaction("SerialNumber").ToString & ",'" & Replace(rowTransaction("MemoDate").ToString, "'", "''") & "'," & _
                                                               "'" & Replace(VoucherPrefix, "'", "''") & "','" & Replace(VoucherYMD, "'", "''") & "','" & Replace(vchNumber, "'", "''") & "'," & IIf(IsOpening = 0, 12, 8) & "," & SupplierCode & ",'" & Replace(Mid(rowTransaction("BillNo").ToString, 1, 30), "'", "''") & "', '" & Replace(rowTransaction("BillDate").ToString, "'", "''") & "','" & Replace(rowTransaction("DueDate").ToString, "'", "''") & "','" & Replace(IIf(IsDBNull(rowTransaction("POSerial").ToString), 0, IIf(IsDBNull(rowTransaction("POSerial")), 0, rowTransaction("POSerial").ToString)).ToString, "'", "''") & "'," & Val(rowTransaction("OtherDiscount").ToString) & "," & Val(rowTransaction("OtherCharges").ToString) & "," & _
                                                                                   "" & rowTransaction("RoundOffAmount") & "," & "" & IIf(IsOpening = 0, AccountCode, 52) & "," & DestLocationId & "," & IIf(IsMultiLocation, LocationId6, 1) & "," & DestLocationId & ",0" & "," & OperatorCode & "," & IsOpening & ",'" & "Old MemoID: " & Replace(rowTransaction("MemoID").ToString, "'", "''") & "')")
                                ' lngvoucherSerial counts the headers written and is shown in
                                ' column 1 of grid row 7.
                                ProcRow = 7
                                fgFR6T.Item(7, 1) = lngvoucherSerial
                                lngvoucherSerial = lngvoucherSerial + 1

                            Catch ex As Exception
                                ' A duplicate key on the header is retried once with a random
                                ' VchIDYMD in place of VoucherYMD. If the retry fails, control
                                ' passes to the outer Catch, which deletes the header and logs the
                                ' error.
                                If ex.Message.ToLower().Contains("unique") And ex.Message.Contains("duplicate key") Then
                                    clsDataAccess.InsTableData("insert into PurchaseHeader(SerialNumber, VoucherDate, VchIDPrefix,VchIDYMD,VchNumber, VoucherID, AccountID, SupplierRef,SupplierRefDate, DueDate,POSerialNumber, OtherDiscount,OtherCharges, " &
                                 " BillAmount,PurchaseAccountID,CreateLocationId, " &
                                 " LocationID,ModifyLocationId,AccountSerialNumber, UserID,isOpening,Narration)  values(" & rowTransaction("SerialNumber").ToString & ",'" & Replace(rowTransaction("MemoDate").ToString, "'", "''") & "'," & _
                                                               "'" & Replace(VoucherPrefix, "'", "''") & "','" & Replace(RandomNumber(), "'", "''") & "','" & Replace(vchNumber, "'", "''") & "'," & IIf(IsOpening = 0, 12, 8) & "," & SupplierCode & ",'" & Replace(Mid(rowTransaction("BillNo").ToString, 1, 30), "'", "''") & "', '" & Replace(rowTransaction("BillDate").ToString, "'", "''") & "','" & Replace(rowTransaction("DueDate").ToString, "'", "''") & "','" & Replace(IIf(IsDBNull(rowTransaction("POSerial").ToString), 0, IIf(IsDBNull(rowTransaction("POSerial")), 0, rowTransaction("POSerial").ToString)).ToString, "'", "''") & "'," & Val(rowTransaction("OtherDiscount").ToString) & "," & Val(rowTransaction("OtherCharges").ToString) & "," & _
                                                                                   "" & rowTransaction("RoundOffAmount") & "," & "" & IIf(IsOpening = 0, AccountCode, 52) & "," & DestLocationId & "," & IIf(IsMultiLocation, LocationId6, 1) & "," & DestLocationId & ",0" & "," & OperatorCode & "," & IsOpening & ",'" & "Old MemoID: " & Replace(rowTransaction("MemoID").ToString, "'", "''") & "')")
                                    ProcRow = 4
                                    fgFR6T.Item(7, 1) = lngvoucherSerial
                                    lngvoucherSerial = lngvoucherSerial + 1
                                    CreateLog("TransferPurchaseTransaction -- PurchaseHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & rowTransaction("SerialNumber").ToString)
                                Else

                                    CreateLog("TransferPurchaseTransaction -- PurchaseHeader data not Saved where  Serial Number : " & rowTransaction("SerialNumber").ToString)
                                    ' Marks the serial as failed so its remaining lines are
                                    ' skipped, and makes the function return False.
                                    PreviousSerialNumber = rowTransaction("SerialNumber")
                                    FailedSerialNumber = rowTransaction("SerialNumber")
                                    ErrCode = 1
                                    Continue For
                                End If

                            End Try
                        End If
                        ' CostRate is the line value net of its share of bill-level discounts:
                        ' cost times quantity, reduced in proportion to the discount over
                        ' SubTotal. Cost 100 and quantity 2 give 200, and discounts of 30 plus 10
                        ' on a SubTotal of 800 cut it by 200*40/800 = 10, to 190.
                        CostRate = (rowTransaction("CostPrice") * rowTransaction("Quantity"))
                        If Val(rowTransaction("BillDiscountAmount")) + Val(rowTransaction("OtherDiscountAmount")) > 0 Then
                            CostRate = CostRate - (CostRate * (Val(rowTransaction("BillDiscountAmount")) + Val(rowTransaction("OtherDiscountAmount"))) / Val(rowTransaction("SubTotal")))
                        End If
                        DblTaxAmount1 = 0
                        DblTaxAmount2 = 0
                        DblTaxAmount3 = 0
                        DblTaxAmount4 = 0
                        ' When the purchase has tax, every line but the last applies its rates to
                        ' CostRate, rounds to 2 places and subtracts the result from the header
                        ' totals. The last line takes whatever remains, so the line taxes add up
                        ' exactly to the footer amounts. With TaxAmount1 of 18.00, a first line of
                        ' 50 at 18% takes 9.00, and the last line gets the remaining 9.00 even
                        ' where its own 50.03 would give 9.01. Without tax, all four amounts stay
                        ' 0.
                        If rowTransaction("TaxAmount") <> 0 Then
                            If ds(0).Tables(0).Rows.Count > intI Then
                                ' This is the purchase's last line if the next row belongs to
                                ' another purchase, or if there is no next row.
                                If rowTransaction("SerialNumber") = ds(0).Tables(0).Rows(intI)("SerialNumber") Then
                                    DblTaxAmount1 = FormatNumber(Val(CostRate * Abs(rowTransaction("TaxRate1")) / 100), 2)
                                    DblTaxAmount2 = FormatNumber(Val(CostRate * Abs(rowTransaction("TaxRate2")) / 100), 2)
                                    DblTaxAmount3 = FormatNumber(Val(CostRate * Abs(rowTransaction("TaxRate3")) / 100), 2)
                                    DblTaxAmount4 = FormatNumber(Val(CostRate * Abs(rowTransaction("TaxRate4")) / 100), 2)

                                    DblIgst = DblIgst - DblTaxAmount1
                                    DblCgst = DblCgst - DblTaxAmount2
                                    DblSgst = DblSgst - DblTaxAmount3
                                    DblCess = DblCess - DblTaxAmount4
                                Else
                                    DblTaxAmount1 = DblIgst
                                    DblTaxAmount2 = DblCgst
                                    DblTaxAmount3 = DblSgst
                                    DblTaxAmount4 = DblCess
                                End If
                            Else

                                DblTaxAmount1 = DblIgst
                                DblTaxAmount2 = DblCgst
                                DblTaxAmount3 = DblSgst
                                DblTaxAmount4 = DblCess
                            End If
                        End If

                        ' TaxID1 to TaxID4 receive the mapped tax account ids, and LocationCode is
                        ' always '001'. DiscPercent is the bill discount percent plus the other
                        ' discount percent, and POSerialNumber is written as 0.
                        clsDataAccess.InsTableData("insert into PurchaseDetail(SerialNumber, ProductID, ChildID, LocationCode, Quantity, PurchaseCost, SellingRate, WarehouseID, TaxID, TaxRate,IncludeInRate, TaxID1, TaxRate1, TaxAmount1, TaxID2, TaxRate2, TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, TaxAmount4, POSerialNumber,DiscPercent) values(" & rowTransaction("SerialNumber").ToString & ",'" & Replace(ProductCode, "'", "''") & "', " & "'" & Replace(BatchId, "'", "''") & "','001'," & rowTransaction("Quantity") & "," & rowTransaction("CostPrice") & "," & rowTransaction("SellingPrice") & "," & "" & WarehouseId6 & "," & TaxID & "," & Abs(rowTransaction("TaxRate")) & "," & IsExempted & "," & TaxCode1 & "," & Abs(rowTransaction("TaxRate1")) & "," & DblTaxAmount1 & "," & "" & TaxCode2 & "," & Abs(rowTransaction("TaxRate2")) & "," & DblTaxAmount2 & "," & TaxCode3 & "," & Abs(rowTransaction("TaxRate3")) & "," & DblTaxAmount3 & "," & "" & TaxCode4 & "," & Abs(rowTransaction("TaxRate4")) & "," & DblTaxAmount4 & ",0," & Val(rowTransaction("BillDiscountPercent")) + Val(rowTransaction("OtherDiscountPercent")) & ")")

                        ProcRow = 8
                        fgFR6T.Item(8, 1) = I
                        I = I + 1

                    Catch ex As Exception
                        ' A failed line removes its purchase header and the lines already
                        ' written, and a failure of those deletes is ignored. FailedSerialNumber makes the
                        ' loop skip the rest of that purchase.
                        FailedSerialNumber = rowTransaction("SerialNumber")
                        ' Both deletes run on FR6Conn by SerialNumber, so they remove the header
                        ' and every line of this purchase written so far.
                        Try
                            clsDataAccess.ExecuteDataSet("Delete from PurchaseHeader where SerialNumber=" & FailedSerialNumber, FR6Conn)
                            clsDataAccess.ExecuteDataSet("Delete from PurchaseDetail where SerialNumber=" & FailedSerialNumber, FR6Conn)
                        Catch ex1 As Exception

                        End Try
                        ' The log gets the exception message followed by the serial, so a failed
                        ' line can be traced to its purchase.
                        CreateLog("TransferPurchaseTransaction --  " & ex.Message & "Purchase Serial Number : " & rowTransaction("SerialNumber").ToString)
                        ErrCode = 1
                    End Try
                    ' This is set after each processed line, failed or not, so the next line of
                    ' the same purchase does not write a second header.
                    PreviousSerialNumber = rowTransaction("SerialNumber")
                    SerialNumberDouble = ""

                End If
            Next

            strSQL = ""
            ' Triggers stay off through the balancing update and the posting to accounts, and are
            ' turned back on after TransferDataToAccount returns, or in the Catch below if a step
            ' fails.
            strSQL = "DISABLE TRIGGER ALL ON PurchaseHeader"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
            ' Balances every PurchaseHeader row, not only the ones written above. The gap
            ' BillAmount - subtotal - TaxTotal - OtherCharges + OtherDiscount is added to
            ' OtherCharges when positive, and its absolute value to OtherDiscount when negative.
            ' With BillAmount 1180, subtotal 1000, TaxTotal 180, charges 5 and no discount, the
            ' gap is -5, so OtherDiscount becomes 5.
            strSQL = "UPDATE PurchaseHeader SET OtherCharges = OtherCharges + (CASE WHEN(BillAmount - CAST(subtotal AS float)-CAST(TaxTotal AS float) - OtherCharges + OtherDiscount) > 0 THEN (BillAmount - CAST(subtotal AS float)-CAST(TaxTotal AS float)- OtherCharges + OtherDiscount) ELSE 0 END), " &
            "OtherDiscount = OtherDiscount + (CASE WHEN (BillAmount - CAST(subtotal AS float)-CAST(TaxTotal AS float)- OtherCharges + OtherDiscount) < 0 THEN ABS(BillAmount - CAST(subtotal AS float)-CAST(TaxTotal AS float)- OtherCharges + OtherDiscount) ELSE 0 END)"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
            ' The AutoNumber counter for TransactionMaster.SerialNumber is set to the value
            ' CheckFr6Data returns for that table and field.
            strSQL = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)


            ' Footer4 shows the posting step while it runs and is cleared once the triggers are
            ' back on.
            Footer4.Text = "Transfer Purchase to Account"
            ' Posting runs while triggers are still off. An exception here skips the enable step
            ' below and is handled by the outer Catch, which enables them instead.
            TransferDataToAccount(TransactionEntry.Purchase)
            strSQL = "ENABLE TRIGGER ALL ON PurchaseHeader"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)
            ds(0) = Nothing
            Footer4.Text = ""
            ProcRow = 9

            ' blnError becomes True on success and False when any line or header failed during the
            ' loop.
            If ErrCode = 0 Then blnError = True Else blnError = False
        Catch ex As Exception
            ' Any failure outside the per-line Try ends the transfer here, including the query,
            ' the warehouse lookups and the post-loop steps. Triggers are re-enabled, and a
            ' failure to do so is ignored.
            CreateLog("TransferPurchaseTransaction -- " & ex.Message)
            Try
                clsDataAccess.ExecuteDataSet("ENABLE TRIGGER ALL ON PurchaseHeader", FR6Conn)
            Catch ex1 As Exception

            End Try
            blnError = False
        End Try
        ' ShrinkDB runs after both success and failure, before the result is returned.
        ShrinkDB()
        Return blnError
    End Function


End Class

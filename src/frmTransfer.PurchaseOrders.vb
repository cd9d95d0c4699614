' Copies purchase orders in the date range from the database on FR5Conn into the
' PurchaseOrderHeader and PurchaseOrderDetail tables on FR6Conn. One joined query returns each
' order line together with its header and footer values, ordered by serial. The loop writes a
' header the first time a serial appears, then the line, then recomputes that header's round-off.
' Failed orders are logged, removed and skipped. Progress is shown in the fgFR6T grid, and the
' outcome is passed back through the shared blnError flag.
Imports System
Imports System.Data
Imports System.Math
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports Microsoft.Win32
Imports C1.Win.C1FlexGrid
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.SqlServer.Management.Smo
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports System.Windows.Forms.Control
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Purchase Transfer"
    ''' <summary>
    ''' Returns True only when every order and line was written without a logged failure. A failed
    ''' order sets intErrorFlag, but the loop goes on with later orders. ShrinkDB runs whatever the
    ''' outcome.
    ''' </summary>
    Private Function TransferPurchaseOrderTransaction() As Boolean
        Dim StrSql, strFR5Cmd, strFR5MchCntQuery As String
        Dim dblFailedSerial, dblPrevSerial As Double
        Dim lngHeaderCount As Long

        Dim intSupplierID, intOperatorID, intAccountID As Integer
        Dim strWarehouseID As String
        Dim strAccountSerialNumber As String
        Dim strVchPrefix As String, strVchYMD, strVchNumber As String
        Dim strDueDate As String
        Dim intOpeningNo As Integer
        Dim strProductID, strChildID As String
        Dim intTaxID, intTaxID1, intTaxID2, intTaxID3, intTaxID4 As Integer
        Dim strRoundOffSQL As String
        Dim intIsOpening, intIncludeInRate, intErrorFlag As Integer
        Dim strCompanyQuery, StrFRcmd6T, DisAmt, conAmt, RowAmt, ManualTaxCalc As String
        Dim strLocationDetail, strLocName, strLocCode, strLocationCode As String
        Dim strLocationID As String
        Try
            ' Each connection is closed and then opened, so both start open whatever state an
            ' earlier step left them in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 4
            ProcCount = 0
            ProcRow = 5
            ProcCount = 0
            ProcRow = 6
            ProcCount = 0
            lngHeaderCount = 1
            intErrorFlag = 0

            ' Only the last row read sets IsMultiLocation and CompanyName. A NULL UseMultiLocation
            ' counts as single-location (0).
            strCompanyQuery = "SELECT CompanyName,UseMultiLocation FROM Companymaster "

            ds(0) = clsDataAccess.ExecuteDataSet(strCompanyQuery, FR5Conn)
            I = 1

            For Each rows As DataRow In ds(0).Tables(0).Rows
                IsMultiLocation = IIf(IsDBNull(rows(1)) = True, 0, rows(1))
                CompanyName = rows(0).ToString
            Next

            ds(0) = Nothing
            strFR5Cmd = ""
            ' Each result row is one detail line with its header and footer columns repeated. The
            ' ISNULL defaults give supplier 1, purchase account 4, operator '1' and tax IDs 1 when
            ' the FR6-side lookup finds no match. A missing DueDate falls back to MemoDate.
            ' Ordering by SerialNumber keeps an order's lines together, which the dblPrevSerial
            ' check depends on. GblDateRange is appended right after "PH.MemoDate", so it must
            ' hold the rest of an SQL condition.
            strFR5Cmd = "SELECT PH.SerialNumber," _
                    & "isNull(PH.MemoID,'') as MemoID," _
                    & " isNull(PH.VoucherNumber,0) as VoucherNumber," _
                    & " isNull(PH.MemoDate,'') as MemoDate," _
                    & " ISNULL(S6.AccountID, 1) AS SupplierCode," _
                    & " isNull(PH.BillNo,'') as BillNo ," _
                    & "isNull(PH.BillDate,'') as BillDate," _
                    & "isNull(PH.WarehouseID,'0001') as LocationCode," _
                    & " ISNULL(A6.AccountID,4) as AccountCode," _
                    & " isNull(U.UserID,'1') as OperatorCode," _
                    & " PD.ProductID, PD.ChildID, PD.Quantity, PD.CostPrice, PD.SellingPrice," _
                    & "isNull(PF.BillDiscount,0) as BillDiscount," _
                    & " IsNull(PF.OtherDiscount,0) as OtherDiscount ," _
                    & "IsNull( PF.PackingCharges,0) as PackingCharges," _
                    & " ISNULL(W6.WarehouseID, 1) AS WarehouseID6," _
                    & " ISNULL(WL6.LocationID, 1) AS LocationID6," _
                    & " PF.Tax1, PF.Tax2," _
                    & "IsNull(PF.OtherCharges,0) as OtherCharges, IsNull(PF.RoundOff,0) as RoundOff," _
                    & " PF.RoundOffAmount," _
                    & "isnull(T6.TaxID,1) as TaxID,isnull(PF.TaxRate,0) as TaxRate, PF.TaxAmount," _
                    & " isNull(TM61.AccountID,1) as TaxCode1, isNull(PF.TaxRate1,0) as TaxRate1, PF.TaxAmount1," _
                    & " isNull(TM62.AccountID,1) as TaxCode2, isNull(PF.TaxRate2,0) as TaxRate2, PF.TaxAmount2," _
                    & " isNull(TM63.AccountID,1) as TaxCode3, isNull(PF.TaxRate3,0) as TaxRate3, PF.TaxAmount3," _
                    & " isNull(TM64.AccountID,1) as TaxCode4, isNull(PF.TaxRate4,0) as TaxRate4, PF.TaxAmount4," _
                    & " IsNull(PF.BillDiscountAmount,0) as BillDiscountAmount, IsNull(PF.OtherDiscountAmount,0) as OtherDiscountAmount," _
                    & "IsNull(PF.DueDate,MemoDate) as DueDate" _
                    & " FROM PurchaseOrderHeader AS PH" _
                    & " INNER JOIN PurchaseOrderDetail AS PD ON PH.SerialNumber = PD.SerialNumber" _
                    & " INNER JOIN PurchaseOrderFooter AS PF ON PH.SerialNumber = PF.SerialNumber " _
                    & ReturnQueryString("AccountMaster", "PH", "S", "S6", "SupplierCode") _
                    & ReturnQueryString("AccountMaster", "PH", "A", "A6", "") _
                    & ReturnQueryString("TaxMaster", "PF", "T", "T6", "") _
                    & ReturnQueryString("AccountMaster", "PF", "TM1", "TM61", "TaxCode1") _
                    & ReturnQueryString("AccountMaster", "PF", "TM2", "TM62", "TaxCode2") _
                    & ReturnQueryString("AccountMaster", "PF", "TM3", "TM63", "TaxCode3") _
                    & ReturnQueryString("WarehouseMaster", "PH", "W5", "W6", "") _
                    & ReturnQueryString("WarehouseLocation", "PH", "WL5", "WL6", "") _
                    & ReturnQueryString("AccountMaster", "PF", "TM4", "TM64", "TaxCode4") _
                    & " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & "..UserMaster" _
                    & " GROUP BY PrintName) AS U ON PH.OperatorCode = U.PrintName" _
                    & " WHERE PH.CompanyCode='0001' AND PH.TempID = -1 AND PH.MemoDate " & GblDateRange _
                    & " ORDER BY PH.SerialNumber,PD.ProductID"

            ds(0) = clsDataAccess.ExecuteDataSet(strFR5Cmd, FR5Conn)
            ' These defaults are all overwritten from the first row. strLocCode and strLocationID
            ' keep the value 1 in single-location mode, because only the multi-location branch
            ' changes them.
            intSupplierID = 1
            intAccountID = 4
            intOperatorID = 1
            strAccountSerialNumber = 0.0001
            intTaxID = 1
            intTaxID1 = 1
            intTaxID2 = 1
            intTaxID3 = 1
            intTaxID4 = 1
            intOpeningNo = 1
            intIsOpening = 0
            intIncludeInRate = 0
            strLocationID = 1
            strWarehouseID = 1
            strLocCode = 1
            I = 1


            For Each rowTransfer As DataRow In ds(0).Tables(0).Rows

                ' Both connections stay closed during the lookups below and are reopened before
                ' the inserts.
                FR5Conn.Close()
                FR6Conn.Close()

                ' In multi-location mode the warehouse is fixed at 1. The location comes from
                ' LocationID6, and the location code comes from the warehouse whose ID is the part
                ' of SerialNumber after the '.'. For example, serial "1520.0002" looks up
                ' WareHouseID "0002". A serial with no '.' makes Split(".")(1) throw, and the
                ' outer Catch then ends the whole transfer.
                If IsMultiLocation = True Then
                    strWarehouseID = 1
                    strLocationID = rowTransfer.Item("LocationID6")
                    strLocCode = 1
                    If ReturnFieldNameFromFR5(rowTransfer.Item("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        strLocName = ReturnFieldNameFromFR5(rowTransfer.Item("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0).Item("WarehouseName").ToString
                        ' The warehouse name "[NONE]" maps to location 1. Any other name is
                        ' matched by LocationName in the FR6 LocationMaster.
                        If strLocName = "[NONE]" Then
                            strLocCode = 1
                        Else
                            strLocCode = ReturnFieldIdFromFR6(strLocName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If
                    ' A -1 result is replaced with location 1.
                    If strLocationID = -1 Then
                        strLocationID = 1
                    End If
                    If strLocCode = -1 Then
                        strLocCode = 1
                    End If
                Else
                    strWarehouseID = rowTransfer.Item("WarehouseID6")
                End If


                intSupplierID = rowTransfer.Item("SupplierCode")
                intAccountID = rowTransfer.Item("AccountCode")
                intOperatorID = rowTransfer.Item("OperatorCode").ToString
                strProductID = rowTransfer.Item("ProductId")
                strChildID = rowTransfer.Item("ChildID").ToString
                ' A negative TaxRate marks the tax as included in the rate, and the detail insert
                ' stores its absolute value. For example, -12 gives IncludeInRate 1 and TaxRate
                ' 12.
                If rowTransfer.Item("TaxRate") < 0 Then
                    intIncludeInRate = 1
                Else
                    intIncludeInRate = 0
                End If

                ' The old MemoID is split into a prefix, a year/month/day part and a number.
                ' "OPENING" orders are numbered 1, 2, 3 in the order they are read.
                If rowTransfer.Item("MemoID").ToString = "OPENING" Then
                    strVchNumber = CStr(intOpeningNo)
                    strVchPrefix = "OPENING"
                    strVchYMD = ""
                    intOpeningNo = intOpeningNo + 1
                    intIsOpening = 1
                Else
                    intIsOpening = 0
                    If InStr(rowTransfer.Item("MemoID"), "/") > 0 Then
                        Dim strMemoParts() As String = rowTransfer.Item("MemoID").ToString.Split("/")
                        strVchNumber = strMemoParts(UBound(strMemoParts))
                        ' With four '/'-separated parts, as in "A/B/C/15", the prefix is "A/B",
                        ' the number is "15", and VchIDYMD comes from GetYMD on MemoDate. The
                        ' third part is not used. With two or three parts, as in "PO/2/17", the
                        ' prefix is everything before the last '/': Mid(…, 1, 7 - 2 - 1) gives
                        ' "PO/2".
                        If UBound(strMemoParts) = 3 Then
                            strVchPrefix = strMemoParts(0) & "/" & strMemoParts(1)
                            strVchYMD = GetYMD(CDate(rowTransfer.Item("MemoDate").ToString), "Daily")
                        Else
                            strVchPrefix = Mid(rowTransfer.Item("MemoID").ToString, 1, Len(rowTransfer.Item("MemoID").ToString) - Len(strVchNumber) - 1)
                            strVchYMD = ""
                        End If

                    Else
                        strVchNumber = rowTransfer.Item("MemoID").ToString
                        strVchPrefix = ""
                        strVchYMD = ""
                    End If
                End If

                ' An empty number, such as from MemoID "" or "PO/", becomes 1 with a random
                ' VchIDYMD. This keeps the voucher valid and makes a duplicate key less likely.
                If strVchNumber = "" Then
                    strVchYMD = RandomNumber()
                    strVchNumber = 1
                    CreateLog("TransferPurchaseOrderTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & rowTransfer.Item("SerialNumber").ToString)
                End If

                ' These are the FR6 tax and account IDs from the query's lookups, with default 1
                ' where nothing matched.
                intTaxID = rowTransfer.Item("TaxID")
                intTaxID1 = rowTransfer.Item("TaxCode1")
                intTaxID2 = rowTransfer.Item("TaxCode2")
                intTaxID3 = rowTransfer.Item("TaxCode3")
                intTaxID4 = rowTransfer.Item("TaxCode4")

                strAccountSerialNumber = rowTransfer.Item("VoucherNumber").ToString & ".0001"
                FR5Conn.Open()
                FR6Conn.Open()
                Try
                    ' dblFailedSerial holds the serial of the last failed order. The rest of that order's
                    ' lines are skipped, and so is the round-off update for them.
                    If dblFailedSerial = rowTransfer.Item("SerialNumber") Then
                        Continue For
                    End If
                    ' dblPrevSerial starts at 0, so the first row always writes a header. Later
                    ' rows write one only when the serial differs from the previous row's.
                    If dblPrevSerial <> rowTransfer.Item("SerialNumber") Then
                        Try
                            ' The header gets VoucherID 11 and AccountSerialNumber 0.
                            ' OtherDiscount is OtherDiscountAmount + BillDiscountAmount, and
                            ' OtherCharges is OtherCharges + PackingCharges. For example, 5 and 10
                            ' give 15. BillAmount takes the footer's RoundOffAmount. Quotes are
                            ' doubled in the prefix, in BillNo (cut to 30 characters) and in the
                            ' old MemoID kept in Narration.
                            clsDataAccess.InsTableData("insert into PurchaseOrderHeader(SerialNumber," & _
                                                      " VoucherDate, VchIDPrefix,VchIDYMD,VchNumber," & _
                                                      " VoucherID, AccountID, SupplierRef, SupplierRefDate,DueDate,OtherDiscount," & _
                                                      " OtherCharges,  BillAmount,PurchaseAccountID,CreateLocationId, " & _
                                                      " LocationID,ModifyLocationId,AccountSerialNumber," & _
                                                      " UserID,isOpening,Narration) " & _
                                                      " values(" & rowTransfer.Item("SerialNumber").ToString & _
                                                      ",'" & rowTransfer.Item("MemoDate").ToString & _
                                                      "'," & "'" & Replace(strVchPrefix, "'", "''") & "','" & strVchYMD & "'," & strVchNumber & _
                                                      ", 11," & intSupplierID & ",'" & Replace(Mid(rowTransfer.Item("BillNo").ToString, 1, 30), "'", "''") & _
                                                      "'," & "'" & rowTransfer.Item("BillDate").ToString & "','" & rowTransfer.Item("DueDate").ToString & "'," & "" & _
                                                  Val(rowTransfer.Item("OtherDiscountAmount").ToString) + Val(rowTransfer.Item("BillDiscountAmount").ToString) & "," & _
                                                   Val(rowTransfer.Item("OtherCharges").ToString) + Val(rowTransfer.Item("PackingCharges").ToString) & "," & _
                                                   "" & rowTransfer.Item("RoundOffAmount") & "," & "" & intAccountID & "," & _
                                                   strLocCode & "," & IIf(IsMultiLocation = True, strLocationID, 1) & "," & strLocCode & ",0," & _
                                                   intOperatorID & "," & intIsOpening & ",'Old MemoID: " & Replace(rowTransfer.Item("MemoID").ToString, "'", "''") & "')")

                            ' Grid cell (4,1) shows how many headers have been written so far.
                            ProcRow = 4
                            fgFR6T.Item(4, 1) = lngHeaderCount
                            lngHeaderCount = lngHeaderCount + 1
                        Catch ex As Exception
                            ' On a duplicate-key error the header is retried once with a random
                            ' VchIDYMD. Any other header error is logged, the order's lines are
                            ' skipped and the function returns False.
                            If ex.Message.ToLower.Contains("unique") And _
                                ex.Message.Contains("duplicate key") Then
                                ' This is the same insert with only VchIDYMD replaced by
                                ' RandomNumber(). If this retry also throws, the exception reaches
                                ' the line-level Catch below, which deletes the order and sets
                                ' intErrorFlag.
                                clsDataAccess.InsTableData("insert into PurchaseOrderHeader(SerialNumber," & _
                                                      " VoucherDate, VchIDPrefix,VchIDYMD,VchNumber," & _
                                                      " VoucherID, AccountID, SupplierRef, SupplierRefDate,DueDate,OtherDiscount," & _
                                                      " OtherCharges,  BillAmount,PurchaseAccountID,CreateLocationId, " & _
                                                      " LocationID,ModifyLocationId,AccountSerialNumber," & _
                                                      " UserID,isOpening,Narration) " & _
                                                      " values(" & rowTransfer.Item("SerialNumber").ToString & _
                                                      ",'" & rowTransfer.Item("MemoDate").ToString & _
                                                      "'," & "'" & Replace(strVchPrefix, "'", "''") & "','" & RandomNumber() & "'," & strVchNumber & _
                                                      ", 11," & intSupplierID & ",'" & Replace(Mid(rowTransfer.Item("BillNo").ToString, 1, 30), "'", "''") & _
                                                      "'," & "'" & rowTransfer.Item("BillDate").ToString & "','" & rowTransfer.Item("DueDate").ToString & "'," & "" & _
                                                  Val(rowTransfer.Item("OtherDiscountAmount").ToString) + Val(rowTransfer.Item("BillDiscountAmount").ToString) & "," & _
                                                   Val(rowTransfer.Item("OtherCharges").ToString) + Val(rowTransfer.Item("PackingCharges").ToString) & "," & _
                                                   "" & rowTransfer.Item("RoundOffAmount") & "," & "" & intAccountID & "," & _
                                                   strLocCode & "," & IIf(IsMultiLocation = True, strLocationID, 1) & "," & strLocCode & ",0," & _
                                                   intOperatorID & "," & intIsOpening & ",'Old MemoID: " & Replace(rowTransfer.Item("MemoID").ToString, "'", "''") & "')")
                                ProcRow = 4
                                fgFR6T.Item(4, 1) = lngHeaderCount
                                lngHeaderCount = lngHeaderCount + 1
                                CreateLog("TransferPurchaseOrderTransaction -- PurchaseOrderHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & rowTransfer.Item("SerialNumber").ToString)
                            Else
                                CreateLog("TransferPurchaseOrderTransaction --  " & ex.Message & "PurchaseOrder Serial Number : " & rowTransfer.Item("SerialNumber").ToString)
                                ' Continue For skips this line's insert. It also skips the
                                ' dblPrevSerial update and the round-off update.
                                dblFailedSerial = rowTransfer.Item("SerialNumber")
                                intErrorFlag = 1
                                Continue For
                            End If
                        End Try

                    End If


                    ' LocationCode is always '001'. Each of the four tax amounts is CostPrice ×
                    ' |rate| × Quantity / 100. For example, cost 50, rate 5 and quantity 4 give
                    ' 10. The main TaxID's amount is not stored here.
                    clsDataAccess.InsTableData("insert into PurchaseOrderDetail(SerialNumber," & _
                                                  " ProductID, ChildID, LocationCode, Quantity," & _
                                                  " PurchaseCost, SellingRate, WarehouseID, TaxID, TaxRate," & _
                                                  "IncludeInRate, TaxID1, TaxRate1, TaxAmount1, TaxID2, TaxRate2," & _
                                                  " TaxAmount2, TaxID3, TaxRate3, TaxAmount3, TaxID4, TaxRate4, TaxAmount4)" & _
                                                  " values(" & rowTransfer.Item("SerialNumber").ToString & _
                                                  ",'" & strProductID & "', " & "'" & strChildID & "','001'," & rowTransfer.Item("Quantity") & "," & _
                                                  rowTransfer.Item("CostPrice") & "," & rowTransfer.Item("SellingPrice") & "," & "" & _
                                                  strWarehouseID & "," & intTaxID & "," & Math.Abs(rowTransfer.Item("TaxRate")) & "," & intIncludeInRate & "," & intTaxID1 & "," & _
                                                  Math.Abs(rowTransfer.Item("TaxRate1")) & "," & Val((rowTransfer.Item("CostPrice") * Math.Abs(rowTransfer.Item("TaxRate1")) * rowTransfer.Item("Quantity")) / 100) & "," & "" & intTaxID2 & "," & Math.Abs(rowTransfer.Item("TaxRate2")) & "," & _
                                                  Val((rowTransfer.Item("CostPrice") * Math.Abs(rowTransfer.Item("TaxRate2")) * rowTransfer.Item("Quantity")) / 100) & "," & intTaxID3 & "," & Math.Abs(rowTransfer.Item("TaxRate3")) & "," & _
                                                  Val((rowTransfer.Item("CostPrice") * Math.Abs(rowTransfer.Item("TaxRate3")) * rowTransfer.Item("Quantity")) / 100) & "," & "" & intTaxID4 & "," & Math.Abs(rowTransfer.Item("TaxRate4")) & "," & _
                                                  Val((rowTransfer.Item("CostPrice") * Math.Abs(rowTransfer.Item("TaxRate4")) * rowTransfer.Item("Quantity")) / 100) & ")")
                    ' Grid cell (5,1) shows the running count of detail lines written.
                    ProcRow = 5
                    fgFR6T.Item(5, 1) = I
                    I = I + 1

                Catch ex As Exception
                    ' If a line fails, its header and its lines already written are deleted and the
                    ' serial is remembered so the order's later lines are skipped. intErrorFlag = 1
                    ' makes the function return False.
                    dblFailedSerial = rowTransfer.Item("SerialNumber")
                    ' The header and the lines already written for this serial are both removed
                    ' through FR6Conn, so no partial order stays behind.
                    clsDataAccess.ExecuteDataSet("Delete from PurchaseOrderHeader where SerialNumber=" & dblFailedSerial, FR6Conn)
                    clsDataAccess.ExecuteDataSet("Delete from PurchaseOrderDetail where SerialNumber=" & dblFailedSerial, FR6Conn)
                    CreateLog("TransferPurchaseOrderTransaction --  " & ex.Message & "PurchaseOrder Serial Number : " & rowTransfer.Item("SerialNumber").ToString)
                    intErrorFlag = 1
                End Try
                ' This runs even after a failed line. The same serial's later lines are then
                ' stopped by the dblFailedSerial check, not by the header check.
                dblPrevSerial = rowTransfer.Item("SerialNumber")
                strRoundOffSQL = ""
                ' updating round off
                strRoundOffSQL = "Update PurchaseOrderHeader" & _
                      " Set RoundOffAmt=BillAmount - CAST(subtotal AS float)-CAST(TaxTotal AS float)-OtherCharges+OtherDiscount" & _
                      " where SerialNumber=" & dblPrevSerial
                clsDataAccess.ExecuteDataSet(strRoundOffSQL, FR6Conn)
            Next
            ds(0) = Nothing

            ' blnError is True when no order failed.
            ProcRow = 6
            If intErrorFlag = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            ' This is reached by failures outside the per-line handling, such as the opening
            ' queries, the location lookups or a serial without a '.'. The transfer stops at that
            ' row and returns False.
            CreateLog("TransferPurchaseOrderTransaction -- " & ex.Message)
            blnError = False
        End Try

        ' ShrinkDB runs on success and on failure before the result is returned.
        ShrinkDB()
        Return blnError

    End Function
#End Region

End Class

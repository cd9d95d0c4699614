' Copies physical-stock vouchers from the FR5 database into the FR6 tables PhysicalStockHeader and
' PhysicalStockDetail. It reads the company's multi-location flag, then selects one row per stock
' line, joined to warehouse, location and user mappings and ordered by SerialNumber so each
' voucher's lines arrive together. For each row it resolves location ids and splits MemoID into
' prefix, date part and number. It writes a header on the first line of each voucher and a detail
' for every line. A failure removes that voucher from FR6 and skips its remaining lines, and grid
' cells (10,1) and (11,1) of fgFR6T2 show the running counts.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports Fr6.DS.v1._0

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True only when every row transferred without a logged error. It returns False after
    ''' any row failure or an exception outside the per-row handling, and ShrinkDB runs in every
    ''' case before returning.
    ''' </summary>
    Private Function TransferPhysicalStockTransaction() As Boolean
        Try
            Dim IsError As Integer
            Dim dr As DataRow
            Dim QryStr As String
            Dim PrevReference As Double
            Dim FailedReference As Double

            Dim MemoNo As String
            Dim DateYMD As String

            Dim ProductId As String

            Dim VoucherPrefix As String
            Dim MemoIDParts() As String
            Dim IntNo As Integer

            Dim WareHouseNAME As String
            Dim CostPrice As String
            Dim SellingPrice As String

            Dim Count_ As Integer
            Dim Ctr As Integer
            Dim Bct As Integer
            Dim Uct As Integer
            Dim Sct As Integer
            Dim Pct As Integer

            Dim CreateLocationID As String
            Dim LocationID6 As String
            Dim WarehouseID6 As String

            Dim RateID As String
            Dim VoucherD As String
            Dim OprID As Integer
            Dim LOID As String
            Dim Val0001 As String

            Dim ID As Long

            Dim Counter As Integer

            Dim PreviousProduct As String
            Dim VchSrNo As Integer

            ' Both connections are closed and reopened so the transfer starts from freshly opened
            ' connections.
            gblImageId = 0
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ProcRow = 10
            ProcCount = 0

            ProcRow = 11
            ProcCount = 0
            IsError = 0

            ' Every company row is read, so with several rows the last one sets IsMultiLocation
            ' and CompanyName. A NULL UseMultiLocation counts as single-location.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)

            I = 1
            For Each dr In ds(0).Tables(0).Rows
                Me.IsMultiLocation = IIf(IsDBNull(dr(1)), 0, dr(1))
                Me.CompanyName = dr(0).ToString
                I += 1
            Next
            ds(0) = Nothing

            QryStr = ""
            ' Missing values get defaults here: warehouse '0001', operator '1' when no user print
            ' name matches, and mapped warehouse and location 1. Grouping UserMaster by PrintName
            ' with MIN(UserID) yields one id per print name, so duplicate names never multiply the
            ' rows. GblDateRange is appended directly after PM.MemoDate and has to complete that
            ' condition.
            QryStr = "SELECT PM.SerialNumber, isnull(PM.MemoID,'') as MemoID, isnull(PM.MemoDate,'') as MemoDate, isnull(PM.WarehouseID,'0001') " & _
                     "AS LocationCode, isnull(PM.Remarks,'') as Remarks, isNull(U.UserID,'1') as OperatorCode, PC.ProductID, " & _
                     "PC.ChildID,PC.Quantity, ISNULL(W6.WarehouseID, 1) AS WarehouseID6, ISNULL(WL6.LocationID, 1) AS LocationID6, isnull(PC.CostPrice,0) as CostPrice, isnull(PC.SellingPrice,0) as SellingPrice " & _
                     "FROM PhysicalStockMaster AS PM INNER JOIN PhysicalStockChild AS PC ON PM.SerialNumber = PC.SerialNumber " & _
                     ReturnQueryString("WarehouseMaster", "PM", "W5", "W6", "") & _
                     ReturnQueryString("WarehouseLocation", "PM", "WL5", "WL6", "") & _
                     " LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & _
                     "..UserMaster GROUP BY PrintName) AS U ON PM.OperatorCode = U.PrintName " & _
                     "WHERE PM.CompanyCode='0001' AND PM.TempID = -1 AND PM.MemoDate " & GblDateRange & _
                     " ORDER BY PM.SerialNumber"

            ds(0) = clsDataAccess.ExecuteDataSet(QryStr, FR5Conn)

            Val0001 = "00001"
            IntNo = 4
            OprID = 1
            Count_ = 1
            Ctr = 1
            Bct = 1
            Uct = 1
            Sct = 1
            Pct = 1
            Counter = 0
            VchSrNo = 0
            CostPrice = 0.0001
            ' Location, warehouse and create-location ids start at 1, the same fallback the loop
            ' uses when a lookup fails.
            LocationID6 = 1
            WarehouseID6 = 1
            RateID = 1
            ID = 1
            VoucherD = ""
            SellingPrice = 1
            LOID = "1"
            CreateLocationID = 1

            I = 1

            For Each dr In ds(0).Tables(0).Rows

                ' Connections stay closed while the location lookups run and are reopened just
                ' before the inserts.
                FR5Conn.Close()
                FR6Conn.Close()
                ' In multi-location mode the warehouse is fixed at 1 and the location comes from
                ' the mapping. Otherwise the warehouse comes from the mapping and the header's
                ' LocationId is written as 1, whatever LocationID6 holds.
                If IsMultiLocation = True Then
                    WarehouseID6 = 1
                    LocationID6 = dr("LocationID6")
                    ' A mapped location of -1 is treated as location 1.
                    If LocationID6 = -1 Then
                        LocationID6 = 1
                    End If
                    ' The part of SerialNumber after "." is looked up as WareHouseID. A serial
                    ' without "." throws here, outside the per-row Try, and ends the whole
                    ' transfer. No match leaves location 1.
                    CreateLocationID = 1
                    If ReturnFieldNameFromFR5(dr("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        WareHouseNAME = ReturnFieldNameFromFR5(dr("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        ' The placeholder warehouse "[NONE]" maps to location 1. Any other name is
                        ' resolved to an FR6 LocationID through its LocationName.
                        If WareHouseNAME = "[NONE]" Then
                            CreateLocationID = 1
                        Else
                            CreateLocationID = ReturnFieldIdFromFR6(WareHouseNAME, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If

                    If LocationID6 = -1 Then
                        LocationID6 = 1
                    End If
                    ' A lookup result of -1 falls back to location 1.
                    If CreateLocationID = -1 Then
                        CreateLocationID = 1
                    End If
                Else
                    WarehouseID6 = dr("WarehouseID6")
                End If

                ' A non-numeric operator code throws here, before the per-row Try, and ends the
                ' whole transfer through the outer handler.
                OprID = dr("OperatorCode").ToString

                ProductId = dr("ProductId")

                ' An empty product id is logged and flagged as an error. The row is skipped
                ' without updating PrevReference.
                If ProductId = "" Or ProductId Is Nothing Then
                    CreateLog("TransferPhysicalStockTransaction --  No Data found for product : " & dr("ProductId"))
                    IsError = 1
                    GoTo nextCheck
                End If

                ' The last "/" segment is the voucher number. "A/B/C/12" gives MemoNo "12", a
                ' prefix of "A/B", and a date part from MemoDate. "A/B/12" gives a prefix of "A/B"
                ' and no date part.
                If InStr(dr("MemoID"), "/") > 0 Then
                    MemoIDParts = dr("MemoID").ToString.Split("/")
                    MemoNo = MemoIDParts(UBound(MemoIDParts))

                    ' Exactly four parts keep only the first two as the prefix. With five,
                    ' "A/B/C/D/12" takes the other branch: the prefix becomes "A/B/C/D" and there
                    ' is no date part.
                    If UBound(MemoIDParts) = 3 Then
                        VoucherPrefix = MemoIDParts(0) & "/" & MemoIDParts(1)
                        DateYMD = GetYMD(dr("MemoDate").ToString, "Daily")
                    Else
                        VoucherPrefix = Mid$(dr("MemoID").ToString, 1, Len(dr("MemoID").ToString) - Len(MemoNo) - 1)
                        DateYMD = ""
                    End If
                Else
                    MemoNo = dr("MemoID").ToString
                    VoucherPrefix = ""
                    DateYMD = ""
                End If

                ' An empty number, from an empty MemoID or one ending in "/", becomes 1, with a
                ' RandomNumber value as the date part.
                If MemoNo = "" Then
                    DateYMD = RandomNumber()
                    MemoNo = 1
                    CreateLog("TransferPhysicalStockTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & dr("SerialNumber").ToString)
                End If

                FR5Conn.Open()
                FR6Conn.Open()
                Try
                    ' The remaining lines of a voucher whose line failed are skipped.
                    If FailedReference = dr("SerialNumber") Then GoTo nextCheck

                    ' The header is written only when SerialNumber differs from the previous
                    ' row's. This depends on the ORDER BY keeping each voucher's lines
                    ' consecutive.
                    If PrevReference <> dr("SerialNumber") Then
                        Try
                            clsDataAccess.InsTableData("insert into PhysicalStockHeader(" & _
                            "SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, " & _
                            "VoucherID, WarehouseID, CompareID, StatusID, CreateLocationId, " & _
                            "LocationId, ModifyLocationID, UserID, Narration " & _
                            ") values(" & dr("SerialNumber").ToString & ",'" & dr("MemoDate").ToString.Replace("'", "''") & "'," & _
                            "'" & VoucherPrefix.Replace("'", "''") & "','" & DateYMD & "','" & MemoNo.Replace("'", "''") & "',9," & WarehouseID6 & "," & _
                            "75,127," & CreateLocationID & "," & IIf(IsMultiLocation, LocationID6, 1) & "," & _
                            CreateLocationID & "," & OprID & ",'" & dr("Remarks").ToString.Replace("'", "''") & "')")
                            ' ID counts headers written. It is shown in grid cell (10,1) before
                            ' being incremented.
                            ProcRow = 10
                            fgFR6T2.Item(10, 1) = ID
                            ID = ID + 1
                        Catch ex As Exception
                            ' On a unique-key clash the header is retried with a RandomNumber
                            ' value in VchIDYMD instead of DateYMD, keeping every other column. If
                            ' the retry also fails, the exception reaches the outer per-row
                            ' handler, which deletes the voucher and marks it failed.
                            If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                                clsDataAccess.InsTableData("insert into PhysicalStockHeader(" & _
                            "SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, " & _
                            "VoucherID, WarehouseID, CompareID, StatusID, CreateLocationId, " & _
                            "LocationId, ModifyLocationID, UserID, Narration " & _
                            ") values(" & dr("SerialNumber").ToString & ",'" & dr("MemoDate").ToString.Replace("'", "''") & "'," & _
                            "'" & VoucherPrefix.Replace("'", "''") & "','" & RandomNumber() & "','" & MemoNo.Replace("'", "''") & "',9," & WarehouseID6 & "," & _
                            "75,127," & CreateLocationID & "," & IIf(IsMultiLocation, LocationID6, 1) & "," & _
                            CreateLocationID & "," & OprID & ",'" & dr("Remarks").ToString.Replace("'", "''") & "')")
                                ProcRow = 10
                                fgFR6T2.Item(10, 1) = ID
                                ID = ID + 1
                                CreateLog("TransferPhysicalStockTransaction -- PhysicalStockHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & dr("SerialNumber").ToString)
                            Else
                                ' On any other header error the partial header is deleted and the
                                ' row is skipped. FailedReference is not set here, so the
                                ' voucher's next line attempts the header again.
                                CreateLog("TransferPhysicalStockTransaction --  " & ex.Message & "SaleHeader Serial Number : " & dr("SerialNumber").ToString)
                                clsDataAccess.ExecuteDataSet("Delete from PhysicalStockHeader where SerialNumber=" & dr("SerialNumber"), FR6Conn)
                                IsError = 1
                                GoTo nextCheck
                            End If
                        End Try
                    End If

                    ' Numbers are formatted with the invariant culture so the SQL always gets "."
                    ' as decimal separator. For example, 2.5 under a comma-decimal culture would
                    ' become "2,5" and split into two values. The detail LocationCode is always
                    ' '001'.
                    clsDataAccess.InsTableData("insert into PhysicalStockDetail(SerialNumber, ProductID, ChildID, LocationCode, Quantity, " & _
                                               "PurchaseCost, SaleRate) values(" & dr("SerialNumber").ToString & ",'" & ProductId.Replace("'", "''") & "', " & _
                                               "'" & dr("ChildID").ToString.Replace("'", "''") & "','001'," & Convert.ToString(dr("Quantity"), Globalization.CultureInfo.InvariantCulture) & "," & _
                                                Convert.ToString(dr("CostPrice"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("SellingPrice"), Globalization.CultureInfo.InvariantCulture) & ")")
                    PreviousProduct = ProductId
                    ProcRow = 11
                    fgFR6T2.Item(11, 1) = I
                    I = I + 1
                Catch ex As Exception
                    ' Both the header and all detail rows of this serial are deleted, including
                    ' lines inserted earlier. A voucher therefore lands in FR6 complete or not at
                    ' all.
                    FailedReference = dr("SerialNumber")
                    clsDataAccess.ExecuteDataSet("Delete from PhysicalStockHeader where SerialNumber=" & dr("SerialNumber"), FR6Conn)
                    clsDataAccess.ExecuteDataSet("Delete from PhysicalStockDetail where SerialNumber=" & dr("SerialNumber"), FR6Conn)
                    CreateLog("TransferPhysicalStockTransaction --  " & ex.Message & "PhysicalStock Serial Number : " & dr("SerialNumber").ToString)
                    IsError = 1
                End Try

                ' This point is reached after a caught detail or header failure as well, so the
                ' remaining lines of that voucher do not retry the header; FailedReference skips
                ' them. Rows that jump to nextCheck leave PrevReference unchanged.
                PrevReference = dr("SerialNumber")

nextCheck:
            Next
            ds(0) = Nothing

            ' IsError stays 0 only if no row reached a failure branch.
            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            CreateLog("TransferPhysicalStockTransaction -- " & ex.Message)
            blnError = False
        End Try
        ShrinkDB()
        Return blnError
    End Function

End Class

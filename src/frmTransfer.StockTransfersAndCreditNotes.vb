' Copies stock transfers and credit notes from the FR5 database into FR6 tables. It reads rows
' through FR5Conn and writes each one as an SQL insert built from strings. The stock transfer
' routine reads transfer master and child rows sorted by serial number. It maps warehouses to FR6
' location or warehouse IDs according to the company's multi-location flag, parses each MemoID
' into voucher prefix, number and YMD, then writes one header per serial and one detail per row.
' The credit note routine writes one TransactionMaster, two balancing TransactionChild rows and
' one RefMaster row per grouped credit note, all under a single serial. Both routines share the
' class-level ds(0), ProcRow, the fgFR6T2 cells and blnError, which returns True when nothing was
' flagged as an error.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Stock Transfer Transaction"

    ' Stock Transfer Mtaster And Detail to Header and Detail
    Private Function TransferStockTransferTransaction() As Boolean
        ' Any exception that escapes the row loop is logged and makes the function return False.
        ' ShrinkDB still runs after End Try in both cases.
        Try
            ' Closing first means Open always starts from a closed connection, whatever state an
            ' earlier step left it in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0

            ds(0) = Nothing

            Dim FromLocCode As String
            Dim FromLocID As String
            Dim ToLocID As String
            Dim UpdateLocID As String
            Dim PreviousSerialNumber As Double
            Dim FailedSerialNumber As Double

            ' Rows 13 and 14 are the fgFR6T2 rows that count headers and details below. Setting
            ' them back to back leaves ProcRow at 14.
            ProcRow = 13
            ProcCount = 0

            ProcRow = 14
            ProcCount = 0

            Dim strSQL As String
            Dim ChildID As String
            Dim ProductID As String
            Dim FromWareHouseName As String
            Dim ToWareHouseName As String
            Dim WareHouseName As String
            Dim RowValue As Long = 1
            Dim RowData As Integer
            Dim IsError As Integer = 0
            Dim UserId As Integer
            Dim DefaultFromWarehouseID As String
            Dim DefaultToWarehouseID As String
            Dim IsProduction As Integer
            Dim ModifyLocationID As Integer
            Dim CostCenterID As Integer
            Dim VchIdPreFix As String
            Dim VchNumber As String
            Dim VchIdYMD As String

            Dim RowCnt As Integer
            Dim WarehouseRowCnt As Integer


            'Get Company Name 
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            For Each dr As DataRow In ds(0).Tables(0).Rows
                ' A null UseMultiLocation becomes 0, which takes the single-location branch below.
                IsMultiLocation = IIf(IsDBNull(dr(1)), 0, dr(1))
                CompanyName = dr(0).ToString
                I = I + 1
            Next
            ds(0) = Nothing

            strSQL = ""
            ' Missing warehouses default to '0001' and a missing rate to 0. The operator's print
            ' name maps to the lowest FR6 UserID with that name, or to '1' when none matches. The
            ' ORDER BY keeps each serial's rows together, which the header logic relies on.
            strSQL = "SELECT TM.SerialNumber,isnull(TM.MemoID,'') as MemoID,isnull(TM.MemoDate,'') as MemoDate,isnull(TM.FromWarehouse,'0001') as FromWarehouse, isnull(TM.ToWarehouse,'0001') as ToWarehouse,isnull(TM.Remarks,'') as Remarks, isNull(U.UserID,'1') as OperatorCode, TC.ProductId, TC.ChildId,TC.Quantity, isnull(TC.Rate,0) as Rate FROM TransferMaster AS TM INNER JOIN TransferChild AS TC ON TM.SerialNumber = TC.SerialNumber LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID FROM " & m_FR6Data & "..UserMaster GROUP BY PrintName) AS U ON TM.OperatorCode = U.PrintName WHERE TM.CompanyCode='0001' AND TM.TempID = -1 AND TM.MemoDate " & GblDateRange & " ORDER BY TM.SerialNumber,TC.ProductId"

            ds(0) = clsDataAccess.ExecuteDataSet(strSQL, FR5Conn)
            RowCnt = 1
            WarehouseRowCnt = 4
            UserId = 1
            ModifyLocationID = 1
            IsProduction = 1
            CostCenterID = 1
            RowData = 0
            FromLocCode = 0.0001
            ' These defaults of 1 are what the inserts use whenever a lookup below finds nothing.
            FromLocID = 1
            DefaultFromWarehouseID = 1
            ToLocID = 1
            DefaultToWarehouseID = 1
            UpdateLocID = 1
            I = 1


            For Each dr As DataRow In ds(0).Tables(0).Rows

                ' The warehouse lookups run with both connections closed; the insert path reopens
                ' them before writing.
                FR5Conn.Close()
                FR6Conn.Close()


                'If Multilocation then use warehouse as a location
                If IsMultiLocation = True Then
                    DefaultFromWarehouseID = 1

                    ' When a warehouse lookup finds nothing, its location ID stays 1.
                    FromLocID = 1
                    ToLocID = 1
                    UpdateLocID = 1
                    ' Each lookup runs twice: once to test the row count and once to read the
                    ' name.
                    If ReturnFieldNameFromFR5(dr!FromWarehouse, "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        FromWareHouseName = ReturnFieldNameFromFR5(dr!FromWarehouse, "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        FromLocID = ReturnFieldIdFromFR6(FromWareHouseName, "LocationMaster", "LocationName", "LocationID")

                    End If

                    DefaultToWarehouseID = 1
                    If ReturnFieldNameFromFR5(dr!ToWarehouse, "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        ToWareHouseName = ReturnFieldNameFromFR5(dr!ToWarehouse, "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        ToLocID = ReturnFieldIdFromFR6(ToWareHouseName, "LocationMaster", "LocationName", "LocationID")
                    End If


                    'Update Warehouse ID
                    If ReturnFieldNameFromFR5(dr!SerialNumber.ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        WareHouseName = ReturnFieldNameFromFR5(dr!SerialNumber.ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString

                        ' "[NONE]" maps straight to location 1 without an FR6 lookup.
                        If WareHouseName = "[NONE]" Then
                            UpdateLocID = 1
                        Else
                            UpdateLocID = ReturnFieldIdFromFR6(WareHouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If

                    ' A -1 from the FR6 lookup is replaced by 1, so every insert gets a positive
                    ' ID.
                    If FromLocID = -1 Then FromLocID = 1
                    If ToLocID = -1 Then ToLocID = 1
                    If UpdateLocID = -1 Then UpdateLocID = 1

                Else

                    'Get Warehouse ID
                    If ReturnFieldNameFromFR5(dr!FromWarehouse, "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        ' In this branch a failed lookup leaves DefaultFromWarehouseID at the
                        ' value from the previous row, because nothing resets it per row.
                        WareHouseName = ReturnFieldNameFromFR5(dr!FromWarehouse, "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        DefaultFromWarehouseID = ReturnFieldIdFromFR6(WareHouseName, "WarehouseMaster", "warehouseName", "WarehouseID")
                        If DefaultFromWarehouseID = -1 Then DefaultFromWarehouseID = 1
                    End If


                    If ReturnFieldNameFromFR5(dr!ToWarehouse, "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        WareHouseName = ReturnFieldNameFromFR5(dr!ToWarehouse, "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        DefaultToWarehouseID = ReturnFieldIdFromFR6(WareHouseName, "WarehouseMaster", "warehouseName", "WarehouseID")
                        If DefaultToWarehouseID = -1 Then DefaultToWarehouseID = 1
                    End If
                End If

                ' UserId is an Integer, so the operator code text is converted implicitly. A
                ' non-numeric code raises an exception that ends the run.
                UserId = dr!OperatorCode.ToString
                ProductID = dr!ProductId
                ChildID = dr!ChildID.ToString

                'Update Remarks 
                If dr!Remarks.ToString.ToUpper = "CON" Then
                    IsProduction = 0
                ElseIf dr!Remarks.ToString.ToUpper = "PRO" Then
                    IsProduction = 1
                End If
                'Update MemoID
                Dim MemoIDParts As String()
                ' MemoID parsing. "A/B/C/25" has four parts, so the prefix is "A/B", the number is
                ' "25" and the YMD comes from MemoDate. "INV/2/7" gives prefix "INV/2", number
                ' "7" and no YMD. Without a slash the whole MemoID is the number and the prefix is
                ' empty.
                If InStr(dr!MemoID, "/") > 0 Then
                    MemoIDParts = dr!MemoID.ToString.Split("/")
                    VchNumber = MemoIDParts(UBound(MemoIDParts))
                    If UBound(MemoIDParts) = 3 Then
                        VchIdPreFix = MemoIDParts(0) & "/" & MemoIDParts(1)
                        VchIdYMD = GetYMD(CDate(dr!MemoDate.ToString), "Daily")
                    Else
                        ' The prefix is everything before the last slash. For "INV/2/7": 7
                        ' characters minus 1 for the number minus 1 for the slash gives 5
                        ' characters, "INV/2".
                        VchIdPreFix = Mid(dr!MemoID.ToString, 1, Len(dr!MemoID.ToString) - Len(VchNumber) - 1)
                        VchIdYMD = ""
                    End If
                Else
                    VchNumber = dr!MemoID.ToString
                    VchIdPreFix = ""
                    VchIdYMD = ""
                End If

                ' An empty number, from an empty MemoID or one ending in "/", becomes 1 with a
                ' RandomNumber() YMD. The log line records UserNumber and the serial.
                If VchNumber = "" Then
                    VchIdYMD = RandomNumber()
                    VchNumber = 1
                    CreateLog("TransferStockTransferTransaction -- " & "MemoID Converted to " & UserNumber & "/1  Serial Number : " & dr!SerialNumber.ToString)
                End If
                ' A blank product is logged and marks the run as failed. It writes nothing and
                ' leaves PreviousSerialNumber unchanged.
                If ProductID = "" Or ProductID Is Nothing Then
                    CreateLog("TransferStockTransferTransaction -- " & " No Data found for product : " & dr!ProductId)
                    IsError = 1
                Else

                    FR5Conn.Open()
                    FR6Conn.Open()
                    Try
                        ' The remaining rows of a transfer whose row failed are skipped.
                        If FailedSerialNumber = dr!SerialNumber Then Continue For
                        ' A header is written only when the serial number differs from the
                        ' previous row's. The query sorts by SerialNumber, so each transfer's rows
                        ' arrive together and get one header plus one detail per row.
                        ' PreviousSerialNumber starts at 0, so the first row always writes a
                        ' header.
                        If PreviousSerialNumber <> dr!SerialNumber Then
                            Try
                                'StockTransferHeader
                                strSQL = "insert into " _
                                       & "StockTransferHeader(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID, Narration, FromLocationID, FromWarehouseID, ToLocationID, ToWarehouseID,CreateLocationId, ModifyLocationID, UserID ) " _
                                    & "values(" & dr!SerialNumber.ToString & ",'" & dr!MemoDate.ToString _
                                    & "','" & VchIdPreFix.Replace("'", "''") & "','" & VchIdYMD & "'," & VchNumber & ",18,'" & dr!Remarks.ToString.Replace("'", "''") & "'," & FromLocID & "," & DefaultFromWarehouseID & "," & ToLocID & "," & DefaultToWarehouseID & "," & UpdateLocID & "," & UpdateLocID & "," & UserId & ")"
                                clsDataAccess.InsTableData(strSQL)
                                ProcRow = 13
                                ' Cell (13, 1) of fgFR6T2 shows how many headers have been written
                                ' so far.
                                Me.fgFR6T2(13, 1) = RowValue
                                RowValue = RowValue + 1
                            Catch ex As Exception
                                ' A unique-key violation is retried once with RandomNumber() as
                                ' the YMD. If the retry also fails, the exception reaches the
                                ' per-row Catch, which marks the serial failed and deletes what
                                ' was written for it.
                                If ex.Message.ToLower.Contains("unique") = True And ex.Message.Contains("duplicate key") = True Then

                                    'StockTransferHeader
                                    strSQL = "insert into " _
                                           & "StockTransferHeader(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID, Narration, FromLocationID, FromWarehouseID, ToLocationID, ToWarehouseID,CreateLocationId, ModifyLocationID, UserID ) " _
                                        & "values(" & dr!SerialNumber.ToString & ",'" & dr!MemoDate.ToString _
                                        & "','" & VchIdPreFix.Replace("'", "''") & "','" & RandomNumber() & "'," & VchNumber & ",18,'" & dr!Remarks.ToString.Replace("'", "''") & "'," & FromLocID & "," & DefaultFromWarehouseID & "," & ToLocID & "," & DefaultToWarehouseID & "," & UpdateLocID & "," & UpdateLocID & "," & UserId & ")"
                                    clsDataAccess.InsTableData(strSQL)
                                    ProcRow = 13
                                    Me.fgFR6T2(13, 1) = RowValue
                                    RowValue = RowValue + 1

                                    CreateLog("TransferStockTransferTransaction -- " & "StockTransferHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & dr!SerialNumber.ToString)
                                Else
                                    ' Any other header error deletes whatever header exists for
                                    ' the serial. It leaves FailedSerialNumber unset, so later
                                    ' rows of the same serial are still attempted.
                                    CreateLog("TransferStockTransferTransaction -- " & " " & ex.Message & "StockTransfer Serial Number : " & dr!SerialNumber.ToString)
                                    IsError = 1
                                    clsDataAccess.ExecuteDataSet("Delete from StockTransferHeader where SerialNumber=" & dr!SerialNumber, FR6Conn)
                                    Continue For
                                End If
                            End Try
                        End If

                        'Stock Transfer Detail
                        clsDataAccess.InsTableData("insert into " _
                                & " StockTransferDetail(SerialNumber, ProductID, ChildID, LocationCode, Quantity, PurchaseCost, FromLocationID, FromWarehouseID, ToLocationID, ToWarehouseID)" _
                                & " values(" & dr!SerialNumber.ToString & ",'" & ProductID.Replace("'", "''") _
                                & "', '" & ChildID.Replace("'", "''") & "','001'," & dr!Quantity & "," & dr!Rate & "," & "" & FromLocID & "," & DefaultFromWarehouseID & "," & ToLocID & "," & DefaultToWarehouseID & ")")
                        ProcRow = 14
                        ' Cell (14, 1) counts the details written across all transfers.
                        Me.fgFR6T2(14, 1) = I
                        I = I + 1
                    Catch ex As Exception
                        ' A failure anywhere in the row rolls back the whole serial by deleting
                        ' its header and every detail already written. FailedSerialNumber then
                        ' makes its later rows skip.
                        CreateLog("TransferStockTransferTransaction -- " & " " & ex.Message & "StockTransfer Serial Number : " & dr!SerialNumber.ToString)
                        IsError = 1
                        FailedSerialNumber = dr!SerialNumber
                        clsDataAccess.ExecuteDataSet("Delete from StockTransferHeader where SerialNumber=" & dr!SerialNumber, FR6Conn)
                        clsDataAccess.ExecuteDataSet("Delete from StockTransferDetail where SerialNumber=" & dr!SerialNumber, FR6Conn)
                    End Try

                    ' This is set after the detail attempt, even if the detail failed; a failed
                    ' detail marks the serial so its remaining rows are skipped. After a failed
                    ' header the Continue For skips this line, so the next row with the same
                    ' serial tries the header again.
                    PreviousSerialNumber = dr!SerialNumber
                End If

            Next

            ds(0) = Nothing
            ' blnError is True when nothing failed; this is the value the function returns.
            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            CreateLog("TransferStockTransferTransaction -- " & ex.Message)
            blnError = False
        End Try
        ' An exception thrown by ShrinkDB is not caught here and would leave the function.
        Call ShrinkDB()
        Return blnError


    End Function


#End Region

#Region "Credit Note"

    Private Function TransferCreditNoteTransaction() As Boolean
        ' Errors in the TransactionChild and RefMaster inserts are logged but do not set IsError,
        ' so they alone leave the result True.
        Try
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0

            ProcRow = 1
            ProcCount = 0

            ProcRow = 2
            ProcCount = 0

            ProcRow = 3
            ProcCount = 0

            ' This early return skips ShrinkDB and the two follow-up transfers at the end, because
            ' they sit after End Try.
            If isCheckAccountAtPartialMigration = True Then
                Return True
            End If


            Dim SerialNumber As Double
            Dim VoucherID As String
            Dim VoucherNo As String
            Dim IsError As Integer
            Dim RowNo As Integer
            Dim RowValue As Integer

            Dim AccountID As String
            Dim CostCenterID As String
            Dim ContraID As String
            Dim VchIDYMD As String
            Dim TransAmt As Double

            ds(0) = Nothing

            RowValue = 1
            SerialNumber = 0
            ' VoucherNo is a String. VoucherNo + 1 converts it to a number, so it counts 1, 2, 3,
            ' but only the first row's value reaches the master insert.
            VoucherNo = 1
            AccountID = 51
            ContraID = 51
            CostCenterID = 1
            RowNo = 0
            TransAmt = 0
            IsError = 0
            RowValue = 1

            ' Amounts are summed over positive rows for each MemoID, Remarks, MemoDate, UserID and
            ' Type, so each result row is one grouped credit note.
            ds(0) = clsDataAccess.ExecuteDataSet("Select Type,isnull(MemoID,'') as MemoID,sum(amount) as Amount,isnull(Remarks,'') as Remarks,isnull(MemoDate,'') as MemoDate,isnull(UserID,1) as UserID from CreditNote where CompanyCode='0001' AND Amount > 0 group by MemoID,Remarks,MemoDate,UserID,Type", FR5Conn)

            Dim strSQL As String

            strSQL = ""

            ' The AutoNumber counter is first set from CheckFr6Data. GenerateSerialNumber then
            ' issues a single serial that every row in the loop shares, since it is never
            ' regenerated.
            strSQL = "Update AutoNumber Set LastNumber=" & CheckFr6Data("TransactionMaster", "SerialNumber") & " where TableName='TransactionMaster' and FieldName='SerialNumber'"
            clsDataAccess.ExecuteDataSet(strSQL, FR6Conn)

            SerialNumber = GenerateSerialNumber(FR6Conn, "TransactionMaster", "SerialNumber", 1, Nothing)

            For Each dr As DataRow In ds(0).Tables(0).Rows
                RowNo = RowNo + 1

                ' The running total includes the current row. Rows of 100 and 250 give one debit
                ' and one credit of 350 when the last row is reached.
                TransAmt = TransAmt + dr!Amount
                FR5Conn.Close()
                FR6Conn.Close()
                VoucherID = 5


                FR5Conn.Open()
                FR6Conn.Open()
                ' This conversion sits outside the inner Try blocks, so a MemoDate that CDate
                ' cannot parse ends the whole run through the outer Catch.
                VchIDYMD = GetYMD(CDate(dr!MemoDate.ToString), "Daily")

                Try
                    ' Only the first row writes TransactionMaster, using its MemoDate and
                    ' VoucherNo 1, with VoucherID set to 5 and UserID 1.
                    If RowNo = 1 Then
                        'Transaction Master
                        clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)" _
                                                        & "values('" & SerialNumber & "','" & dr("MemoDate").ToString _
                                                        & "','" & VchIDYMD & "'," & VoucherNo & ", " & VoucherID & ",'System generated voucher during Migration.',1)")
                    End If
                Catch ex As Exception
                    ' On a duplicate key the master is retried with RandomNumber() as the YMD and
                    ' the row's Remarks as the narration. A failing retry raises out to the outer
                    ' Catch and returns False.
                    If ex.Message.ToLower.Contains("unique") = True And ex.Message.Contains("duplicate key") = True Then

                        clsDataAccess.InsTableData("insert into TransactionMaster(SerialNumber, VoucherDate, VchIDYMD, VchNumber, VoucherID, Narration,UserID)" _
                                & "values('" & SerialNumber & "','" & dr("MemoDate").ToString _
                                & "','" & RandomNumber() & "'," & VoucherNo & ", " & VoucherID & ",'" & dr("Remarks").ToString.Replace("'", "''") & "',1)")
                        CreateLog("TransferCreditNoteTransaction -- " & " TransactionMaster Change to " & UserNumber)
                    Else
                        CreateLog("TransferCreditNoteTransaction -- " & " " & ex.Message)
                        IsError = 1
                    End If
                End Try

                Try
                    ' Only on the last row does the accumulated total go into one debit row (ToBy
                    ' 43) and one credit row (ToBy 42) with equal amounts. An empty result set
                    ' writes no child rows.
                    If RowNo = ds(0).Tables(0).Rows.Count Then
                        'Transaction Child
                        clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )" _
                                                    & "values('" & SerialNumber & "'," & 43 & "," & AccountID & "," & CostCenterID & ", " & ContraID & "," & TransAmt & "," & 0 & ",'')")

                        'credit sides
                        clsDataAccess.InsTableData("insert into TransactionChild(SerialNumber, ToBy, AccountID, CostCenterID, ContraID, DebitAmount, CreditAmount, ReconciliationDate )" _
                                                    & "values('" & SerialNumber & "'," & 42 & "," & AccountID & "," & CostCenterID & ", " & ContraID & "," & 0 & "," & TransAmt & ",'')")

                    End If
                    VoucherNo = VoucherNo + 1
                    ProcRow = 15
                    ' Cell (15, 1) of fgFR6T2 counts the rows processed, whether or not the child
                    ' inserts ran.
                    Me.fgFR6T2(15, 1) = RowValue
                    RowValue = RowValue + 1
                Catch ex As Exception
                    CreateLog("TransferCreditNoteTransaction -- " & " " & ex.Message)
                End Try

                ' Each grouped row adds a RefMaster entry under the shared serial, with its MemoID
                ' as the reference name and its own amount as the credit.
                Try
                    'Ref Master
                    clsDataAccess.InsTableData("insert into RefMaster(SerialNumber, AccountID, ToBy,RefType, RefName, RefDate, DebitAmount, CreditAmount)" _
                                                & "values('" & SerialNumber & "'," & AccountID & "," & 42 & ",46," _
                                                & "'" & dr("MemoID").ToString.Replace("'", "''") & "','" + dr("MemoDate").ToString & "'," & 0 & "," & dr("Amount") & ")")
                Catch ex As Exception
                    CreateLog("TransferCreditNoteTransaction -- " & " " & ex.Message)
                End Try

            Next

            ds(0) = Nothing

            If IsError = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            CreateLog("TransferCreditNoteTransaction -- " & ex.Message)
            blnError = False
        End Try

        ' These three calls run after both success and failure. blnError is returned only after
        ' TransferPayment and TransferDueFromCustomerTransaction finish, so any change they make
        ' to it would become this function's result.
        Call ShrinkDB()
        TransferPayment()
        TransferDueFromCustomerTransaction()
        Return blnError
    End Function

#End Region


End Class

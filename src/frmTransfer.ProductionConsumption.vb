' Copies production and consumption records from the database reached through FR5Conn into the
' ProdConsHeader and ProdConsDetail tables reached through FR6Conn. TransferProdConsTransaction
' first reads the company's multi-location flag. It then selects the Production rows in the date
' range, ordered by serial number, and walks them: the first row of each serial writes one header,
' and every row writes one detail line. ExecuteInsert binds its arguments by position as @p0, @p1
' and so on and runs each insert on FR6Conn. After the loop ShrinkDB runs, and the function
' returns blnError.
#Region "Imports"

Imports System.Data.SqlClient
Imports Microsoft.Win32

Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Imports C1.Win.C1FlexGrid

Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo

Imports DataTransfer.clsTransferoptions
#End Region

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Variable Declaration Part"

#End Region

#Region "Procedure Part"

#Region "Transfer ProdCons"

    ''' <summary>
    ''' Returns blnError, which ends True only when no row set intFailCount to 1 and no exception
    ''' reached the outer Catch; in every other case it ends False.
    ''' </summary>
    Private Function TransferProdConsTransaction() As Boolean

        Try
            ' Each connection is closed and then opened, so both start open whatever state an
            ' earlier step left them in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing

            ProcRow = 12
            ProcCount = 0
            Dim intFailCount As Integer = 0
            'get Company Name
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CompanyName,UseMultiLocation FROM Companymaster ", FR5Conn)
            I = 1
            ' If Companymaster holds several rows, the last row's name and flag win.
            For Each rowCompany As DataRow In ds(0).Tables(0).Rows
                ' A NULL UseMultiLocation counts as 0, so the single-location branch is taken for
                ' every row.
                IsMultiLocation = IIf(IsDBNull(rowCompany(1)), 0, rowCompany(1))
                CompanyName = rowCompany(0).ToString()
                I = I + 1
            Next
            ds(0) = Nothing

            ' Rows with a missing warehouse or location fall back to ID 1, and rows with a missing
            ' operator fall back to user 1. Operators are matched by PrintName in UserMaster, with
            ' MIN(UserID) picking one ID when several users share a name. Ordering by SerialNumber
            ' keeps each voucher's rows together, which the header and skip logic depends on.
            Dim strSQL As String = "SELECT " & _
            "P.SerialNumber, " & _
            "isnull(P.MemoID,'') as MemoID, " & _
            "isnull(P.MemoDate,'') as MemoDate, " & _
            "P.ProductionID, " & _
            "isnull(P.IssueMemoID,'') as IssueMemoID, " & _
            "ISNULL(W6.WarehouseID, 1) AS WarehouseID6, " & _
            "ISNULL(WL6.LocationID, 1) AS LocationID6, " & _
            "P.ProductID, " & _
            "P.ChildID, " & _
            "P.Quantity, " & _
            "isnull(P.WarehouseID,'0001') as LocationCode, " & _
            "isnull(P.Remarks,'') as Remarks, " & _
            "isnull(P.UserRemarks,'') as UserRemarks, " & _
            "isnull(P.CostPrice,0) as CostPrice," & _
            "isnull(P.SellingPrice,0) as SellingPrice, " & _
            "isNull(U.UserID,'1') as OperatorCode, " & _
            "isnull(P.OldMemoID,'') as oldMemoID, " & _
            "isnull(P.RecordDate,'') as RecordDate, " & _
            "isnull(P.RecordTime,'') as RecordTime " & _
            "FROM Production AS P " & _
            "LEFT JOIN (SELECT PrintName, MIN(UserID) AS UserID " & _
            "FROM " & m_FR6Data & "..UserMaster " & _
            "GROUP BY PrintName) AS U ON P.OperatorCode = U.PrintName " & _
            ReturnQueryString("WarehouseMaster", "P", "W5", "W6", "") & _
            ReturnQueryString("WarehouseLocation", "P", "WL5", "WL6", "") & _
            " WHERE P.CompanyCode='0001' AND P.TempID = -1 AND P.MemoDate " & GblDateRange & _
            " ORDER BY P.SerialNumber,P.ProductID "

            ds(0) = clsDataAccess.ExecuteDataSet(strSQL, FR5Conn)

            ' These defaults carry over between rows, and the String ones hold "1" because of
            ' implicit conversion.
            Dim intUserID As Integer = 1
            Dim intIsProduction As Integer = 1
            Dim LocationID6 As String = 1
            Dim CreateLocationID As String = 1
            Dim strWarehouseID6 As String = 1

            Const strNull As String = ""
            I = 1
            Dim dblFailedSerial As Double = 0.0
            ' dblOldSerial is the previous row's serial; a header is written only when the serial
            ' changes.
            Dim dblOldSerial As Double
            Dim strVchYMD As String
            For Each rowProdCons As DataRow In ds(0).Tables(0).Rows

                ' Both connections are closed per row and reopened further down only for rows that
                ' have a product ID.
                FR5Conn.Close()
                FR6Conn.Close()

                ' In multi-location mode the detail warehouse is fixed at 1, and the header uses
                ' LocationID6 and the location looked up from the serial.
                If IsMultiLocation = True Then
                    strWarehouseID6 = 1
                    LocationID6 = rowProdCons("LocationID6")
                    ' The text after the first "." of SerialNumber is used as the WareHouseID. A
                    ' serial without "." throws here, and the outer Catch ends the whole transfer.
                    ' No match leaves location 1.
                    CreateLocationID = 1
                    If ReturnFieldNameFromFR5(rowProdCons("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows.Count > 0 Then
                        Dim strWarehouseName As String = ReturnFieldNameFromFR5(rowProdCons("SerialNumber").ToString.Split(".")(1), "WarehouseMaster", "WareHouseID").Rows(0)("WarehouseName").ToString
                        If strWarehouseName = "[NONE]" Then
                            CreateLocationID = 1
                        Else
                            ' The warehouse name from the FR5 side is matched by LocationName in
                            ' the FR6 LocationMaster; a result of -1 is reset to 1 below.
                            CreateLocationID = ReturnFieldIdFromFR6(strWarehouseName, "LocationMaster", "LocationName", "LocationID")
                        End If
                    End If

                    If LocationID6 = -1 Then
                        LocationID6 = 1
                    End If

                    If CreateLocationID = -1 Then
                        CreateLocationID = 1
                    End If
                Else
                    ' In single-location mode the header locations keep their initial value of 1,
                    ' and only the detail warehouse comes from the row.
                    strWarehouseID6 = rowProdCons("WarehouseID6")
                End If

                ' OperatorCode is converted to Integer here; a non-numeric value throws into the
                ' outer Catch, which stops the whole transfer.
                intUserID = rowProdCons("OperatorCode").ToString()

                Dim strProdID As String = rowProdCons("ProductId")
                'Production ID
                If strProdID = "" Or strProdID Is Nothing Then
                    CreateLog("TransferProdConsTransaction --  " & _
                              "No Data found for product : " & rowProdCons("ProductId"))
                    intFailCount = 1
                Else
                    'Get ChildID
                    Dim strChildID As String = rowProdCons("ChildID").ToString()
                    'get cons and pro
                    If rowProdCons("Remarks").ToString.ToUpper = "CON" Then
                        intIsProduction = 0
                    ElseIf rowProdCons("Remarks").ToString.ToUpper = "PRO" Then
                        intIsProduction = 1
                    End If

                    Dim VchNumber As String
                    Dim VoucherPrefix As String
                    ' For example, "AB/CD/X/15" has four parts, giving number "15", prefix "AB/CD"
                    ' and a YMD built from MemoDate. "AB/X/15" gives number "15" and prefix
                    ' "AB/X", because 7 - 2 - 1 = 4 characters are kept. A MemoID without "/"
                    ' becomes the number with an empty prefix.
                    If InStr(rowProdCons("MemoID"), "/") > 0 Then
                        Dim MemoIDParts As String() = rowProdCons("MemoID").ToString().Split("/")
                        VchNumber = MemoIDParts(UBound(MemoIDParts))

                        If UBound(MemoIDParts) = 3 Then
                            VoucherPrefix = MemoIDParts(0) & "/" & MemoIDParts(1)
                            strVchYMD = GetYMD(CDate(rowProdCons("MemoDate").ToString()), "Daily")
                        Else
                            VoucherPrefix = Mid(rowProdCons("MemoID").ToString(), 1, Len(rowProdCons("MemoID").ToString()) - Len(VchNumber) - 1)
                            strVchYMD = ""
                        End If
                    Else
                        VchNumber = rowProdCons("MemoID").ToString()
                        VoucherPrefix = ""
                        strVchYMD = ""
                    End If

                    ' An empty voucher number becomes 1, and RandomNumber supplies the YMD part to
                    ' keep the header distinct.
                    If VchNumber = "" Then
                        strVchYMD = RandomNumber()
                        VchNumber = 1
                        CreateLog("TransferProdConsTransaction -- MemoID Converted to " & UserNumber & "/1  Serial Number : " & rowProdCons("SerialNumber").ToString())
                    End If

                    FR5Conn.Open()
                    FR6Conn.Open()

                    Try
                        ' dblFailedSerial holds the serial of a voucher that already failed. Its
                        ' remaining rows arrive next and are skipped.
                        If dblFailedSerial = rowProdCons("SerialNumber") Then
                            Continue For
                        ElseIf dblOldSerial <> rowProdCons("SerialNumber") Then

                            Try
                                'Transferring ProdConsHeader
                                ExecuteInsert("insert into ProdConsHeader" & _
                                "(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID," & _
                                "Narration, CreateLocationID, LocationID, ModifyLocationID,UserID)" & _
                                " values(@p0,@p1,@p2,@p3,@p4,10,@p5,@p6,@p7,@p8,@p9)", _
                                rowProdCons("SerialNumber"), _
                                rowProdCons("MemoDate").ToString(), _
                                If(VoucherPrefix, ""), If(strVchYMD, ""), _
                                If(VchNumber, ""), rowProdCons("UserRemarks").ToString(), _
                                strNull & CreateLocationID, IIf(IsMultiLocation, LocationID6, 1), CreateLocationID, _
                                intUserID)
                            Catch ex As Exception
                                ' On a unique-key duplicate, the header is inserted again with
                                ' RandomNumber as VchIDYMD and all other values unchanged. If that
                                ' retry also throws, the inner Catch removes the header and the
                                ' lines and marks the serial.
                                If ex.Message.ToLower().Contains("unique") And ex.Message.Contains("duplicate key") Then
                                    ExecuteInsert("insert into ProdConsHeader" & _
                                    "(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, VoucherID," & _
                                    "Narration, CreateLocationID, LocationID, ModifyLocationID,UserID)" & _
                                    " values(@p0,@p1,@p2,@p3,@p4,10,@p5,@p6,@p7,@p8,@p9)", _
                                    rowProdCons("SerialNumber"), _
                                    rowProdCons("MemoDate").ToString(), _
                                    If(VoucherPrefix, ""), RandomNumber(), _
                                    If(VchNumber, ""), rowProdCons("UserRemarks").ToString(), _
                                    strNull & CreateLocationID, IIf(IsMultiLocation, LocationID6, 1), CreateLocationID, _
                                    intUserID)

                                    CreateLog("TransferProdConsTransaction -- ProdConsHeader VoucherNo Change To : " & UserNumber & " where  Serial Number : " & rowProdCons("SerialNumber").ToString())
                                Else

                                    ' Any other header error marks the serial, removes any header
                                    ' saved for it and skips the row; intFailCount is not changed
                                    ' on this path.
                                    dblFailedSerial = rowProdCons("SerialNumber")
                                    clsDataAccess.ExecuteDataSet("Delete from ProdConsHeader where SerialNumber=" & dblFailedSerial, FR6Conn)
                                    Continue For
                                End If
                            End Try

                        End If

                        'Transfer ProdConsDetail Table
                        ExecuteInsert("insert into  ProdConsDetail" & _
                        "(SerialNumber, IsProduction, ProductID, ChildID, LocationCode, Quantity," & _
                        " PurchaseCost, SellingRate, WarehouseID ) values(" & _
                        "@p0,@p1,@p2,@p3,'001',@p4,@p5,@p6,@p7)", _
                        rowProdCons("SerialNumber"), intIsProduction, strProdID, _
                        strChildID, _
                        rowProdCons("Quantity"), rowProdCons("CostPrice"), _
                        rowProdCons("SellingPrice"), _
                        strNull & strWarehouseID6)

                        'ProdConsDetail -- Child Table

                        ProcRow = 12
                        fgFR6T2.Item(12, 1) = I
                        I += 1

                    Catch ex As Exception
                        CreateLog("TransferProdConsTransaction --  " & _
                                  ex.Message & "ProdCons Serial Number : " & rowProdCons("SerialNumber").ToString())
                        intFailCount = 1

                        ' A failed detail line also removes the voucher header and its lines
                        ' already written, and marks the serial. Rows still to come for that serial
                        ' are skipped.
                        dblFailedSerial = rowProdCons("SerialNumber")
                        clsDataAccess.ExecuteDataSet("Delete from ProdConsHeader where SerialNumber=" & dblFailedSerial, FR6Conn)
                        clsDataAccess.ExecuteDataSet("Delete from ProdConsDetail where SerialNumber=" & dblFailedSerial, FR6Conn)
                        ' Exit Try continues at the dblOldSerial update, so a failed row still
                        ' counts as the last serial seen.
                        Exit Try



                    End Try
                    dblOldSerial = rowProdCons("SerialNumber")

                End If
            Next
            ds(0) = Nothing
            ' blnError is True on success here, despite its name.
            If intFailCount = 0 Then
                blnError = True
            Else
                blnError = False
            End If

        Catch ex As Exception
            ' Any exception outside the per-row Try abandons the remaining rows and returns False.
            CreateLog("TransferProdConsTransaction -- " & ex.Message)

            blnError = False
        End Try
        ' ShrinkDB runs after both a completed and an aborted transfer.
        ShrinkDB()
        Return blnError
    End Function

    Private Shared Sub ExecuteInsert(ByVal strSQL As String, ByVal ParamArray values As Object())
        Using cmd As New SqlCommand(strSQL, FR6Conn)
            For intIndex As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & intIndex, If(values(intIndex), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#End Region

End Class

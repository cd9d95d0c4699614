Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

   
    ''' <summary>
    ''' Copies ProductChild rows into ProductChildMaster, with the product, type, account, warehouse
    ''' and matrix descriptions joined in. Returns True only when no row raised an error; a failing
    ''' row is logged, unless it is the ProductChildMaster primary-key clash, and the loop moves on.
    ''' </summary>
    Private Function TransferProductChildMaster() As Boolean
        Dim s, sSelect, ProductId, ChildId, ProductChildId, MatrixDesc, ProductDesc, ProductTypeDesc, AccountDesc, WarehouseDesc, LocationCode, MatrixListId1, MatrixListId2 As String
        Dim MatrixId, AccountId As Integer
        Dim rowerror As Integer
        Dim ProductRetailPrice, Markup, Margin, Discount, PurchasePrice, MinusPercentage, PlusPercentage As Double

        Try
            ' Closing before opening starts each transfer from a known connection state, whatever
            ' an earlier transfer left behind.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 2
            ProcCount = 0

            Dim PurchaseCost As Double, SalePrice As Double

            s = "" : rowerror = 0
            sSelect = ""

            ' Outside migration mode, only children that appear in a purchase, purchase order or
            ' production entry dated within GblDateRange are read. The join matches on
            ' concatenated strings: ProductID "P1" with ChildID "C2" gives "P1C2" on both sides.
            ' DISTINCT stops a pair that occurs in several documents from multiplying the rows.
            If MigrationMode = Migration.No Then
                sSelect = " INNER JOIN " & _
                        " (SELECT DISTINCT ProductID, ChildID FROM (" & _
                        "SELECT D.ProductID, D.ChildID " & _
                        "FROM PurchaseHeader AS H INNER JOIN PurchaseDetail AS D ON H.SerialNumber = D.SerialNumber " & _
                        "WHERE H.TempID = -1 AND D.TempID = -1 AND H.MemoDate " & GblDateRange & _
                        " UNION ALL " & _
                        "SELECT D.ProductID, D.ChildID " & _
                        "FROM PurchaseOrderHeader AS H INNER JOIN PurchaseOrderDetail AS D ON H.SerialNumber = D.SerialNumber " & _
                        "WHERE H.TempID = -1 AND D.TempID = -1 AND H.MemoDate " & GblDateRange & _
                        " UNION ALL " & _
                        "SELECT H.ProductID, H.ChildID " & _
                        "FROM Production AS H WHERE H.TempID = -1 AND H.MemoDate " & GblDateRange & _
                        ") AS X) AS Y ON Y.ProductID + Y.ChildID = PC.ProductID + PC.ChildID "
            End If

            ' sSelect is still empty in migration mode, so every ProductChild row is read then.
            sSelect = "SELECT distinct pc.*,mm.MatrixDescription,pm.ProductDescription,ptm.ProducttypeName,am.[Name], wm.WarehouseName FROM ProductChild pc " & sSelect & "LEFT JOIN ProductMaster pm ON pc.ProductID = pm.ProductID " & _
           "LEFT JOIN ProductTypeMaster ptm ON pc.ProductTypeID=ptm.ProductTypeID " & _
           "LEFT JOIN AccountMaster am ON pc.AccountID=am.AccountCode " & _
           "LEFT JOIN WarehouseMaster wm ON pc.WarehouseID=wm.WarehouseID " & _
           "LEFT JOIN MatrixMaster mm ON pc.MatrixID=mm.Id"

            ' The whole result set is loaded before any insert, and the per-row lookups below
            ' reuse ds(1).
            ds(0) = clsDataAccess.ExecuteDataSet(sSelect, FR5Conn)
            I = 1
            For Each dr As DataRow In ds(0).Tables(0).Rows
                ChildId = dr("childid").ToString
                ProductChildId = dr("productchildid").ToString
                ' These direct conversions raise on a NULL value. The error goes to the outer
                ' Catch, which ends the whole transfer with False instead of skipping the row.
                SalePrice = dr("saleprice")
                PurchaseCost = dr("purchasecost")
                AccountDesc = dr("name").ToString
                WarehouseDesc = dr("warehousename").ToString
                PurchasePrice = dr("purchaseprice")
                MinusPercentage = dr("minuspercent")
                PlusPercentage = dr("pluspercent")
                ProductRetailPrice = dr("maxretailprice")
                Markup = dr("markup")
                Margin = dr("margin")
                Discount = dr("discount")
                MatrixDesc = dr("matrixdescription").ToString
                ProductDesc = dr("productdescription").ToString
                ProductTypeDesc = dr("producttypename").ToString

                ' These are the defaults when a lookup finds nothing: account 1, matrix 0, and an
                ' empty ProductId, which makes the row be skipped below.
                ProductId = "" : AccountId = 1 : LocationCode = "001" : MatrixId = 0 : MatrixListId1 = 0 : MatrixListId2 = 0

                ' The product is matched in the destination by its description against
                ' ProductName; when several rows match, the first one wins.
                s = "select ProductID,ProductName from ProductMaster where ProductName='" & Replace(ProductDesc, "'", "''") & "'"
                ds(1) = clsDataAccess.ExecuteDataSet(s, FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then ProductId = ds(1).Tables(0).Rows(0)("ProductID").ToString
                ds(1) = Nothing

                ds(1) = clsDataAccess.ExecuteDataSet("select AccountID,AccountName from AccountMaster where AccountName='" & Replace(AccountDesc, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    ' Val turns a non-numeric ID into 0, and 0 is replaced by account 1, the same
                    ' default used when the name is not found.
                    AccountId = Val(ds(1).Tables(0).Rows(0)("AccountID").ToString)
                    If AccountId = 0 Then AccountId = 1
                End If
                ds(1) = Nothing


                LocationCode = "001"
                ds(1) = Nothing

                ds(1) = clsDataAccess.ExecuteDataSet("select MatrixID,MatrixName from MatrixMaster where MatrixName='" & Replace(MatrixDesc, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then MatrixId = Val(ds(1).Tables(0).Rows(0)("MatrixID").ToString)
                ds(1) = Nothing
                ' FR6Conn is closed around the two ReturnFieldIdFromFR6 calls and reopened after
                ' them, so it is open again for the insert.
                FR6Conn.Close()

                'This code is added to Set the Matrixlist Codes
                MatrixListId1 = ReturnFieldIdFromFR6(dr("Field1").ToString(), "MatrixListMaster", "DataName", "DataID")
                ' The source Field1 and Field2 values are the names looked up, and a result of -1
                ' is stored as matrix list 0.
                If MatrixListId1 = -1 Then MatrixListId1 = 0

                MatrixListId2 = ReturnFieldIdFromFR6(dr("Field2").ToString(), "MatrixListMaster", "DataName", "DataID")
                If MatrixListId2 = -1 Then MatrixListId2 = 0

                FR6Conn.Open()

                Try

                    ' A row whose product name has no match is neither inserted nor counted as an
                    ' error, but the progress counter still advances.
                    If Len(Trim(ProductId)) > 0 Then

                        s = ""

                        If MigrationMode = Migration.No Then
                            ' The delete uses the same ProductChildID plus "001" as the insert. A
                            ' row left by an earlier run with that ID is therefore removed first,
                            ' in the same batch.
                            s = " DELETE FROM ProductChildMaster WHERE ProductChildID = '" & Replace(ProductChildId, "'", "''") & "001'; "
                        End If

                        ' Numbers are rendered with the invariant culture, so 12.5 is written as
                        ' "12.5" even where the machine's culture would give "12,5" and add a
                        ' comma to the VALUES list. The source Field3 goes into the destination's
                        ' Field1.
                        s = s & "insert into ProductChildMaster(ProductID,ChildID,ProductChildID,AccountID,MatrixID,locationcode,MatrixListID1,MatrixListID2,Field1,SellingPrice,PurchaseCost,PurchaseRate,MinusPercent,PlusPercent,MRP,Markup,Margin,Discount) values('" & _
                        Replace(ProductId, "'", "''") & "','" & Replace(ChildId, "'", "''") & "','" & Replace(ProductChildId, "'", "''") & "001" & "'," & AccountId & "," & MatrixId & ",'" & LocationCode & "'," & MatrixListId1 & "," & MatrixListId2 & ",'" & Replace(dr("Field3").ToString, "'", "''") & "'," & "" & Convert.ToString(dr("SalePrice"), Globalization.CultureInfo.InvariantCulture) & "," &
                        Convert.ToString(dr("PurchaseCost"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("PurchasePrice"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("MinusPercent"), Globalization.CultureInfo.InvariantCulture) & "," & _
                        Convert.ToString(dr("PlusPercent"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("MaxRetailPrice"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("Markup"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("Margin"), Globalization.CultureInfo.InvariantCulture) & "," & Convert.ToString(dr("Discount"), Globalization.CultureInfo.InvariantCulture) & ")"

                        clsDataAccess.InsTableData(s)

                    End If

                    ProcRow = 2
                    ' The counter advances for inserted and skipped rows alike; a row that throws
                    ' jumps past this line.
                    fgFR6m3(2, 1) = I : I = I + 1

                Catch ex As Exception

                    ' A duplicate on PK_ProductChildMaster_1 is not logged, but like any other
                    ' error it still sets rowerror, so the function returns False.
                    If (ex.Message.Contains("PRIMARY KEY") And ex.Message.Contains("PK_ProductChildMaster_1")) Then
                    Else
                        CreateLog("TransferProductChildMaster -- " & ex.Message & " : Error in Product - " & ProductId & " ChildID - " & ChildId)
                    End If
                    rowerror = 1

                End Try
            Next

            ds(0) = Nothing

            ' rowerror stays 1 once any row fails, so a single bad row makes the whole transfer
            ' report False.
            If (rowerror = 0) Then blnError = True Else blnError = False
        Catch ex As Exception
            CreateLog("TransferProductChildMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function

    ''' <summary>
    ''' Copies users into usermaster, in migration mode only, skipping any username that already
    ''' exists there. The designation is resolved by name and falls back to 1.
    ''' </summary>
    Private Function TransferUserMaster() As Boolean
        Dim s, UserDesc, Upwd, PrintName, DesignationDesc As String
        Dim DesignationId, rowerror As Integer

        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 3
            ProcCount = 0

            ' Outside migration mode nothing is copied and True is returned; the later master
            ' transfers use the same gate.
            If MigrationMode = Migration.No Then Return True

            rowerror = 0 : s = ""

            s = "SELECT um.*,d.DesignationName FROM UserMaster um LEFT JOIN Designation d ON um.DesignationID=d.DesignationID"
            ds(0) = clsDataAccess.ExecuteDataSet(s, FR5Conn)
            I = 1
            For Each dr As DataRow In ds(0).Tables(0).Rows
                UserDesc = dr("userdescription").ToString
                PrintName = dr("loginname").ToString
                Upwd = dr("upassword").ToString
                DesignationDesc = dr("designationname").ToString

                DesignationId = 1

                ' Existing users are left as they are; only usernames absent from the destination
                ' reach the insert.
                ds(1) = clsDataAccess.ExecuteDataSet("select * from usermaster where username='" & Replace(UserDesc, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count = 0 Then
                    ds(2) = clsDataAccess.ExecuteDataSet("select designationid,designationname from designationmaster where designationname='" & Replace(DesignationDesc, "'", "''") & "'", FR6Conn)
                    If ds(2).Tables(0).Rows.Count > 0 Then
                        DesignationId = Val(ds(2).Tables(0).Rows(0)("designationid").ToString)
                    Else
                        DesignationId = 1
                    End If
                    ds(2) = Nothing

                    Try
                        s = "insert into usermaster(username,printname,password,designationid) values('" & Replace(UserDesc, "'", "''") & "','" & Replace(PrintName, "'", "''") & "','" & Replace(Upwd, "'", "''") & "'," & DesignationId & ")"
                        clsDataAccess.InsTableData(s)
                        ds(1) = Nothing
                        ProcRow = 3
                        fgFR6m3(3, 1) = I : I = I + 1
                    Catch ex As Exception
                        Try
                            ' On truncation the insert is retried with the username and password
                            ' cut to their first 15 characters; the print name is sent unchanged.
                            If ex.Message.Contains("String or binary data would be truncated") Then
                                s = "insert into usermaster(username,printname,password,designationid) values('" & _
                                           Replace(Mid(UserDesc, 1, 15), "'", "''") & "','" & Replace(PrintName, "'", "''") & "','" & Replace(Mid(Upwd, 1, 15), "'", "''") & "'," & DesignationId & ")"
                                clsDataAccess.InsTableData(s)

                            ElseIf ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                                s = "insert into usermaster(username,printname,password,designationid) values('" & _
                                RandomNumber() & "','" & Replace(PrintName, "'", "''") & "','" & Replace(Mid(Upwd, 1, 15), "'", "''") & "'," & DesignationId & ")"
                                clsDataAccess.InsTableData(s)

                                CreateLog("TransferUserMaster -- usermaster converted to : " & UserNumber)
                            End If

                        Catch ex1 As Exception
                            CreateLog("TransferUserMaster -- " & ex1.Message & " Username Name " & UserDesc)
                        End Try

                        ' The original error is logged and rowerror is set even when a retry
                        ' succeeded, so the function then returns False.
                        CreateLog("TransferUserMaster -- " & ex.Message & " Username trancated from " & UserDesc)
                        rowerror = 1
                    End Try
                End If
            Next

            ds(0) = Nothing
            If (rowerror = 0) Then blnError = True Else blnError = False
        Catch ex As Exception
            CreateLog("TransferUserMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function

    ''' <summary>
    ''' Copies cancellation reasons except the [NONE] and [None] entries, taking the three flag
    ''' columns as they are. A row whose insert fails is logged and skipped, and the function still
    ''' returns True.
    ''' </summary>
    Private Function TransferCancellationReasonMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 4
            ProcCount = 0

            If MigrationMode = Migration.No Then Return True

            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CancellationReasonDescription,ReduceInventory,PrintOnReceipt,PrintOnKOT FROM RestCancellationReason where CancellationReasonDescription not in('[NONE]','[None]')", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                Try
                    ' dr(1) to dr(3) are placed in the SQL unquoted, by their string form.
                    clsDataAccess.InsTableData("insert into CancellationReasonMaster(CancellationReasonName,ReduceInventory,PrintOnReceipt,PrintOnKOT) values('" & Replace(dr(0).ToString, "'", "''") & "'," & dr(1) & "," & dr(2) & "," & dr(3) & ")")
                Catch ex As Exception
                    ' A duplicate name is retried with RandomNumber as the name. If that retry
                    ' throws, the error reaches the outer Catch and the remaining reasons are not
                    ' copied.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                        clsDataAccess.InsTableData("insert into CancellationReasonMaster(CancellationReasonName,ReduceInventory,PrintOnReceipt,PrintOnKOT) values('" & RandomNumber() & "'," & dr(1) & "," & dr(2) & "," & dr(3) & ")")

                        CreateLog("TransferCancellationReasonMaster --  CancellationReasonName Change to " & UserNumber)
                    Else
                        CreateLog("TransferCancellationReasonMaster -- " & ex.Message)
                    End If

                End Try

                ProcRow = 4
                fgFR6m3(4, 1) = I : I = I + 1
            Next
            ds(0) = Nothing

            blnError = True
        Catch ex As Exception
            CreateLog("TransferCancellationReasonMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function

    ''' <summary>
    ''' Writes one ForcedQuestionMaster row for each distinct source question, with up to five of
    ''' its child ProductIDs as answers.
    ''' </summary>
    Private Function TransferForcedQuestionMaster() As Boolean
        'This procedure will transfer all the forced questions and its associated items.
        Dim s, Answers(), ForcedQuestionMasterDesc As String
        Dim EnforceAnswer, NoOfChoices As Integer

        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 5
            ProcCount = 0

            If MigrationMode = Migration.No Then Return True

            s = ""

            ' Only the IDs are read here; each question is then read again together with its
            ' children.
            s = "SELECT DISTINCT ForcedQuestionID FROM RestForcedQuestionMaster where ForcedQuestionName not in('[NONE]','[None]')"
            ds(0) = clsDataAccess.ExecuteDataSet(s, FR5Conn)

            ' Five answer slots match Answer1 to Answer5. Each is reset to a single space for
            ' every question, so unused slots are stored as " ". Child products after the fifth
            ' have no slot and are not stored.
            ReDim Answers(4)

            For Each dr As DataRow In ds(0).Tables(0).Rows

                Answers(0) = " " : Answers(1) = " " : Answers(2) = " " : Answers(3) = " " : Answers(4) = " "
                ' The LEFT JOIN gives one row per child product, repeating the question's columns.
                ' A question with no children gives one row with a NULL ProductID, so Answer1
                ' becomes an empty string.
                s = "SELECT rfq.ForcedQuestionID,rfq.ForcedQuestionName,rfq.EnforceAnAnswer,rfq.NumberOfChoices,rfqc.ProductID " & _
                    "FROM RestForcedQuestionMaster rfq LEFT JOIN RestForcedQuestionChild rfqc ON rfq.ForcedQuestionID=rfqc.ForcedQuestionID " & _
                    "where rfq.ForcedQuestionID=" & dr(0) & ""
                ds(1) = clsDataAccess.ExecuteDataSet(s, FR5Conn)

                ForcedQuestionMasterDesc = "" : EnforceAnswer = 0 : NoOfChoices = 0

                If ds(1).Tables(0).Rows.Count > 0 Then
                    ' Name and flags come from the first row, since every joined row repeats them;
                    ' a NULL here reaches the outer Catch.
                    ForcedQuestionMasterDesc = ds(1).Tables(0).Rows(0)("ForcedQuestionName")
                    EnforceAnswer = ds(1).Tables(0).Rows(0)("EnforceAnAnswer")
                    NoOfChoices = ds(1).Tables(0).Rows(0)("NumberOfChoices")
                End If

                I = 1

                For Each dr1 As DataRow In ds(1).Tables(0).Rows

                    If I <= 5 Then Answers(I - 1) = dr1("ProductID").ToString

                    ProcRow = 5
                    fgFR6m3(5, 1) = I : I = I + 1
                Next

                ' Any failure here reaches the outer Catch and stops the remaining questions.
                clsDataAccess.InsTableData("insert into ForcedQuestionMaster(ForcedQuestionName,EnforceAnswer,NoOfChoice,Answer1,Answer2,Answer3,Answer4,Answer5) values('" & Replace(ForcedQuestionMasterDesc, "'", "''") & "'," & EnforceAnswer & "," & NoOfChoices & ",'" & Replace(Answers(0), "'", "''") & "','" & Replace(Answers(1), "'", "''") & "','" & Replace(Answers(2), "'", "''") & "','" & Replace(Answers(3), "'", "''") & "','" & Replace(Answers(4), "'", "''") & "')")

                ds(1) = Nothing
            Next
            ds(0) = Nothing

            blnError = True
        Catch ex As Exception
            CreateLog("TransferForcedQuestionMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function

    Private Function TransferForcedQuestionChildMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0

            ds(0) = Nothing
            ProcRow = 6
            fgFR6m3(6, 1) = I
            ds(0) = Nothing

            If MigrationMode = Migration.No Then Return True

            blnError = True
        Catch ex As Exception
            CreateLog("TransferProc30 -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    ''' <summary>
    ''' Turns each source table into one LayoutMaster row and its filled slots into LayoutChild
    ''' rows. The new LayoutId is found by name after each master insert.
    ''' </summary>
    Private Function TransferLayoutMaster() As Boolean

        Dim s, MasterLayout, layoutnumber As String
        Dim ChildRow As String
        Dim ColIndex As Integer
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 7
            ProcCount = 0

            If MigrationMode = Migration.No Then Return True

            s = ""
            MasterLayout = ""

            ChildRow = 0
            layoutnumber = 1
            ColIndex = 1
            ' Ordering by TableId keeps each table's child rows together, which the name-change
            ' test below relies on.
            s = "Select RM.TableId,RM.TableName,RC.* From RestTableMaster RM,RestTableChild RC where Rm.TableId = Rc.TableId order by RM.Tableid"
            ds(0) = clsDataAccess.ExecuteDataSet(s, FR5Conn)
            I = 1
            For Each dr As DataRow In ds(0).Tables(0).Rows
                ' A new layout starts whenever the table name differs from the previous row's, and
                ' ChildRow restarts at 1 for it.
                If MasterLayout <> dr("TableName").ToString Then
                    s = ""
                    s = "insert into LayoutMaster(LayoutName) values('" & Replace(dr("TableName").ToString, "'", "''") & "')"
                    clsDataAccess.InsTableData(s)
                    FR6Conn.Close()
                    ' The LayoutId is looked up by the name just inserted, with FR6Conn closed
                    ' around the lookup as in the product child transfer.
                    layoutnumber = ReturnFieldIdFromFR6(dr("TableName").ToString, "LayoutMaster", "LayoutName", "LayoutId")
                    FR6Conn.Open()
                    ChildRow = 1

                End If
                ' Columns 4 to 13 are the ten fields after RM.TableId, RM.TableName and the first
                ' two RestTableChild columns. Empty ones are skipped but still use up a position,
                ' so a table's second child row fills positions 11 to 20.
                For ColIndex = 4 To 13
                    If dr(ColIndex).ToString <> "" Then
                        s = ""
                        s = "Insert into LayoutChild(LayoutId,Position,TableName) values(" & layoutnumber & "," & ChildRow & ",'" & Replace(dr(ColIndex).ToString, "'", "''") & "')"
                        clsDataAccess.InsTableData(s)
                    End If
                    ChildRow = ChildRow + 1
                Next ColIndex
                ' This is set after the child inserts, so the next row is compared against this
                ' row's table.
                MasterLayout = dr("tablename").ToString
                ds(1) = Nothing

                ProcRow = 7
                fgFR6m3(7, 1) = I : I = I + 1
            Next
            ds(0) = Nothing


            blnError = True
        Catch ex As Exception
            CreateLog("TransferLayoutMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferLayoutChildMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0

            ProcRow = 8
            fgFR6m3(8, 1) = I

            ds(0) = Nothing

            If MigrationMode = Migration.No Then Return True

            blnError = True
        Catch ex As Exception
            CreateLog("TransferProc32 -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
End Class

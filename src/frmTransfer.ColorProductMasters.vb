' Copies color names and product records from the database behind FR5Conn into the schema behind
' FR6Conn, one source row at a time. Both functions reopen both connections and reset the shared
' progress fields ProcRow, ProcCount and gblImageId. Each returns True at once when MigrationMode
' is Migration.No. Otherwise each loads source rows into the shared ds(0), builds insert
' statements as strings with apostrophes doubled, and on a unique or duplicate-key error retries
' the row with RandomNumber() in place of the clashing value. Progress goes into a grid cell per
' row, and the result comes back through the shared blnError field, where True means the transfer
' finished.
Imports Fr6.DS.v1._0.MasterModule.clsDataAccess
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.SqlServer.Management.Smo
Imports Fr6.DS.v1._0.Masters
Imports Fr6.DS.v1._0.MasterModule
Imports System.Math


Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Errors on a single row are only logged and do not change the result. The function returns
    ''' False only when an exception escapes the row handling, such as a failed source read or a
    ''' failed retry insert.
    ''' </summary>
    Private Function TransferMatrixListMaster() As Boolean
        Try
            ' Closing before opening lets Open run whatever state an earlier transfer step left
            ' the connection in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 13
            ProcCount = 0
            ' Counters and ds(0) are already reset here, so a skipped transfer leaves the same
            ' shared state as a completed one.
            If MigrationMode = Migration.No Then
                Return True
            End If
            ' Every color except the two listed spellings becomes a MatrixListMaster row with
            ' ListID 3.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT ColorName FROM Color where ColorName not in('[NONE]','[None]')", FR5Conn)

            I = 1
            For Each dtrow As DataRow In ds(0).Tables(0).Rows
                Try
                    ' Replace doubles each apostrophe, so a name such as O'Neil is sent as
                    ' 'O''Neil' and stays one SQL literal.
                    clsDataAccess.InsTableData("insert into MatrixListMaster(DataName,ListID) values('" & Replace(dtrow(0).ToString, "'", "''") & "',3)")
                Catch ex As Exception
                    ' The "unique" test is case-insensitive because of ToLower, but "duplicate
                    ' key" must match exactly. Only when both appear is the row inserted again,
                    ' with RandomNumber() as the name. This retry has no Try of its own, so if it
                    ' fails the outer Catch ends the whole loop.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into MatrixListMaster(DataName,ListID) values('" & RandomNumber() & "',3)")
                        CreateLog("TransferMatrixListMaster --  MatrixListName Change to " & UserNumber)
                    Else
                        CreateLog("TransferMatrixListMaster -- " & ex.Message)
                    End If
                End Try
                ' ProcRow is set back to 13 on each pass, matching the grid row that is updated.
                ProcRow = 13
                fgFR6m2(13, 1) = I
                I += 1


            Next

            ds(0) = Nothing
            ' blnError True means success here, despite its name.
            blnError = True
        Catch ex As Exception
            ' Any exception that reaches this point stops processing the remaining colors and
            ' makes the function return False.
            CreateLog("TransferSizeMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    ''' <summary>
    ''' For each source product, target IDs for brand, subgroup, group, department, unit, matrix and
    ''' tax are looked up by name in FR6Conn and then used in the product insert. The result is
    ''' False if any row failed with an error other than a handled duplicate, or if an exception
    ''' escaped.
    ''' </summary>
    Private Function TransferProductMaster() As Boolean

        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 1
            ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If
            Dim intError As Integer = 0

            Dim strProductID As String
            Dim strProductName As String
            Dim strPrintDescription As String
            Dim intBrandID As Integer
            Dim strBrandName As String
            Dim intDepartmentID As Integer
            Dim strDepartmentName As String
            Dim intMatrixID As Integer
            Dim strMatrixDescription As String
            Dim intGroupID As Integer
            Dim strGroupName As String
            Dim intSubGroupID As Integer
            Dim strSubGroupName As String
            Dim intTaxID As Integer
            Dim strTaxName As String
            Dim intUnitID As Integer
            Dim strUnitname As String
            Dim strUPCEAN As String

            ' Inner joins on brand, MatrixMaster, TaxMaster and Units drop any product that has no
            ' matching row in those tables. The left joins with isNull turn a missing department,
            ' group or subgroup name into an empty string. PurchaseCost is the constant 0, so
            ' StandardCostPrice is always inserted as 0.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT pm.productid,pm.ProductDescription,pm.PrintDescription,pm.BrandID,pm.DepartmentID,pm.MatrixID,pm.GroupID,pm.SubGroupID,pm.TaxID,pm.UnitID,pm.upcean,b.BrandName, isNull(d.DepartmentName,'') as DepartmentName , mm.MatrixDescription,isNull(pg.GroupName,'') as GroupName,isNull(sg.SubGroupName,'') as SubGroupName, tm.TaxName, u.UnitName,pm.PrintBarcode,Pm.picture1,Pm.Picture2,Pm.ReOrderLevel,Pm.SafetyLevel,Pm.ReOrderQuantity,Pm.MinOrderQuantity,isnull(Pm.Discount,0) as Discount,Pm.AskPrice,Pm.AskQuantity,Pm.ProductRemarks,isnull(Pm.UseFIFO,0) as UseFifo,isnull(Pm.SalePrice,0) as SalePrice,0 as PurchaseCost,Pm.UserDefinedCode  FROM dbo.ProductMaster pm JOIN brand b ON pm.BrandID = b.BrandID LEFT JOIN Department d ON pm.DepartmentID=d.DepartmentID JOIN MatrixMaster mm ON pm.MatrixID=mm.Id LEFT JOIN ProductGroup pg ON pm.GroupID=pg.GroupID LEFT JOIN dbo.SubGroup sg ON pm.SubGroupID=sg.SubGroupID JOIN dbo.TaxMaster tm ON pm.TaxID=tm.TaxID JOIN dbo.Units u ON pm.UnitID=u.UnitID", FR5Conn)
            I = 1
            For Each dtrow As DataRow In ds(0).Tables(0).Rows
                ' productdescription, printdescription and upcean have no isNull in the query, so
                ' they are read with ToString and a NULL becomes an empty string.
                strProductID = dtrow("productid")
                strProductName = dtrow("productdescription").ToString
                strPrintDescription = dtrow("printdescription").ToString
                ' These defaults apply when a name lookup below finds nothing. Brand, department,
                ' group and subgroup fall back to 1. The matrix default of 4 is always
                ' overwritten, because its lookup sets either the found ID or 1.
                intBrandID = 1
                strBrandName = dtrow("brandname")
                intDepartmentID = 1
                strDepartmentName = dtrow("departmentname")
                intMatrixID = 4
                strMatrixDescription = dtrow("matrixdescription")
                intGroupID = 1
                strGroupName = dtrow("groupname")
                intSubGroupID = 1
                strSubGroupName = dtrow("subgroupname")
                intTaxID = 1
                strTaxName = dtrow("taxname")

                ' Unit keeps this source unitid when no unitmaster row has a matching name.
                intUnitID = dtrow("unitid")
                strUnitname = dtrow("unitname")
                strUPCEAN = dtrow("upcean").ToString

                ds(5) = clsDataAccess.ExecuteDataSet("select productid,productname from productmaster where productname='" & Replace(strProductName, "'", "''") & "'", FR6Conn)

                ' The branch assigns the same value already stored in strBrandName, so the lookup
                ' always uses the source brand name. The same holds for the other Val(...) <> 0
                ' checks below.
                If Val(dtrow("brandid").ToString) <> 0 Then
                    strBrandName = dtrow("brandname")
                End If

                ' The first matching row's brandid wins. Val on the text gives 0 for a non-numeric
                ' value rather than throwing.
                ds(1) = clsDataAccess.ExecuteDataSet("select brandid,brandname from brandmaster where brandname='" & Replace(strBrandName, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intBrandID = Val(ds(1).Tables(0).Rows(0)("brandid").ToString)
                End If
                ds(1) = Nothing

                If Val(dtrow("subgroupid").ToString) <> 0 Then
                    strSubGroupName = dtrow("subgroupname")
                End If

                ds(1) = clsDataAccess.ExecuteDataSet("select subgroupid,subgroupname from subgroupmaster where subgroupname='" & Replace(strSubGroupName, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intSubGroupID = Val(ds(1).Tables(0).Rows(0)("subgroupid").ToString)
                End If
                ds(1) = Nothing

                If Val(dtrow("groupid").ToString) <> 0 Then
                    strGroupName = dtrow("groupname")
                End If

                ' In the target schema, groups live in productgroupmaster, keyed by productgroupid
                ' and productgroupname.
                ds(1) = clsDataAccess.ExecuteDataSet("select productgroupid,productgroupname from productgroupmaster where productgroupname='" & Replace(strGroupName, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intGroupID = Val(ds(1).Tables(0).Rows(0)("productgroupid").ToString)
                End If
                ds(1) = Nothing

                If Val(dtrow("departmentid").ToString) <> 0 Then
                    strDepartmentName = dtrow("departmentname")
                End If

                ds(1) = clsDataAccess.ExecuteDataSet("select departmentid,departmentname from departmentmaster where departmentname='" & Replace(strDepartmentName, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intDepartmentID = Val(ds(1).Tables(0).Rows(0)("departmentid").ToString)
                End If
                ds(1) = Nothing

                If Val(dtrow("unitid").ToString) <> 0 Then
                    strUnitname = dtrow("unitname")
                End If

                ds(1) = clsDataAccess.ExecuteDataSet("select unitid,unitname from unitmaster where unitname='" & Replace(strUnitname, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intUnitID = Val(ds(1).Tables(0).Rows(0)("unitid").ToString)
                End If
                ds(1) = Nothing

                If Val(dtrow("MatrixID").ToString) <> 0 Then
                    strMatrixDescription = dtrow("MatrixDescription")
                End If

                ' The source MatrixDescription is matched against the target MatrixName. If
                ' nothing matches, the matrix falls back to 1.
                ds(1) = clsDataAccess.ExecuteDataSet("select MatrixID from Matrixmaster where MatrixName='" & Replace(strMatrixDescription, "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intMatrixID = Val(ds(1).Tables(0).Rows(0)("Matrixid").ToString)
                Else
                    intMatrixID = 1

                End If
                ds(1) = Nothing
                ' Only the first 25 characters of the tax name are compared. For example, a
                ' 30-character name is looked up by its first 25 characters. If nothing matches,
                ' the tax falls back to 1.
                ds(1) = clsDataAccess.ExecuteDataSet("select TaxID from Taxmaster where TaxName='" & Replace(Mid(strTaxName, 1, 25), "'", "''") & "'", FR6Conn)
                If ds(1).Tables(0).Rows.Count > 0 Then
                    intTaxID = Val(ds(1).Tables(0).Rows(0)("Taxid").ToString)

                Else
                    intTaxID = 1

                End If
                ds(1) = Nothing

                Try

                    ' Text columns are quoted with apostrophes doubled. Numeric and flag columns
                    ' are concatenated straight from the row without quotes, and only Discount
                    ' passes through Val first.
                    clsDataAccess.InsTableData("insert into productmaster(productid,productname,printname,upcean,brandid,subgroupid,productgroupid,departmentid,MatrixID,TaxIdSale,PrintBarcode,Picture1,Picture2,ReOrderLevel,SafetyLevel,ReOrderQuantity,MinimumOrderQuantity,ProductDiscount,AskQuantity,AskRate,ProductMessage,UseFiFo,StandardSalePrice,StandardCostPrice,UserDefinedCode,unitid) values('" & Replace(strProductID, "'", "''") & "','" & Replace(strProductName, "'", "''") & "','" & Replace(strPrintDescription, "'", "''") & "','" & Replace(strUPCEAN, "'", "''") & "'," & intBrandID & "," & "" & intSubGroupID & "," & intGroupID & "," & intDepartmentID & "," & intMatrixID & "," & intTaxID & "," & dtrow("PrintBarcode") & ",'" & Replace(dtrow("Picture1").ToString, "'", "''") & "','" & Replace(dtrow("Picture2").ToString, "'", "''") & "'," & "" & dtrow("ReOrderLevel") & "," & dtrow("SafetyLevel") & "," & dtrow("ReOrderQuantity") & "," & dtrow("MinOrderQuantity") & "," & Val(dtrow("Discount")) & "," & dtrow("AskQuantity") & "," & dtrow("AskPrice") & "," & "'" & Replace(dtrow("ProductRemarks").ToString, "'", "''") & "'" & "," & dtrow("UseFIFO") & "," & dtrow("SalePrice") & "," & dtrow("PurchaseCost") & ",'" & Replace(dtrow("UserDefinedCode").ToString, "'", "''") & "'," & intUnitID & ")")
                    ds(5) = Nothing

                    ' The counter advances here on success, and again in the Catch, so every
                    ' visited row is counted.
                    ProcRow = 1
                    fgFR6m3(1, 1) = I
                    I += 1

                Catch ex As Exception

                    ' "UPCEAN" and "ProductName" are matched case-sensitively in the error text,
                    ' so the branch chosen depends on the wording of the database error. On a
                    ' UPCEAN clash, the row is inserted again with RandomNumber() as its barcode
                    ' and every other value kept.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") And ex.Message.Contains("UPCEAN") Then
                        clsDataAccess.InsTableData("insert into productmaster(productid,productname,printname,upcean,brandid,subgroupid,productgroupid,departmentid,MatrixID,TaxIdSale,PrintBarcode,Picture1,Picture2,ReOrderLevel,SafetyLevel,ReOrderQuantity,MinimumOrderQuantity,ProductDiscount,AskQuantity,AskRate,ProductMessage,UseFiFo,StandardSalePrice,StandardCostPrice,UserDefinedCode,unitid) values('" & Replace(strProductID, "'", "''") & "','" & Replace(strProductName, "'", "''") & "','" & Replace(strPrintDescription, "'", "''") & "','" & RandomNumber() & "'," & intBrandID & "," & "" & intSubGroupID & "," & intGroupID & "," & intDepartmentID & "," & intMatrixID & "," & intTaxID & "," & dtrow("PrintBarcode") & ",'" & Replace(dtrow("Picture1").ToString, "'", "''") & "','" & Replace(dtrow("Picture2").ToString, "'", "''") & "'," & "" & dtrow("ReOrderLevel") & "," & dtrow("SafetyLevel") & "," & dtrow("ReOrderQuantity") & "," & dtrow("MinOrderQuantity") & "," & Val(dtrow("Discount")) & "," & dtrow("AskQuantity") & "," & dtrow("AskPrice") & "," & "'" & Replace(dtrow("ProductRemarks").ToString, "'", "''") & "'" & "," & dtrow("UseFIFO") & "," & dtrow("SalePrice") & "," & dtrow("PurchaseCost") & ",'" & Replace(dtrow("UserDefinedCode").ToString, "'", "''") & "'," & intUnitID & ")")

                        ' The log entry reports UserNumber as the new value.
                        CreateLog("TransferProductMaster -- UPCEAN '" & dtrow("UPCEAN").ToString & "' converted to : " & UserNumber)

                    ElseIf ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") And ex.Message.Contains("ProductName") Then
                        ' On a product-name clash, RandomNumber() replaces only productname; the
                        ' print name and barcode are kept.
                        clsDataAccess.InsTableData("insert into productmaster(productid,productname,printname,upcean,brandid,subgroupid,productgroupid,departmentid,MatrixID,TaxIdSale,PrintBarcode,Picture1,Picture2,ReOrderLevel,SafetyLevel,ReOrderQuantity,MinimumOrderQuantity,ProductDiscount,AskQuantity,AskRate,ProductMessage,UseFiFo,StandardSalePrice,StandardCostPrice,UserDefinedCode,unitid) values('" & Replace(strProductID, "'", "''") & "','" & RandomNumber() & "','" & Replace(strPrintDescription, "'", "''") & "','" & Replace(strUPCEAN, "'", "''") & "'," & intBrandID & "," & "" & intSubGroupID & "," & intGroupID & "," & intDepartmentID & "," & intMatrixID & "," & intTaxID & "," & dtrow("PrintBarcode") & ",'" & Replace(dtrow("Picture1").ToString, "'", "''") & "','" & Replace(dtrow("Picture2").ToString, "'", "''") & "'," & "" & dtrow("ReOrderLevel") & "," & dtrow("SafetyLevel") & "," & dtrow("ReOrderQuantity") & "," & dtrow("MinOrderQuantity") & "," & Val(dtrow("Discount")) & "," & dtrow("AskQuantity") & "," & dtrow("AskPrice") & "," & "'" & Replace(dtrow("ProductRemarks").ToString, "'", "''") & "'" & "," & dtrow("UseFIFO") & "," & dtrow("SalePrice") & "," & dtrow("PurchaseCost") & ",'" & Replace(dtrow("UserDefinedCode").ToString, "'", "''") & "'," & intUnitID & ")")

                        CreateLog("TransferProductMaster -- ProductName '" & strProductName & "' converted to : " & UserNumber)

                    Else
                        ' Any other failure skips the row and sets intError, so the function
                        ' returns False while the loop still carries on. A failed retry above is
                        ' not caught here; it reaches the outer Catch and ends the loop.
                        CreateLog("TransferProductMaster -- " & ex.Message & " Error in Productid : " & strProductID)
                        intError = 1
                    End If
                    ProcRow = 1
                    fgFR6m3(1, 1) = I
                    I += 1
                End Try

            Next

            ds(0) = Nothing
            ' A single skipped row is enough to make the whole transfer report failure.
            If intError = 0 Then
                blnError = True
            Else
                blnError = False
            End If
        Catch ex As Exception
            CreateLog("TransferProductMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError

    End Function

End Class

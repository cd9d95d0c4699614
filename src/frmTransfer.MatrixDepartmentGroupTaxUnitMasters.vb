' Copies lookup tables from the source database on FR5Conn into the target database on FR6Conn,
' one function per table. Each function reopens both connections, resets the shared progress
' state, returns True at once when MigrationMode is Migration.No, reads the source rows and writes
' them with InsTableData, doubling apostrophes inside the SQL literals. Target IDs are found again
' by name, so matrices, departments and taxes must be copied before product groups, tax children
' and subgroups. A unique-key clash is retried under a RandomNumber() name and logged with
' UserNumber. Progress goes into fgFR6m2 at row ProcRow, column 1, and success is returned through
' the shared blnError.
Imports DataTransfer.frmTransfer.clsDataAccess
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Master Data "
    ' Function for Transfer of MatrixMaster Table
    Private Function TransferMatrixMaster() As Boolean

        Try

            ' Close comes before Open because Open on a connection that is already open throws,
            ' while Close on a closed connection does not, so both connections end up open
            ' whatever state they were in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 6
            ProcCount = 0

            ' The shared state is reset before this check, so a skipped table still leaves its
            ' progress row and ds(0) cleared and reports success.
            If MigrationMode = Migration.No Then Return True

            ' Rows whose description is one of the two placeholder literals in the NOT IN list are
            ' not copied.
            ds(0) = ExecuteDataSet("select matrixdescription from matrixmaster where matrixdescription not in('[NONE]','[None')", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                ' The source's matrixdescription becomes the target's matrixname, and it is
                ' inserted only when no target row already has that name. Running the transfer a
                ' second time therefore adds nothing.
                ds(1) = ExecuteDataSet("select matrixname from matrixmaster where matrixname='" & dr(0).ToString.Replace("'", "''") & "'", FR6Conn)

                If ds(1).Tables(0).Rows.Count = 0 Then

                    InsTableData("insert into matrixmaster(matrixname) values('" & dr(0).ToString.Replace("'", "''") & "')")
                End If
                ds(1) = Nothing
                ProcRow = 6
                ' The cell holds the count of source rows handled so far, and rows skipped as
                ' already present are counted too.
                fgFR6m2.Item(6, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing

            ' Despite its name, blnError True means success.
            blnError = True

        Catch ex As Exception
            ' Any failure here, including a failed insert, stops the remaining rows and returns
            ' False.
            CreateLog("TransferMatrixMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError

    End Function

    ' Function for Transfer of Department Table
    Private Function TransferDepartmentMaster() As Boolean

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

            ' isnull turns a missing area into 0, so the concatenated VALUES list gets a number
            ' instead of an empty gap.
            ds(0) = ExecuteDataSet("select departmentname,isnull(AreaAllotted,0) as AreaAllotted from department where departmentname not in('[NONE]','[None')", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                Try

                    ' There is no existence check here. Duplicates are caught only by the target's
                    ' unique constraint.
                    InsTableData("insert into departmentmaster(departmentname,AreaAllotted) values('" & dr(0).ToString.Replace("'", "''") & "'," & dr(1).ToString & ")")

                Catch ex As Exception

                    ' Duplicates are recognised by the message text: "unique" is matched
                    ' case-insensitively and "duplicate key" case-sensitively.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                        ' If this retry also throws, the exception leaves the inner Catch, reaches
                        ' the outer one and ends the whole transfer with False.
                        InsTableData("insert into departmentmaster(departmentname,AreaAllotted) values('" & RandomNumber() & "'," & dr(1).ToString & ")")
                        CreateLog("TransferDepartmentMaster -- departmentname Change to " & UserNumber)

                    Else
                        ' Other insert errors are only logged. The row is dropped, the loop goes
                        ' on, and the function still returns True.
                        CreateLog("TransferDepartmentMaster -- " & ex.Message)
                    End If

                End Try

                ProcRow = 7
                fgFR6m2.Item(7, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferDepartmentMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ' Function for Transfer of Group Table
    Private Function TransferProductGroupMaster() As Boolean
        Try

            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 8
            ProcCount = 0

            If MigrationMode = Migration.No Then Return True

            ' The source department name is joined in because target department IDs differ from
            ' the source IDs, so the group is linked by name.
            ds(0) = ExecuteDataSet("select pg.GroupName,pg.DepartmentID,d.DepartmentName,isNull(pg.AreaAllotted,0) as AreaAllotted from productgroup pg JOIN Department d ON pg.DepartmentID = d.DepartmentID where groupname not in('[NONE]','[None')", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                ' This needs TransferDepartmentMaster to have run first. A department stored under
                ' a random name will not match here.
                ds(1) = ExecuteDataSet("select departmentid,departmentname from departmentmaster where departmentname='" & dr(2).ToString.Replace("'", "''") & "'", FR6Conn)

                ' When the department is not found, the group is skipped without any log entry.
                If ds(1).Tables(0).Rows.Count > 0 Then

                    Try
                        ' The department ID is taken from the first matching target row.
                        InsTableData("insert into productgroupmaster(productgroupname,departmentid,AreaAllotted) values('" & dr(0).ToString.Replace("'", "''") & "'," & ds(1).Tables(0).Rows(0)(0) & "," & dr(3).ToString & ")")

                    Catch ex As Exception

                        If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                            InsTableData("insert into productgroupmaster(productgroupname,departmentid,AreaAllotted) values('" & RandomNumber() & "'," & ds(1).Tables(0).Rows(0)(0) & "," & dr(3).ToString & ")")
                            CreateLog("TransferProductGroupMaster -- productgroupname Change to " & UserNumber)

                        Else
                            CreateLog("TransferProductGroupMaster -- " & ex.Message)
                        End If

                    End Try

                End If

                ds(1) = Nothing
                ProcRow = 8
                fgFR6m2.Item(8, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferProductGroupMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ' Function for Transfer of TaxMaster Table
    Private Function TransferTaxMaster() As Boolean
        ' vbError records whether any row reached the inner Catch.
        Dim vbError As Integer
        Try

            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            ProcRow = 9
            ProcCount = 0
            gblImageId = 0

            If MigrationMode = Migration.No Then Return True

            vbError = 0

            ds(0) = ExecuteDataSet("select taxname,taxvalue from taxmaster where taxname not in('[NONE]','[None')", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                Try
                    ' The sign of the source taxvalue becomes IncludeInRate. For example, -5 is
                    ' stored as 5 with IncludeInRate 1, and 12.5 is stored as 12.5 with 0.
                    InsTableData("insert into taxmaster(taxname,taxvalue,IncludeInRate) values('" & dr(0).ToString.Replace("'", "''") & "'," & Math.Abs(dr(1)) & "," & IIf(dr(1) < 0, 1, 0) & ")")

                Catch ex As Exception

                    If ex.Message.Contains("String or binary data would be truncated") Then

                        ' On truncation the name is cut to its first 25 characters, so a
                        ' 30-character name keeps only characters 1 to 25. TransferTaxChildMaster
                        ' and TransferSubGroupMaster look taxes up by the same cut.
                        InsTableData("insert into taxmaster(taxname,taxvalue,IncludeInRate) values('" & Mid(dr(0).ToString, 1, 25).Replace("'", "''") & "'," & Math.Abs(dr(1)) & "," & IIf(dr(1) < 0, 1, 0) & ")")

                        CreateLog("TransferTaxMaster -- TaxName : " & dr(0).ToString)


                    ElseIf ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                        InsTableData("insert into taxmaster(taxname,taxvalue,IncludeInRate) values('" & RandomNumber() & "'," & Math.Abs(dr(1)) & "," & IIf(dr(1) < 0, 1, 0) & ")")
                        CreateLog("TransferTaxMaster -- taxname Change to " & UserNumber)

                    Else
                        CreateLog("TransferTaxMaster -- " & ex.Message)
                    End If
                    ' This is set even when the retry succeeds. Any row that needed a retry
                    ' therefore makes the function return False, unlike the other transfers.
                    vbError = 1
                End Try
                ProcRow = 9
                fgFR6m2.Item(9, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing
            If vbError = 0 Then blnError = True Else blnError = False

        Catch ex As Exception
            CreateLog("TransferTaxMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ' Function for Transfer of TaxChildMaster Table
    Private Function TransferTaxChildMaster() As Boolean

        Try

            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 10
            ProcCount = 0

            If MigrationMode = Migration.No Then Return True

            ' The inner joins drop tax children whose tax or account is missing from the source.
            ' dr(3) and dr(4) are positional columns taken from tc.*.
            ds(0) = ExecuteDataSet("SELECT tc.*,tm.TaxName,am.[Name] FROM TaxChild tc JOIN TaxMaster tm ON tc.TaxID = tm.TaxID JOIN AccountMaster am ON tc.AccountCode=am.AccountCode", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                ' The name is looked up as TransferTaxMaster stores it, cut to its first 25
                ' characters. TaxID stays 0 when the tax name is not found in the target, and the
                ' row is still inserted with it.
                Dim TaxID As Integer = 0
                Dim AccountID As Integer = 0

                ds(1) = ExecuteDataSet("select taxid,taxname from taxmaster where taxname='" & Mid(dr("TaxName").ToString, 1, 25).Replace("'", "''") & "'", FR6Conn)

                If ds(1).Tables(0).Rows.Count > 0 Then

                    TaxID = CInt(ds(1).Tables(0).Rows(0)("taxid"))
                End If
                ds(1) = Nothing

                ' The source AccountMaster.Name is matched against the target's accountname.
                ds(1) = ExecuteDataSet("select accountid,accountname from accountmaster where accountname='" & dr("Name").ToString.Replace("'", "''") & "'", FR6Conn)

                If ds(1).Tables(0).Rows.Count > 0 Then

                    AccountID = CInt(ds(1).Tables(0).Rows(0)("accountid"))
                Else
                    ' An account that is not found falls back to AccountID 1.
                    AccountID = 1
                End If

                ds(1) = Nothing

                ' This insert has no inner Try, so one failed row aborts the remaining rows and
                ' returns False.
                InsTableData("insert into TaxChild(TaxID,AccountID,TaxValue,UserInputValue) values(" & TaxID & "," & AccountID & "," & Math.Abs(dr(3)) & "," & Math.Abs(dr(4)) & ")")

                ProcRow = 10
                fgFR6m2.Item(10, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferTaxChildMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ' Function for Transfer of SubGroup Table
    Private Function TransferSubGroupMaster() As Boolean
        ' The IDs are kept in String variables and are concatenated straight into the insert.
        Dim vTaxID, vTaxName, vProductGroupID, vGroupName, vMatrix, vMatrixName As String
        Try

            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 11
            ProcCount = 0

            If MigrationMode = Migration.No Then Return True

            ' These are set to 1 again for each row and only overwritten when a lookup succeeds,
            ' so a row whose tax, group or matrix is not found in the source gets 1.
            vTaxID = 1
            vTaxName = ""
            vProductGroupID = 1
            vGroupName = ""
            vMatrix = 1
            vMatrixName = ""

            ' isnull supplies 0 for a missing tax, commission or area, so the values concatenated
            ' into the insert are never empty.
            ds(0) = ExecuteDataSet("select subgroupname,GroupID,MatrixID,isNull(TaxID,0) as TaxID,isnull(Commission,0) as Commission,isnull(AreaAllotted,0) as AreaAllotted from subgroup where subgroupname not in('[NONE]','[None')", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                ' Both connections stay closed while the lookup helpers run and are reopened
                ' before the insert.
                FR6Conn.Close()
                FR5Conn.Close()

                vTaxID = 1
                vProductGroupID = 1
                vMatrix = 1
                ' Each source lookup runs twice, once for the row count and once to read the name.
                If (ReturnFieldNameFromFR5(dr("TaxID"), "TaxMaster", "TaxId").Rows.Count > 0) Then
                    vTaxName = ReturnFieldNameFromFR5(dr("TaxId"), "TaxMaster", "TaxId").Rows(0).Item("TaxName").ToString
                    ' The tax name is cut to 25 characters to match how TransferTaxMaster may have
                    ' stored it.
                    vTaxID = ReturnFieldIdFromFR6(Mid(vTaxName, 1, 25), "TaxMaster", "TaxName", "TaxId")
                End If

                If (ReturnFieldNameFromFR5(dr("GroupID"), "ProductGroup", "GroupID").Rows.Count > 0) Then
                    vGroupName = ReturnFieldNameFromFR5(dr("GroupID"), "ProductGroup", "GroupID").Rows(0).Item("GroupName").ToString
                    vProductGroupID = ReturnFieldIdFromFR6(vGroupName, "ProductGroupMaster", "ProductGroupName", "ProductGroupID")
                End If

                If (ReturnFieldNameFromFR5(dr("MatrixID"), "Matrixmaster", "ID").Rows.Count > 0) Then
                    vMatrixName = ReturnFieldNameFromFR5(dr("MatrixID"), "Matrixmaster", "ID").Rows(0).Item("MatrixDescription").ToString
                    ' The source MatrixMaster ID and MatrixDescription pair is resolved to the
                    ' target MatrixID through the MatrixName that TransferMatrixMaster wrote.
                    vMatrix = ReturnFieldIdFromFR6(vMatrixName, "Matrixmaster", "MatrixName", "MatrixID")
                End If

                FR6Conn.Open()
                FR5Conn.Open()

                Try

                    ' Commission and AreaAllotted are copied unchanged from the source. Only the
                    ' three foreign keys are remapped.
                    InsTableData("insert into subgroupmaster(subgroupname,ProductGroupID,MatrixID,Commission,TaxIDSale,AreaAllotted) values('" & dr("subgroupname").ToString.Replace("'", "''") & "'," & vProductGroupID & "," & vMatrix & "," & dr("Commission") & "," & vTaxID & "," & dr("AreaAllotted") & ")")

                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                        ' The retry keeps the same remapped IDs and changes only the subgroup
                        ' name.
                        InsTableData("insert into subgroupmaster(subgroupname,ProductGroupID,MatrixID,Commission,TaxIDSale,AreaAllotted) values('" & RandomNumber() & "'," & vProductGroupID & "," & vMatrix & "," & dr("Commission") & "," & vTaxID & "," & dr("AreaAllotted") & ")")
                        CreateLog("TransferSubGroupMaster -- subgroupname Change to " & UserNumber)
                    Else
                        CreateLog("TransferSubGroupMaster -- " & ex.Message)
                    End If

                End Try

                ProcRow = 11
                fgFR6m2.Item(11, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferSubGroupMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ' Function for Transfer of Units Table
    Private Function TransferUnitMaster() As Boolean
        Try

            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            ProcRow = 12
            ProcCount = 0
            gblImageId = 0

            If MigrationMode = Migration.No Then Return True

            ' Unlike the other transfers, no placeholder names are filtered out, so every source
            ' unit is considered.
            ds(0) = ExecuteDataSet("select unitname from units ", FR5Conn)
            I = 1

            For Each dr As DataRow In ds(0).Tables(0).Rows

                ' A unit is inserted only when the target has no unit with that name.
                ds(1) = ExecuteDataSet("select unitname from unitmaster where unitname='" & dr(0).ToString.Replace("'", "''") & "'", FR6Conn)

                If ds(1).Tables(0).Rows.Count = 0 Then

                    Try
                        ' The formal name is set to the same text as the unit name.
                        InsTableData("insert into unitmaster(unitname,formalname) values('" & dr(0).ToString.Replace("'", "''") & "','" & dr(0).ToString.Replace("'", "''") & "')")

                    Catch ex As Exception

                        If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then

                            ' On a clash only unitname becomes random. formalname keeps the source
                            ' name, so the original name is still kept in the target.
                            InsTableData("insert into unitmaster(unitname,formalname) values('" & RandomNumber() & "','" & dr(0).ToString.Replace("'", "''") & "')")
                            CreateLog("TransferUnitMaster -- subgroupname Change to " & UserNumber)

                        Else
                            CreateLog("TransferUnitMaster -- " & ex.Message)
                        End If

                    End Try

                End If
                ds(1) = Nothing
                ProcRow = 12
                ' Row 12 of the grid shows the running count of units handled, whether or not they
                ' were inserted.
                fgFR6m2.Item(12, 1) = I
                I = I + 1

            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferUnitMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

#End Region

End Class

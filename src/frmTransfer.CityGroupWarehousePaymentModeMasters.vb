' Copies master records (cities, account groups, warehouses or locations, payment modes and their
' denominations) from the database on FR5Conn into the one on FR6Conn, matching rows across the
' two by name because the target gives them new ids. Every Transfer function reopens both
' connections and resets the shared form state (ds(0), ProcRow, ProcCount, gblImageId). It returns
' True without copying anything when MigrationMode is Migration.No, then walks the source rows and
' writes a running count into a progress grid cell. The shared blnError ends True when the loop
' finishes and False when an exception reaches the outer Catch. Payment modes must be transferred
' before their denominations, which look up the new mode ids by name.
Option Strict Off
Imports C1.Win.C1FlexGrid
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Globalization.CultureInfo

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' For each distinct named source city, looks up every target state with the same name and
    ''' inserts the city once per match. A city whose state name is absent in the target is skipped,
    ''' and a name held by two target states gives two rows. Example: a city in state "Kerala",
    ''' where the target has one Kerala row with StateID 7, becomes the row (name, 7).
    ''' </summary>
    Private Function TransferCityMaster() As Boolean
        Try
            ' Close followed by Open leaves the connection open whatever state it was in before.
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing
            Me.ProcRow = 9
            Me.ProcCount = 0

            ' Returning here exits from inside the Try, so ShrinkDB after End Try does not run on
            ' this path.
            If MigrationMode = Migration.No Then
                Return True
            End If

            ' The filter drops null city names and the "[NONE]" placeholder in both casings;
            ' column 2 holds the state name used for the target lookup.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT distinct a.CityId,a.CityName,b.statename FROM CityMaster a JOIN StateMaster b ON a.StateId=b.StateId where CityName is Not Null and cityname not in('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each dsRow As DataRow In ds(0).Tables(0).Rows
                ' Apostrophes are doubled so that a name containing one stays a single SQL string
                ' literal.
                ds(1) = clsDataAccess.ExecuteDataSet("select stateid,statename from statemaster where statename='" & dsRow(2).ToString.Replace("'", "''") & "'", FR6Conn)
                For Each dsRow2 As DataRow In ds(1).Tables(0).Rows
                    clsDataAccess.InsTableData("insert into citymaster(CityName,StateID) values('" & dsRow(1).ToString.Replace("'", "''") & "'," & dsRow2(0) & ")")
                Next
                ds(1) = Nothing
                Me.ProcRow = 9
                ' Column 1 of grid row 9 shows how many source rows have been handled, whether or
                ' not they were inserted.
                Me.fgFR6m1.Item(9, 1) = I
                I += 1
            Next

            ds(0) = Nothing

            ' True is set only after every row is handled; any exception skips it and goes to the
            ' Catch.
            blnError = True

        Catch ex As Exception
            CreateLog("TransferStateMaster -- " & ex.Message)
            blnError = False
        End Try

        ' ShrinkDB runs after both a successful loop and a caught exception.
        Call ShrinkDB()

        Return blnError
    End Function


    ''' <summary>
    ''' Copies source groups that have no same-named target group, resolving each parent through
    ''' source code, then source description, then target GroupID by name, and falling back to the
    ''' GroupType value. Only inserted groups advance the progress count. Example: a group with no
    ''' GroupChild row and GroupType 3 is inserted with ParentGroupID 3, and the final update then
    ''' points it at its own GroupID if its isFixed is 0.
    ''' </summary>
    Private Function TransferGroupMaster() As Boolean
        Dim ParentGroupID As String
        Dim ParentGroupDescription As String
        Dim ExistingGroupID As String
        Try
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()

            gblImageId = 0
            ds(0) = Nothing
            Me.ProcRow = 10
            Me.ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If

            ' The left join with isNull gives ParentGroupCode 0 to groups without a GroupChild
            ' row. Ordering by GroupCode means a parent created in this loop is found by name only
            ' if its code is lower than the child's.
            ds(0) = clsDataAccess.ExecuteDataSet("Select GM.GroupCode,GM.GroupDescription,isNull(GC.ParentGroupCode,0) as ParentGroupCode,GM.GroupType from GroupMaster GM left Join GroupChild GC On GM.GroupCode=GC.GroupCode Where GM.TempID<>1 and GM.GroupDescription is not Null order by GM.GroupCode", FR5Conn)
            I = 1
            For Each dsRow As DataRow In ds(0).Tables(0).Rows

                ' Both connections stay closed during the lookups below and are reopened just
                ' before the insert.
                FR5Conn.Close()
                FR6Conn.Close()

                If dsRow("ParentGroupCode") <> 0 Then
                    ParentGroupID = -1
                    ' The same source lookup runs twice: first to test that a row exists, then to
                    ' read its description.
                    If ReturnFieldNameFromFR5(dsRow("ParentGroupCode"), "GroupMaster", "Groupcode").Rows.Count > 0 Then
                        ParentGroupDescription = ReturnFieldNameFromFR5(dsRow("ParentGroupCode"), "GroupMaster", "Groupcode").Rows(0)("GroupDescription").ToString
                        ParentGroupID = ReturnFieldIdFromFR6(ParentGroupDescription, "GroupMaster", "GroupName", "GroupID")
                    End If
                    ' -1 means the parent code is not in the source or its name is not in the
                    ' target, so the group's type becomes its parent.
                    If ParentGroupID = -1 Then
                        ParentGroupID = dsRow("GroupType")
                    End If
                Else
                    ParentGroupID = dsRow("GroupType")
                End If
                ' An id above 0 means the target already has a group with this name, so the row is
                ' left alone and not counted.
                ExistingGroupID = ReturnFieldIdFromFR6(dsRow("GroupDescription").ToString, "GroupMaster", "GroupName", "GroupID")

                FR5Conn.Open()
                FR6Conn.Open()
                If ExistingGroupID > 0 Then
                Else
                    Try
                        clsDataAccess.InsTableData("insert into GroupMaster(GroupName,ParentGroupID,GroupTypeID) values('" & dsRow("GroupDescription").ToString.Replace("'", "''") & "'," & ParentGroupID & "," & dsRow("GroupType") & ")")
                    Catch Ex As Exception
                        ' Only a message that contains "unique" in any case and "duplicate key"
                        ' exactly triggers a retry under a RandomNumber() name; any other error is
                        ' logged and the row is skipped.
                        If Ex.Message.ToLower.Contains("unique") And Ex.Message.Contains("duplicate key") Then
                            clsDataAccess.InsTableData("insert into GroupMaster(GroupName,ParentGroupID,GroupTypeID) values('" & RandomNumber() & "'," & ParentGroupID & "," & dsRow("GroupType") & ")")
                            CreateLog("TransferGroupMaster --  OPOSName Change to " & UserNumber)
                        Else
                            CreateLog("TransferGroupMaster-- " & Ex.Message)
                        End If
                    End Try
                    Me.ProcRow = 10
                    Me.fgFR6m1.Item(10, 1) = I
                    I += 1
                End If
            Next

            ' Any non-fixed group whose ParentGroupID is 4 or below, including every group that
            ' fell back to its GroupType, is made its own parent.
            clsDataAccess.ExecuteDataSet("update GroupMaster set ParentGroupID=GroupID where ParentGroupID<=4 and isFixed=0", FR6Conn)

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferGroupMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError

    End Function

    ''' <summary>
    ''' When IsMultiLocation is False, each source warehouse becomes a target warehousemaster row
    ''' with its name and print name. Otherwise it becomes a locationmaster row: its city and state
    ''' are resolved by name and created when missing, and a new LocationCode is generated for it.
    ''' The warehouse whose WarehouseID equals HOLocation instead renames target location 1.
    ''' Afterwards every location takes FinancialYear and BookBegin from location 1.
    ''' </summary>
    Private Function TransferWarehouseMaster() As Boolean
        Dim iCityId As Integer
        Dim iStateId As Integer
        Dim LocationCode As String
        Try
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0
            Me.ProcRow = 11
            Me.ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If

            LocationCode = 0

            ' The isNull defaults give every row a city and a state name ("[NONE]" when empty).
            ' The loop reads the columns by ordinal: 5 is the city, 7 the state and 13 the
            ' WarehouseID.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT warehousename,printname,isnull(Address1,'') as Address1,isNull(Address2,'') as Address2,isNull(Address3,'') as Address3,isNull(City,'[NONE]') as City,isNull(PinCode,'') as PinCode,isNull(State,'[NONE]') as State,isNull(Phone,'') as Phone,isNull(OtherInformation,'') as OtherInformation,isNull(CSTNo,'') as CSTNo,isNull(VATNo,'') as VATNo,isNull(LSTNo,'') as LSTNo,WarehouseID FROM warehousemaster where TempID<>1 and warehousename is not null and warehousename not in('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each DSROW As DataRow In ds(0).Tables(0).Rows
                If IsMultiLocation = False Then
                    Try
                        clsDataAccess.InsTableData("insert into warehousemaster(warehousename,printname) values('" & DSROW(0).ToString.Replace("'", "''") & "','" & DSROW(1).ToString.Replace("'", "''") & "')")
                    Catch Ex As Exception
                        If Ex.Message.ToLower.Contains("unique") And Ex.Message.Contains("duplicate key") Then
                            clsDataAccess.InsTableData("insert into warehousemaster(warehousename,printname) values('" & RandomNumber() & "','" & DSROW(1).ToString.Replace("'", "''") & "')")
                            CreateLog("TransferWarehouseMaster --  warehousename Change to " & RandomNumber())
                        Else
                            CreateLog("TransferWarehouseMaster -- " & Ex.Message)
                        End If
                    End Try
                Else
                    FR6Conn.Close()
                    ' The lookup runs with FR6Conn closed; the connection is opened only around
                    ' the insert and closed again for the repeat lookup.
                    iCityId = ReturnFieldIdFromFR6(DSROW(5).ToString, "CityMaster", "CityName", "CityId")
                    If iCityId = -1 Then
                        FR6Conn.Open()
                        ' A missing city is created without a state, so it gets an id that the
                        ' repeat lookup then returns.
                        clsDataAccess.InsTableData("insert into citymaster(CityName) values('" & DSROW(5).ToString.Replace("'", "''") & "')")
                        FR6Conn.Close()
                        iCityId = ReturnFieldIdFromFR6(DSROW(5).ToString, "CityMaster", "CityName", "CityId")
                    End If

                    iStateId = ReturnFieldIdFromFR6(DSROW(7).ToString, "StateMaster", "StateName", "StateId")
                    If iStateId = -1 Then
                        FR6Conn.Open()
                        clsDataAccess.InsTableData("insert into Statemaster(StateName) values('" & DSROW(7).ToString.Replace("'", "''") & "')")
                        FR6Conn.Close()
                        iStateId = ReturnFieldIdFromFR6(DSROW(7).ToString, "StateMaster", "StateName", "StateId")
                    End If

                    FR6Conn.Open()
                    ' A fresh three-character, base-36 code is taken from locationmaster on every
                    ' row, including the head-office row that is only updated.
                    LocationCode = GenerateCharID(FR6Conn, "Locationmaster", "LocationCode", NoOfChar.ThreeDigit, Base.ThirtySix)
                    Try
                        ' The source WarehouseID is compared as text with HOLocation; the matching
                        ' warehouse is mapped onto the existing location 1 instead of adding a
                        ' row.
                        If DSROW(13).ToString <> HOLocation Then
                            clsDataAccess.InsTableData("insert into locationmaster(LocationName,printname,CompanyName,LocationCode,Address1,Address2,Address3,CityId,StateId,PinCode,Phone,Remarks, CSTNo,VATNo,ServiceTaxNo) values('" & DSROW(0).ToString.Replace("'", "''") & "','" & DSROW(1).ToString.Replace("'", "''") & "','" & CompanyName.Replace("'", "''") & "','" & LocationCode & "','" & DSROW(2).ToString.Replace("'", "''") & "', '" & DSROW(3).ToString.Replace("'", "''") & "','" & DSROW(4).ToString.Replace("'", "''") & "'," & iCityId & "," & iStateId & ", '" & DSROW(6).ToString.Replace("'", "''") & "','" & DSROW(8).ToString.Replace("'", "''") & "','" & DSROW(9).ToString.Replace("'", "''") & "','" & DSROW(10).ToString.Replace("'", "''") & "','" & DSROW(11).ToString.Replace("'", "''") & "','" & DSROW(12).ToString.Replace("'", "''") & "')")
                        Else
                            clsDataAccess.ExecuteDataSet("Update LocationMaster set LocationName='" & DSROW(0).ToString.Replace("'", "''") & "',PrintName='" & DSROW(1).ToString.Replace("'", "''") & "' where LocationId=1", FR6Conn)
                        End If
                    Catch Ex As Exception
                        If Ex.Message.ToLower.Contains("unique") And Ex.Message.Contains("duplicate key") Then
                            ' The retry keeps the same LocationCode and all other values,
                            ' replacing only the location name.
                            clsDataAccess.InsTableData("insert into locationmaster(LocationName,printname,CompanyName,LocationCode,Address1,Address2,Address3,CityId,StateId,PinCode,Phone,Remarks, CSTNo,VATNo,ServiceTaxNo) values('" & RandomNumber() & "','" & DSROW(1).ToString.Replace("'", "''") & "','" & CompanyName.Replace("'", "''") & "','" & LocationCode & "','" & DSROW(2).ToString.Replace("'", "''") & "', " & "'" & DSROW(3).ToString.Replace("'", "''") & "','" & DSROW(4).ToString.Replace("'", "''") & "'," & iCityId & "," & iStateId & ", '" & DSROW(6).ToString.Replace("'", "''") & "','" & DSROW(8).ToString.Replace("'", "''") & "','" & DSROW(9).ToString.Replace("'", "''") & "','" & DSROW(10).ToString.Replace("'", "''") & "','" & DSROW(11).ToString.Replace("'", "''") & "','" & DSROW(12).ToString.Replace("'", "''") & "')")
                            CreateLog("TransferWarehouseMaster --  LocationName Change to " & UserNumber)
                        Else
                            CreateLog("TransferWarehouseMaster -- " & Ex.Message)
                        End If
                    End Try
                End If

                ' In both modes the count advances for every source row, including rows whose
                ' insert failed.
                Me.ProcRow = 11
                Me.fgFR6m1.Item(11, 1) = I
                I += 1
            Next

            ' SQL Server style 101 formats the dates of location 1 as mm/dd/yyyy, and that value
            ' is written to every location, location 1 included.
            clsDataAccess.ExecuteDataSet("Update LocationMaster set FinancialYear= (Select CONVERT(char(10), convert(datetime, financialyear), 101) from locationmaster where locationid=1)", FR6Conn)
            clsDataAccess.ExecuteDataSet("Update LocationMaster set BookBegin=(Select CONVERT(char(10), convert(datetime, BookBegin), 101) from locationmaster where locationid=1)", FR6Conn)
            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferWarehouseMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ''' <summary>
    ''' Inserts each source payment mode whose name is not yet in the target. Its account is found
    ''' through the source AccountCode, then the source account Name, then the target AccountID by
    ''' that name, with 1 used when the target has no such name. The mode named "SO Adjust" always
    ''' gets MopType.SalesOrderAdjust and account 9; all other modes get MopType.Cash.
    ''' </summary>
    Private Function TransferModeOfPaymentMaster() As Boolean
        Dim AccountID As String
        Dim AccountName As String
        Dim MOPID As String

        Try
            FR5Conn.Close()
            FR5Conn.Open()

            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0
            Me.ProcRow = 2
            Me.ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If

            ' Set once before the loop, so a row whose AccountCode has no source account reuses
            ' the AccountID of the previous row, or 1 for the first row.
            AccountID = 1
            ds(0) = clsDataAccess.ExecuteDataSet("select * from ModeOfPayment ", FR5Conn)
            I = 1
            For Each DSROW As DataRow In ds(0).Tables(0).Rows
                FR6Conn.Close()
                FR5Conn.Close()

                ' -1 means the target has no mode with this name, and only then is a row inserted.
                MOPID = ReturnFieldIdFromFR6(DSROW("ModeOfPaymentName").ToString, "ModeOfPayment", "MOPName", "MOPId")
                If ReturnFieldNameFromFR5(DSROW("AccountCode"), "AccountMaster", "Accountcode").Rows.Count > 0 Then
                    AccountName = ReturnFieldNameFromFR5(DSROW("AccountCode"), "AccountMaster", "Accountcode").Rows(0)("Name").ToString
                    AccountID = ReturnFieldIdFromFR6(AccountName, "AccountMaster", "AccountName", "AccountID")
                    If AccountID = -1 Then AccountID = 1
                End If

                FR6Conn.Close()
                FR6Conn.Open()

                If MOPID = -1 Then
                    Try
                        ' The four flag and points columns are concatenated unquoted, straight
                        ' from the source values.
                        clsDataAccess.InsTableData("insert into ModeOfPayment(MopName,MopTypeId,AccountId,CustomerInfo,DocumentNumber,BankName,CRMPoints) values('" & DSROW("ModeOfPaymentName").ToString.Replace("'", "''") & "'," & IIf(DSROW("ModeOfPaymentName").ToString = "SO Adjust", MopType.SalesOrderAdjust, MopType.Cash) & "," & "" & IIf(DSROW("ModeOfPaymentName").ToString = "SO Adjust", 9, AccountID) & "," & DSROW("isCustomerInfoReq") & "," & DSROW("isDocNoReq") & "," & DSROW("IsBankNameReq") & "," & DSROW("CRMPoints") & ")")
                    Catch Ex As Exception
                        If Ex.Message.ToLower.Contains("unique") And Ex.Message.Contains("duplicate key") Then
                            clsDataAccess.InsTableData("insert into ModeOfPayment(MopName,MopTypeId,AccountId,CustomerInfo,DocumentNumber,BankName,CRMPoints) values('" & RandomNumber() & "'," & IIf(DSROW("ModeOfPaymentName").ToString = "SO Adjust", MopType.SalesOrderAdjust, MopType.Cash) & "," & IIf(DSROW("ModeOfPaymentName").ToString = "SO Adjust", 9, AccountID) & "," & DSROW("isCustomerInfoReq") & "," & DSROW("isDocNoReq") & "," & DSROW("IsBankNameReq") & "," & DSROW("CRMPoints") & ")")
                            CreateLog("TransferAccountMaster --  MopName Change to " & UserNumber)
                        Else
                            CreateLog("TransferAccountMaster -- " & Ex.Message)
                        End If
                    End Try
                End If

                Me.ProcRow = 2
                ' The count advances for every source mode, including modes that already exist and
                ' are skipped.
                Me.fgFR6m2.Item(2, 1) = I
                I += 1
            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferAccountMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

    ''' <summary>
    ''' Inserts every source denomination with no check for an existing row, so running it twice
    ''' duplicates them. Each row is linked to its mode through the source mode name and the target
    ''' MOPId of that name. It relies on TransferModeOfPaymentMaster having created the target modes
    ''' first.
    ''' </summary>
    Private Function TransferModeOfPaymentChildMaster() As Boolean
        Dim MOPID As String
        Try
            gblImageId = 0
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            Me.ProcRow = 3
            Me.ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If
            ds(0) = clsDataAccess.ExecuteDataSet("select * from ModeOfPaymentChild ", FR5Conn)
            I = 1
            For Each DSROW As DataRow In ds(0).Tables(0).Rows
                FR6Conn.Close()
                FR5Conn.Close()

                ' The target gives the modes new ids, so each denomination follows its mode by
                ' name. A mode not found in the source or the target gives -1.
                MOPID = -1
                If ReturnFieldNameFromFR5(DSROW("ModeOfPaymentId"), "ModeOfPayment", "ModeOfPaymentId").Rows.Count > 0 Then
                    MOPID = ReturnFieldIdFromFR6(ReturnFieldNameFromFR5(DSROW("ModeOfPaymentId"), "ModeOfPayment", "ModeOfPaymentId").Rows(0)("ModeOfPaymentName").ToString, "ModeOfPayment", "MOPName", "MOPId")
                End If

                FR6Conn.Open()
                ' MOPID is inserted even when it is -1. DenominationValue is written as a quoted
                ' string literal.
                clsDataAccess.InsTableData("insert into ModeOfPaymentChild(MOPID,DenominationName,DenominationValue,DenominationPicture) values(" & MOPID & ",'" & DSROW("DenominationName").ToString.Replace("'", "''") & "','" & DSROW("DenominationValue").ToString.Replace("'", "''") & "','" & DSROW("DenominationPicture").ToString.Replace("'", "''") & "')")

                Me.ProcRow = 3
                ' The count advances on the second progress grid, row 3, once per source row.
                Me.fgFR6m2.Item(3, 1) = I
                I += 1
            Next

            ds(0) = Nothing

            blnError = True

        Catch ex As Exception
            CreateLog("TransferModeOfPaymentMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

End Class

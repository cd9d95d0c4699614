' Copies account records from the source database read over FR5Conn into the target database
' queried over FR6Conn, skipping any account whose name already exists in the target. For each new
' account, the group, country, state and city are matched by name to target IDs, with 1 as the
' default when no match is found. The cost centre is mapped through the FR5 and FR6 helper lookups
' before the row is inserted. If the insert fails on a duplicate unique key, it is retried under a
' name from RandomNumber. Progress is written to a grid cell, and the result is returned through
' blnError.
Imports System.Data
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo

Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm
#Region "TransferAccountMaster"
    ''' <summary>
    ''' Returns True when every row is handled without an exception escaping the loop, and False
    ''' otherwise. When MigrationMode is Migration.No it returns True at once, after resetting state
    ''' but before reading any data.
    ''' </summary>
    Private Function TransferAccountMaster() As Boolean
        Try
            ' Closing and then opening each connection leaves it open whatever state it was in
            ' before.
            FR5Conn.Close() : FR5Conn.Open()
            FR6Conn.Close() : FR6Conn.Open()

            ' Resets the shared form state; the shared ds array is used here through slots 0 to 5.
            ds(0) = Nothing : gblImageId = 0 : ProcRow = 1 : ProcCount = 0
            If MigrationMode = Migration.No Then Return True

            ' The isnull defaults keep nulls out of the later conversions. The LEFT JOINs keep
            ' accounts that have no matching city, state or group row, and those accounts get
            ' empty names.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT am.AccountCode,am.[Name],isnull(am.CityID,1)as CityID,isnull(am.StateID,1) as StateID,isnull(am.Country,1)as Country,am.GCode,isnull(am.add1,'') as add1,isnull(am.add2,'')as add2,isnull(am.add3,'') as add3,isnull(am.Phone_O,'') as Phone_O,isnull(am.Email,'') as Email,isnull(am.Website,'')as Website,isnull(am.CreditDays,0) as CreditDays, isnull(cm.CityName,'') as CityName, isnull(sm.stateName,'') as stateName , isnull(gm.GroupDescription,'')as GroupDescription ,isNull(am.costcenterR,0) as costcenterR,isnull(am.BillWiseDetails,0) as BillWiseDetails FROM dbo.AccountMaster am LEFT JOIN dbo.CityMaster cm ON am.CityID=cm.CityID LEFT JOIN dbo.StateMaster sm ON am.StateID=sm.StateID LEFT JOIN dbo.GroupMaster gm ON am.GCode=gm.GroupCode", FR5Conn)
            Dim intAccountID As Integer, strAccountName As String, strCountry As String
            Dim intGroup As Integer, strGroupDescription As String
            Dim intCountry As Integer
            Dim strStateName As String, intStateID As Integer
            Dim intCostCenterID As Integer, strCostCenterName As String
            Dim strCityName As String, intCityID As Integer
            Dim strAdd1 As String
            Dim strAdd2 As String
            Dim strAdd3 As String

            I = 1
            For Each rs As DataRow In ds(0).Tables(0).Rows
                intAccountID = rs("accountcode")
                strAccountName = rs("name")
                ' Each ID starts at 1 for every row, so any name that cannot be resolved in the
                ' target falls back to 1.
                intGroup = 1
                strGroupDescription = IIf(IsDBNull(rs("groupdescription")) = True, "", rs("groupdescription"))
                strCountry = ""
                intCountry = 1
                strStateName = "" : intStateID = 1
                strCityName = "" : intCityID = 1
                ' Address lines that are blank or only whitespace become empty strings; non-blank
                ' ones are kept untrimmed.
                strAdd1 = IIf(Len(Trim(rs("add1").ToString())) > 0, rs("add1").ToString(), "")
                strAdd2 = IIf(Len(Trim(rs("add2").ToString())) > 0, rs("add2").ToString(), "")
                strAdd3 = IIf(Len(Trim(rs("add3").ToString())) > 0, rs("add3").ToString(), "")
                intCostCenterID = 1 : strCostCenterName = ""

                '****************Get Id*******************
                ds(5) = clsDataAccess.ExecuteDataSet("select accountid,accountname from accountmaster where accountname='" & Replace(strAccountName, "'", "''") & "'", FR6Conn)
                ' Accounts are matched on exact name in the target, and only unmatched names are
                ' inserted, so a rerun skips accounts already copied.
                If ds(5).Tables(0).Rows.Count = 0 Then
                    ' The source Country value is used as text and matched by name against
                    ' countrymaster in the target.
                    If (IsDBNull(rs("country")) = False) Then
                        strCountry = rs("country")
                    End If
                    ' A state ID of 0 leaves the name empty and skips the target lookup. A null ID
                    ' becomes 1 through isnull, and a failed join gives an empty name, which also
                    ' skips the lookup.
                    If (Val(rs("stateid").ToString()) <> 0) Then
                        strStateName = rs("statename")
                    End If
                    If (Val(rs("cityid").ToString()) <> 0) Then
                        strCityName = rs("cityname")
                    End If

                    ' If groupmaster has no row with this exact name, intGroup stays at 1.
                    ds(1) = clsDataAccess.ExecuteDataSet("select groupid,groupname from groupmaster where groupname='" + Replace(strGroupDescription, "'", "''") + "'", FR6Conn)
                    If ds(1).Tables(0).Rows.Count > 0 Then
                        intGroup = Val(ds(1).Tables(0).Rows(0)("groupid").ToString())
                    End If
                    ds(1) = Nothing
                    If strCountry <> "" Then
                        ds(2) = clsDataAccess.ExecuteDataSet("select countryid,countryname from countrymaster where countryname='" + Replace(strCountry, "'", "''") + "'", FR6Conn)
                        If ds(2).Tables(0).Rows.Count > 0 Then
                            intCountry = ds(2).Tables(0).Rows(0)("countryid")
                        End If
                        ds(2) = Nothing
                    End If
                    If strStateName <> "" Then
                        ds(3) = clsDataAccess.ExecuteDataSet("select stateid,statename from statemaster where statename='" + Replace(strStateName, "'", "''") + "'", FR6Conn)
                        If ds(3).Tables(0).Rows.Count > 0 Then
                            intStateID = ds(3).Tables(0).Rows(0)("stateid")
                        End If
                        ds(3) = Nothing
                    End If
                    If strCityName <> "" Then
                        ds(4) = clsDataAccess.ExecuteDataSet("select cityid,cityname from citymaster where cityname='" + Replace(strCityName, "'", "''") + "'", FR6Conn)
                        If ds(4).Tables(0).Rows.Count > 0 Then
                            intCityID = ds(4).Tables(0).Rows(0)("cityid")
                        End If
                        ds(4) = Nothing
                    End If
                    ' Both connections stay closed while the cost-centre helpers run and are
                    ' reopened before the insert.
                    FR5Conn.Close()
                    FR6Conn.Close()
                    ' The source cost-centre ID is turned into a name and then into a target ID. A
                    ' missing source row or a -1 from the target lookup both fall back to 1.
                    If ReturnFieldNameFromFR5(rs("costcenterR"), "CostCentre", "CentreID").Rows.Count > 0 Then
                        strCostCenterName = ReturnFieldNameFromFR5(rs("costcenterR"), "CostCentre", "CentreID").Rows(0)("CostCentreName").ToString()
                        intCostCenterID = ReturnFieldIdFromFR6(strCostCenterName, "costcentermaster", "costcenterName", "costcenterID")
                        If intCostCenterID = -1 Then
                            intCostCenterID = 1
                        End If
                    Else
                        intCostCenterID = 1
                    End If

                    FR5Conn.Open()
                    FR6Conn.Open()
                    '**************************************************************
                    '****************Insert Record Into FR6************************
                    Try
                        ' Every text value has its apostrophes doubled; the numeric values are
                        ' concatenated as they are.
                        clsDataAccess.InsTableData("insert into accountmaster(accountname,groupid,countryid,stateid,cityid,address1,address2,address3,Phone,Email,Website,CreditDays,CostCenter,BillWiseDetail) values('" & Replace(strAccountName, "'", "''") & "'," & intGroup & "," & intCountry & "," & intStateID & "," & intCityID & "" & ",'" & Replace(strAdd1, "'", "''") & "','" & Replace(strAdd2, "'", "''") & "','" & Replace(strAdd3, "'", "''") & "','" & Replace(rs("Phone_O").ToString(), "'", "''") & "','" & Replace(rs("Email").ToString(), "'", "''") & "','" & Replace(rs("Website").ToString(), "'", "''") & "'," & rs("CreditDays") & "," & intCostCenterID & "," & rs("BillWiseDetails") & ")")
                    Catch sex As Exception
                        ' The retry runs only when the message contains "unique" in any case and
                        ' "duplicate key" in exact case. Any other failure is logged, and the loop
                        ' moves on to the next row.
                        If sex.Message.ToLower.Contains("unique") And sex.Message.Contains("duplicate key") Then
                            ' Inserts the same data again, using the value from RandomNumber in
                            ' place of the account name.
                            clsDataAccess.InsTableData("insert into accountmaster(accountname,groupid,countryid,stateid,cityid,address1,address2,address3,Phone,Email,Website,CreditDays,CostCenter,BillWiseDetail) values('" & RandomNumber() & "'," & intGroup & "," & intCountry & "," & intStateID & "," & intCityID & "" & ",'" & Replace(strAdd1, "'", "''") & "','" & Replace(strAdd2, "'", "''") & "','" & Replace(strAdd3, "'", "''") & "','" & Replace(rs("Phone_O").ToString(), "'", "''") & "','" & Replace(rs("Email").ToString(), "'", "''") & "','" & Replace(rs("Website").ToString(), "'", "''") & "'," & rs("CreditDays") & "," & intCostCenterID & "," & rs("BillWiseDetails") & ")")
                            CreateLog("TransferModeOfPaymentChildMaster --  MopName Change to " & UserNumber)
                        Else
                            CreateLog("TransferProc815 -- " & sex.Message)
                        End If
                    End Try
                    '**************************************************************
                End If
                ' The progress cell shows every row processed, counting rows skipped as existing.
                ds(5) = Nothing : ProcRow = 1
                Me.fgFR6m2.Item(1, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            ' Here blnError set to True means success, and that value becomes the return value.
            Me.blnError = True
        Catch ex As Exception
            ' An exception outside the insert handler ends the loop early, and rows already
            ' inserted remain in the target.
            CreateLog("TransferModeOfPaymentChildMaster -- " & ex.Message) : Me.blnError = False
        End Try
        Return blnError
    End Function
#End Region
End Class

' Copies master data from the database behind FR5Conn into the one behind FR6Conn, one kind of
' master per function, and shows progress in C1FlexGrid grids. Each Transfer function closes and
' reopens both connections, resets the shared form state (ds(0), gblImageId, ProcRow, ProcCount)
' and returns True straight away when MigrationMode is Migration.No. Otherwise it reads source
' rows into ds(0), inserts each one through clsDataAccess.InsTableData and writes a running count
' into fgFR6m1. Most steps catch a duplicate-key failure on a single row and retry it with a
' RandomNumber() value. Any exception that escapes the per-row handling is logged and makes the
' function return False. AddImageToGrid and ChangeImageToRow set the status images in column 2 of
' a grid.
Imports System.Data.SqlClient
Imports Fr6.DS.v1.SystemSetting
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Puts the blue image on every data row from 1 up, skipping header row 0, and sets column 1 to
    ''' zero, the column the Transfer functions later fill with counts. The alignment is set inside
    ''' the loop, so a grid with only its header row gets no alignment change.
    ''' </summary>
    Public Sub AddImageToGrid(ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim intCounter As Integer
        For intCounter = 1 To fgGrid.Rows.Count - 1

            fgGrid.SetCellImage(intCounter, 2, My.Resources.Blue)
            fgGrid(intCounter, 1) = 0
            fgGrid.Cols(2).ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
        Next
    End Sub
    ''' <summary>
    ''' ImageId 1 gives green, 2 gives red and 3 gives the loading image, all in column 2 of the
    ''' given row. Any other value leaves the image as it was, though the column alignment is still
    ''' set.
    ''' </summary>
    Public Sub ChangeImageToRow(ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Row As Integer, ByVal ImageId As Integer)


        If ImageId = 1 Then
            fgGrid.SetCellImage(Row, 2, My.Resources.Green)
        ElseIf ImageId = 2 Then
            fgGrid.SetCellImage(Row, 2, My.Resources.Red)
        ElseIf ImageId = 3 Then
            fgGrid.SetCellImage(Row, 2, My.Resources.loading)
        End If


        fgGrid.Cols(2).ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
    End Sub
    ''' <summary>
    ''' Reads only the first company by CompanyCode, so the loop body runs at most once. It copies
    ''' that company's details into the LocationMaster row with LocationId 1 and sets the form
    ''' fields IsMultiLocation, CompanyName and HOLocation.
    ''' </summary>
    Private Function TransferCompanyMaster() As Boolean
        Try

            ' Each step closes and then reopens both connections, so it starts from a freshly
            ' opened connection whatever the previous step left behind.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 1
            ProcCount = 0

            ' The resets above still happen in this mode, but nothing is read or written and the
            ' step reports success.
            If MigrationMode = Migration.No Then
                Return True
            End If


            Dim squry As String = ""

            EnableDisableLog(False)
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT top(1) * FROM Companymaster order by CompanyCode ", FR5Conn)
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows

                ' A null UseMultiLocation becomes 0. Otherwise the stored value is used as it is.
                IsMultiLocation = IIf(IsDBNull(Row("UseMultiLocation")), 0, Row("UseMultiLocation"))
                CompanyName = Row("CompanyName").ToString
                If Not IsDBNull(Row("WarehouseID")) Then
                    HOLocation = Row("WarehouseID")
                Else
                    ' When the company has no WarehouseID, the head-office location falls back to
                    ' "0001".
                    HOLocation = "0001"
                End If

                squry = ""
                ' Each text value has its single quotes doubled so that the SQL literal stays
                ' closed; for example, O'Neil becomes O''Neil.
                squry = "Update LocationMaster Set CompanyName='" & Replace(Row("CompanyName").ToString, "'", "''") & "',Address1='" & Replace(Row("Address1").ToString, "'", "''") & "',Address2='" & Replace(Row("Address2").ToString, "'", "''") & "',Pincode='" & Replace(Row("PinCode").ToString, "'", "''") & "',Phone='" & Replace(Row("Phone").ToString, "'", "''") & "',Email='" & Replace(Row("Email").ToString, "'", "''") & "',PANNO='" & Replace(Row("PanNo").ToString, "'", "''") & "',CSTNo='" & Replace(Row("CSTNo").ToString, "'", "''") & "',FinancialYear='" & String.Format(Globalization.CultureInfo.InvariantCulture, "{0:dd-MMM-yyyy HH:mm:ss}", Row("FinancialYear")) & "',BookBegin='" & String.Format(Globalization.CultureInfo.InvariantCulture, "{0:dd-MMM-yyyy HH:mm:ss}", Row("BookBegin")) & "' where LocationId=1"
                ' THIS IS FOR CHANGE THE LOCATION ID AS PER NEW FR6 COMPANY WISE LOCATION CONCEPT 
                clsDataAccess.ExecuteDataSet(squry, FR6Conn)

                ' The ampersand is doubled so the label shows a literal & instead of treating it
                ' as a mnemonic marker.
                lblName.Text = "Migrating Data of " & Replace(Row("CompanyName").ToString, "&", "&&")
                ProcRow = 1
                ' Writes the running count into column 1 of grid row 1. Because of top(1), the
                ' count here is at most 1.
                fgFR6m1(1, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            ' Despite its name, blnError = True means the step completed, and False means the
            ' outer Catch ran.
            blnError = True
        Catch ex As Exception
            CreateLog("TransferCompanyMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferRateTypeMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ProcRow = 2
            ProcCount = 0

            ds(0) = Nothing
            If MigrationMode = Migration.No Then
                Return True
            End If

            ' Both spellings of the placeholder name are left out of the copy.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT RateTypeName FROM RateType where RateTypeName not in('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows
                Try
                    clsDataAccess.InsTableData("insert into RateTypeMaster(RateTypeName) values('" & Replace(Row(0).ToString, "'", "''") & "')")
                Catch ex As Exception
                    ' A failure counts as a duplicate only when the lower-cased message contains
                    ' "unique" and the message as written contains "duplicate key". That row is
                    ' then inserted again with RandomNumber() as its name, and the value of
                    ' UserNumber is logged. If the retry also fails, the exception reaches the
                    ' outer Catch and ends the whole step with False.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into RateTypeMaster(RateTypeName) values('" & RandomNumber() & "')")
                        CreateLog("TransferRateTypeMaster -- RateTypeName Change to " & UserNumber)
                    Else
                        ' Any other failure is only logged; the loop goes on to the next row, and
                        ' that row is not copied.
                        CreateLog("TransferRateTypeMaster -- " & ex.Message)
                    End If
                End Try
                ProcRow = 2
                fgFR6m1(2, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferRateTypeMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferCRMSchemeMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 3
            ProcCount = 0

            If MigrationMode = Migration.No Then
                Return True
            End If

            ' Source rows with TempID 1 are skipped. Each scheme is inserted with SchemeCode 1 and
            ' WeekDay 0.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT SchemeName,DateFrom,DateTo FROM CRMSchemeMaster where TempID<>1 and SchemeName not in('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows
                Try
                    ' The scheme name is cut to its first 50 characters before quotes are doubled.
                    ' The dates are written as dd-MMM-yyyy HH:mm:ss with English month names,
                    ' whatever the culture; a null date gives ''.
                    clsDataAccess.InsTableData("insert into SchemeMaster(SchemeName,SchemeCode,WeekDay,FromDateTime,ToDateTime) values('" & Replace(Mid(Row(0).ToString, 1, 50), "'", "''") & "',001,0,'" & String.Format(Globalization.CultureInfo.InvariantCulture, "{0:dd-MMM-yyyy HH:mm:ss}", Row(1)) & "','" & String.Format(Globalization.CultureInfo.InvariantCulture, "{0:dd-MMM-yyyy HH:mm:ss}", Row(2)) & "')")
                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        ' The retry keeps both dates and replaces only the scheme name.
                        clsDataAccess.InsTableData("insert into SchemeMaster(SchemeName,SchemeCode,WeekDay,FromDateTime,ToDateTime) values('" & RandomNumber() & "',001,0,'" & String.Format(Globalization.CultureInfo.InvariantCulture, "{0:dd-MMM-yyyy HH:mm:ss}", Row(1)) & "','" & String.Format(Globalization.CultureInfo.InvariantCulture, "{0:dd-MMM-yyyy HH:mm:ss}", Row(2)) & "')")
                        CreateLog("TransferCRMSchemeMaster -- SchemeName Change to " & UserNumber)
                    Else
                        CreateLog("TransferCRMSchemeMaster -- " & ex.Message)
                    End If
                End Try
                ProcRow = 3
                fgFR6m1(3, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferCRMSchemeMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferTaxTypeMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 4
            ProcCount = 0

            If MigrationMode = Migration.No Then
                Return True
            End If

            ds(0) = clsDataAccess.ExecuteDataSet("SELECT TaxTypeName FROM TaxTypeMaster where TaxTypeName not in('[NONE]','[None]')", FR5Conn)

            I = 1
            ' There is no per-row Try here, so any failed insert, a duplicate included, ends the
            ' step with False. Rows inserted before the failure stay in place.
            For Each Row As DataRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into TaxTypeMaster(TaxTypeName) values('" & Replace(Row(0).ToString, "'", "''") & "')")
                ProcRow = 4
                fgFR6m1(4, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferTaxTypeMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferSizeMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ' Size progress is written to grid row 5, the row of SizeMaster in the source list.
            ProcRow = 5
            ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If


            ds(0) = clsDataAccess.ExecuteDataSet("SELECT SizeName FROM SizeMaster where SizeName not in('[NONE]','[None]')", FR5Conn)

            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows
                Try
                    ' Sizes go into MatrixListMaster under ListID 2, not into a table of their
                    ' own.
                    clsDataAccess.InsTableData("insert into MatrixListMaster(DataName,ListID) values('" & Replace(Row(0).ToString, "'", "''") & "',2)")
                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into MatrixListMaster(DataName,ListID) values('" & RandomNumber() & "',2)")
                        CreateLog("TransferSizeMaster --  MatrixListName Change to " & UserNumber)
                    Else
                        CreateLog("TransferSizeMaster -- " & ex.Message)
                    End If
                End Try

                ProcRow = 5
                fgFR6m1(5, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferSizeMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferDesignationMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 6
            ProcCount = 0

            If MigrationMode = Migration.No Then
                Return True
            End If

            ' The SQL isNull gives BackDays and PostDays a default of 1. The Administrator
            ' designation is excluded along with the placeholders.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT DesignationID,DesignationName,isNull(BackDays,1) as BackDays,isNull(PostDays,1) as PostDays FROM Designation where DesignationName not in('[NONE]','[None]','Administrator')", FR5Conn)

            Dim NewDesignationID As String
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows

                ' Starts out as the source ID. It later decides which ID, if any, receives a copy
                ' of the rights of designation 1.
                NewDesignationID = Row(0)
                Try
                    ' BackDays and PostDays are capped at 999; for example, 1500 is stored as 999
                    ' and 30 stays 30. The ID is written without quotes, as a number.
                    clsDataAccess.InsTableData("insert into DesignationMaster(DesignationID,DesignationName,BackDays,PostDays) values(" & Row(0) & ",'" & Replace(Row(1).ToString, "'", "''") & "'," & IIf(Row(2) > 999, 999, Row(2)) & "," & IIf(Row(3) > 999, 999, Row(3)) & ")")
                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        ' The retry replaces only the DesignationID with RandomNumber(); the name
                        ' and the day values are the same as in the first attempt.
                        clsDataAccess.InsTableData("insert into DesignationMaster(DesignationID,DesignationName,BackDays,PostDays) values(" & RandomNumber() & ",'" & Replace(Row(1).ToString, "'", "''") & "'," & IIf(Row(2) > 999, 999, Row(2)) & "," & IIf(Row(3) > 999, 999, Row(3)) & ")")
                        NewDesignationID = UserNumber
                        CreateLog("TransferDesignationMaster --  DesignationName Change to " & UserNumber)
                    Else
                        ' An empty ID makes the rights copy below skip this row.
                        NewDesignationID = ""
                        CreateLog("TransferDesignationMaster -- " & ex.Message)
                    End If
                End Try

                ' This copies the application rights of designation 1 to the ID the master row went
                ' in under: the source DesignationID, or the RandomNumber() ID. A master row that
                ' failed gets none. It sits outside the per-row Try, so a failure here ends the step.
                If NewDesignationID <> "" Then clsDataAccess.InsTableData("insert into DesignationChild(DesignationID,ApplicationID,ApplicationWeight) Select " & NewDesignationID & " as DesignationID,ApplicationID,ApplicationWeight from DesignationChild where DesignationID=1")

                ProcRow = 6
                fgFR6m1(6, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferDesignationMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferCostCenterMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ' Progress goes to grid row 6, the same row TransferDesignationMaster uses, so this
            ' count replaces that one.
            ProcRow = 6
            ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If

            ' Cost centres with TempID 1 are skipped, as well as the placeholder names.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CostCentreName FROM CostCentre where TempID<>1 and CostCentreName not in('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows
                Try
                    clsDataAccess.InsTableData("insert into CostCenterMaster(CostCenterName) values('" & Replace(Row(0).ToString, "'", "''") & "')")
                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into CostCenterMaster(CostCenterName) values('" & RandomNumber() & "')")
                        CreateLog("TransferCostCenterMaster --  CostCenterMaster Change to " & UserNumber)
                    Else
                        CreateLog("TransferCostCenterMaster -- " & ex.Message)
                    End If
                End Try
                ProcRow = 6
                fgFR6m1(6, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferCostCenterMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferCardTypeMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 7
            ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If

            ' Card types with TempID 1 are skipped. The source table is CRMCardType and the target
            ' table is CardTypeMaster.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT CardName FROM CRMCardType where TempID<>1 and  CardName not in('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows
                Try
                    clsDataAccess.InsTableData("insert into CardTypeMaster(CardTypeName) values('" & Replace(Row(0).ToString, "'", "''") & "')")
                Catch ex As Exception
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into CardTypeMaster(CardTypeName) values('" & RandomNumber() & "')")
                        CreateLog("TransferCardTypeMaster --  CardTypeName Change to " & UserNumber)
                    Else
                        CreateLog("TransferCardTypeMaster -- " & ex.Message)
                    End If
                End Try

                ProcRow = 7
                fgFR6m1(7, 1) = I
                I = I + 1
            Next

            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferCardTypeMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function
    Private Function TransferCountryMaster() As Boolean
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0
            ds(0) = Nothing
            ProcRow = 8
            ProcCount = 0
            If MigrationMode = Migration.No Then
                Return True
            End If


            ' Country names are taken as distinct values from the source statemaster, since no
            ' separate country table is read. There is no per-row Try, so one failed insert ends
            ' the step.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT DISTINCT countryname FROM statemaster where CountryName is not null and countryname NOT IN('[NONE]','[None]')", FR5Conn)
            I = 1
            For Each Row As DataRow In ds(0).Tables(0).Rows
                clsDataAccess.InsTableData("insert into countrymaster(CountryName) values('" & Replace(Row(0).ToString, "'", "''") & "')")
                fgFR6m1(8, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing
            ds(0) = clsDataAccess.ExecuteDataSet("select StateName,CountryName from statemaster where StateName is not null and statename not in('[NONE]','[None]')", FR5Conn)
            For Each Row As DataRow In ds(0).Tables(0).Rows
                ' Looks up the target country by name for each state. A state whose country has no
                ' match is not inserted. A null country name becomes an empty string in this
                ' lookup.
                ds(1) = clsDataAccess.ExecuteDataSet("select countryid,countryname from countrymaster where countryname='" & Replace(Row(1).ToString, "'", "''") & "'", FR6Conn)
                For Each Row1 As DataRow In ds(1).Tables(0).Rows
                    ' One state row is inserted for each country row that matches, so a state's
                    ' country ID comes from the target database, not from the source.
                    clsDataAccess.InsTableData("insert into statemaster(StateName,CountryID) values('" & Replace(Row(0).ToString, "'", "''") & "'," & Row1(0) & ")")
                Next
                ' Clears the lookup result before the next state is read.
                ds(1) = Nothing
                ProcRow = 8
                ProcCount = I
                I = I + 1
            Next
            ds(0) = Nothing
            blnError = True
        Catch ex As Exception
            CreateLog("TransferCountryMaster -- " & ex.Message)
            blnError = False
        End Try
        Return blnError
    End Function

End Class

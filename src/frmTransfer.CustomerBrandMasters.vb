' Copies master records between the databases behind FR5Conn and FR6Conn: customers, suppliers and
' salespersons are read from Entity rows chosen by Category, and brands from the brand table. Each
' section reopens both connections, reads the source rows, and builds one INSERT per row, with
' text passed through SqlText. On a duplicate-key error it retries once with a RandomNumber()
' value in place of the name. Customer and brand rows turn source codes into names, then into
' target IDs, and fall back to ID 1 when a match is missing. Brands look up their principal
' company by name in PrincipalCompanyMaster, which the supplier section fills, so
' TransferCustomerMaster must run before TransferBrandMaster for those links to match.
Imports System.Data.SqlClient

Partial Public Class frmTransfer

    Inherits DevExpress.XtraEditors.XtraForm

#Region "Transfer Customer Master"

    ''' <summary>
    ''' Runs three sections in turn (customers, suppliers, salespersons), each inside its own Try,
    ''' so an error that ends one section still lets the next one run; progress goes to cell (4,1)
    ''' of fgFR6m2 and errors go to CreateLog.
    ''' </summary>
    Private Function TransferCustomerMaster() As Boolean
        Dim FR6CustNo As String
        Dim TitleId As Integer

        Dim StrQuery As String

        'Customer's Information
        Dim strFirstName As String
        Dim strLastName As String
        Dim strCompanyName As String
        Dim strCardId As String
        Dim CustomerTypeID As Integer
        Dim CardTypeID As String
        Dim AccountID As String
        Dim intLinkID As Integer
        Dim PriceListId As Integer
        Dim CityId As String
        Dim StateID As String
        Dim CountryId As String

        Dim strCardTypeNames As String
        Dim strAccountNames As String
        Dim strCityNames As String
        Dim strStateNames As String
        Dim strCountryNames As String
        Dim LinkNo As String
        Dim blnFailed As Boolean = False

        'Transfer Customer Master
        Try
            'Clear Connection FR5 & FR6
            FR5Conn.Close()
            ' Closing and then opening each connection gives every section a newly opened
            ' connection, whatever state the previous work left it in.
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            'Clear Dataset
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 4
            ProcCount = 0

            ' When migration is off, the method returns True right after resetting the connections
            ' and counters, before any source row is read.
            If Module1.MigrationMode = Migration.No Then
                Return True
            End If

            'FR5
            StrQuery = "" 'Customer Master Query
            ' Customers are Category 4 rows whose trimmed name is not blank; OpeningPoints sums
            ' PointsRedeemed over CRMPointRedeem rows with TempID -1 for the same EntityCode, so
            ' rows of 50 and 25 give 75, and an entity with none gives 0 through ISNULL.
            StrQuery = "SELECT E.*, isnull(C.OpeningPoints,0) as OpeningPoints from Entity AS E " & _
                       "LEFT JOIN (SELECT EntityCode, SUM(PointsRedeemed) AS OpeningPoints " & _
                       "FROM CRMPointRedeem WHERE TempID = -1 GROUP BY EntityCode) AS C " & _
                       "ON E.EntityCode = C.EntityCode " & _
                       "where LTRIM(RTRIM(ISNULL(E.name, ''))) <> '' AND E.Category=4"
            ds(0) = clsDataAccess.ExecuteDataSet(StrQuery, FR5Conn)

            ' Numbering starts at 2, so the first customer gets FormatNo(2) and the next
            ' FormatNo(3); the same value is used as both customerid and linkid, and it keeps
            ' counting through the supplier and salesperson loops without being reset.
            I = 2
            For Each row0 As DataRow In ds(0).Tables(0).Rows
                FR6CustNo = clsDataAccess.FormatNo(I)

                TitleId = 82

                ' The name is split at 20 characters: a 25-character name puts characters 1 to 20
                ' in the first name and 21 to 25 in the last name, and a 12-character name leaves
                ' the last name empty.
                strFirstName = Mid(row0.Item("name").ToString, 1, 20)
                strLastName = Mid(row0.Item("name").ToString, 21)
                strCompanyName = row0.Item("company").ToString
                strCardId = row0.Item("CardID").ToString

                ' Every lookup ID is reset to 1 for each row, so a failed lookup stores 1 and
                ' never the value from the previous customer.
                CustomerTypeID = 1
                CardTypeID = 1
                AccountID = 1
                intLinkID = 1
                PriceListId = 1
                LinkNo = clsDataAccess.FormatNo(I)
                CountryId = 1

                CityId = 1
                StateID = 1

                strCardTypeNames = ""
                strAccountNames = ""
                strCityNames = ""
                strStateNames = ""
                strCountryNames = ""

                ' The title is matched exactly and with case: "Dr." gives 85 and "Smt." gives 83,
                ' but "mrs." or any unlisted text falls to the Else and gives 82, the same as a
                ' null title.
                If IsDBNull(row0.Item("title")) Then
                    TitleId = 82
                ElseIf row0.Item("title").ToString = "Mr." Then
                    TitleId = 82
                ElseIf row0.Item("title").ToString = "M/s" Then
                    TitleId = 88
                ElseIf row0.Item("title").ToString = "Mrs." Then
                    TitleId = 83
                ElseIf row0.Item("title").ToString = "Dr." Then
                    TitleId = 85
                ElseIf row0.Item("title").ToString = "Prof." Then
                    TitleId = 86
                ElseIf row0.Item("title").ToString = "Miss" Then
                    TitleId = 84
                ElseIf row0.Item("title").ToString = "Sri" Then
                    TitleId = 82
                ElseIf row0.Item("title").ToString = "Smt." Then
                    TitleId = 83
                Else
                    TitleId = 82
                End If


                ' Both connections stay closed while the lookup helpers run, and they are opened
                ' again just before the insert.
                FR5Conn.Close()
                FR6Conn.Close()
                'To get cardTypeName from FR5
                If Not IsDBNull(row0.Item("CardType")) Then
                    ' Card type takes two steps: the source code is turned into a CardName from
                    ' CRMCardType, then that name is turned into a CardTypeID in cardtypemaster; a
                    ' -1 result becomes 1, and if the source code finds no row the ID keeps its
                    ' default of 1.
                    If ReturnFieldNameFromFR5(row0.Item("CardType"), "CRMCardType", "CardType").Rows.Count > 0 Then
                        strCardTypeNames = ReturnFieldNameFromFR5(row0.Item("CardType"), "CRMCardType", "CardType").Rows(0).Item("CardName").ToString
                        'Return FieldId Of CardType
                        CardTypeID = ReturnFieldIdFromFR6(strCardTypeNames, "cardtypemaster", "CardTypeName", "CardTypeID")
                        If CardTypeID = -1 Then
                            CardTypeID = 1
                        End If
                    End If
                Else
                    CardTypeID = 1
                End If

                'To get AccountName from FR5
                If Not IsDBNull(row0.Item("AccountCode")) Then
                    ' Account resolution follows the same code-to-name-to-ID steps; the ID found
                    ' here also decides AllowCreditSale in the insert.
                    If ReturnFieldNameFromFR5(row0.Item("AccountCode"), "AccountMaster", "AccountCode").Rows.Count > 0 Then
                        strAccountNames = ReturnFieldNameFromFR5(row0.Item("AccountCode"), "AccountMaster", "AccountCode").Rows(0).Item("Name").ToString
                        'Return FieldId Of Account
                        AccountID = ReturnFieldIdFromFR6(strAccountNames, "AccountMaster", "AccountName", "AccountID")
                        If AccountID = -1 Then
                            AccountID = 1
                        End If
                    End If
                Else
                    AccountID = 1
                End If

                'To get cityName from FR5
                If Not IsDBNull(row0.Item("CityID")) Then
                    ' City and state use the same two-step lookup against CityMaster and
                    ' statemaster, and fall back to 1 on a null code or a -1 result.
                    If ReturnFieldNameFromFR5(row0.Item("CityID"), "CityMaster", "CityID").Rows.Count > 0 Then
                        strCityNames = ReturnFieldNameFromFR5(row0.Item("CityID"), "CityMaster", "CityID").Rows(0).Item("CityName").ToString
                        'Return FieldId Of City
                        CityId = ReturnFieldIdFromFR6(strCityNames, "CityMaster", "CityName", "CityID")
                        If CityId = -1 Then
                            CityId = 1
                        End If
                    End If
                Else
                    CityId = 1
                End If

                'To get StateName from FR5
                If Not IsDBNull(row0.Item("StateID")) Then
                    If ReturnFieldNameFromFR5(row0.Item("StateID"), "statemaster", "StateID").Rows.Count > 0 Then
                        strStateNames = ReturnFieldNameFromFR5(row0.Item("StateID"), "statemaster", "StateID").Rows(0).Item("StateName").ToString
                        'Return FieldId Of State
                        StateID = ReturnFieldIdFromFR6(strStateNames, "statemaster", "StateName", "StateID")
                        If StateID = -1 Then
                            StateID = 1
                        End If
                    End If
                Else
                    StateID = 1
                End If

                'To get Country Name
                If Not IsDBNull(row0.Item("country")) Then
                    ' The country column already holds a name, so only the target lookup in
                    ' CountryMaster is needed.
                    CountryId = ReturnFieldIdFromFR6(row0.Item("country"), "CountryMaster", "CountryName", "CountryID")
                    If CountryId = -1 Then
                        CountryId = 1
                    End If
                Else
                    CountryId = 1
                End If

                'Open FR5 & FR6 Connection
                FR5Conn.Open()
                FR6Conn.Open()

                Try
                    ' Pricelistid is written as a literal 1, AllowCreditSale is 1 only when the
                    ' account resolved to an ID other than 1, and the last name is left-trimmed,
                    ' so "Smith  Jones" split at 20 stores no leading space.
                    clsDataAccess.InsTableData("insert into customermaster(customerid,salutationid,firstname,lastname,companyname,cardid,customertypeid,cardtypeid,accountid,linkid,pricelistid,cityid,stateid,countryid," & _
                                                "BirthDate,AnniversaryDate,SpouseName,Address1,Address2,Address3,PinCode,Phone,Mobile,Fax,Email,Website,Remarks,POSRemarks,CardIssueDate,OpeningPoint,AllowCreditSale) " & _
                                                "values('" & FR6CustNo & "'," & TitleId & ",'" & SqlText(strFirstName) & "','" & SqlText(LTrim(strLastName)) & "','" & SqlText(strCompanyName) & "','" & SqlText(strCardId) & "'," & CustomerTypeID & "," & CardTypeID & "," & AccountID & ",'" & LinkNo & "',1," & CityId & "," & StateID & "," & CountryId & "," & _
                                                "'" & row0.Item("DOB").ToString & "','" & row0.Item("DOA").ToString & "','" & SqlText(row0.Item("SpouseName").ToString) & "','" & SqlText(row0.Item("Add1").ToString) & "','" & SqlText(row0.Item("Add2").ToString) & "','" & SqlText(row0.Item("Add3").ToString) & "'," & _
                                                "'" & SqlText(row0.Item("PinCode").ToString) & "','" & SqlText(row0.Item("Phone_O").ToString) & "','" & SqlText(row0.Item("MobileNo").ToString) & "','" & SqlText(row0.Item("Fax").ToString) & "'," & _
                                                "'" & SqlText(row0.Item("Email").ToString) & "','" & SqlText(row0.Item("Website").ToString) & "','" & SqlText(row0.Item("OtherInfo").ToString) & "','" & SqlText(row0.Item("SaleNotes").ToString) & "','" & row0.Item("Today").ToString & "'," & row0.Item("OpeningPoints").ToString & "," & _
                                                 IIf(AccountID <> 1, 1, 0) & ")")
                Catch ex As Exception
                    ' A duplicate counts only when the message contains "unique" in any case and
                    ' "duplicate key" in lowercase. The retry puts RandomNumber() in the first
                    ' name, forces salutation 82 and does not left-trim the last name. The retry
                    ' has no Try of its own, so if it throws, the customer section ends in the
                    ' outer Catch.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into customermaster(customerid,salutationid,firstname,lastname,companyname,cardid,customertypeid,cardtypeid,accountid,linkid,pricelistid,cityid,stateid,countryid," & _
                                    "BirthDate,AnniversaryDate,SpouseName,Address1,Address2,Address3,PinCode,Phone,Mobile,Fax,Email,Website,Remarks,POSRemarks,CardIssueDate,OpeningPoint,AllowCreditSale) " & _
                                    "values('" & FR6CustNo & "',82,'" & RandomNumber() & "','" & SqlText(strLastName) & "','" & SqlText(strCompanyName) & "','" & SqlText(strCardId) & "'," & CustomerTypeID & "," & CardTypeID & "," & AccountID & ",'" & LinkNo & "',1," & CityId & "," & StateID & "," & CountryId & "," & _
                                    "'" & row0.Item("DOB").ToString & "','" & row0.Item("DOA").ToString & "','" & SqlText(row0.Item("SpouseName").ToString) & "','" & SqlText(row0.Item("Add1").ToString) & "','" & SqlText(row0.Item("Add2").ToString) & "','" & SqlText(row0.Item("Add3").ToString) & "'," & _
                                    "'" & SqlText(row0.Item("PinCode").ToString) & "','" & SqlText(row0.Item("Phone_O").ToString) & "','" & SqlText(row0.Item("MobileNo").ToString) & "','" & SqlText(row0.Item("Fax").ToString) & "'," & _
                                    "'" & SqlText(row0.Item("Email").ToString) & "','" & SqlText(row0.Item("Website").ToString) & "','" & SqlText(row0.Item("OtherInfo").ToString) & "','" & SqlText(row0.Item("SaleNotes").ToString) & "','" & row0.Item("Today").ToString & "'," & row0.Item("OpeningPoints").ToString & "," & _
                                     IIf(AccountID <> 1, 1, 0) & ")")

                        CreateLog("TransferCustomerMaster -- Customer firstname Change to " & UserNumber)
                    ElseIf ex.Message.ToLower.Contains("smalldatetime") And ex.Message.ToLower.Contains("out-of-range") Then
                        ' Only a date outside smalldatetime's range (1900-01-01 to 2079-06-06) takes
                        ' the year 2078; a null or valid date keeps its text.
                        clsDataAccess.InsTableData("insert into customermaster(customerid,salutationid,firstname,lastname,companyname,cardid,customertypeid,cardtypeid,accountid,linkid,pricelistid,cityid,stateid,countryid," & _
                                    "BirthDate,AnniversaryDate,SpouseName,Address1,Address2,Address3,PinCode,Phone,Mobile,Fax,Email,Website,Remarks,POSRemarks,CardIssueDate,OpeningPoint,AllowCreditSale) " & _
                                    "values('" & FR6CustNo & "',82,'" & SqlText(strFirstName) & "','" & SqlText(strLastName) & "','" & SqlText(strCompanyName) & "','" & SqlText(strCardId) & "'," & CustomerTypeID & "," & CardTypeID & "," & AccountID & ",'" & LinkNo & "',1," & CityId & "," & StateID & "," & CountryId & "," & _
                                    "'" & If(IsDBNull(row0.Item("DOB")) OrElse (row0.Item("DOB") >= #1/1/1900# AndAlso row0.Item("DOB") < #6/7/2079#), row0.Item("DOB").ToString, Replace(row0.Item("DOB").ToString, DatePart(DateInterval.Year, row0.Item("DOB")), "2078")) & "','" & If(IsDBNull(row0.Item("DOA")) OrElse (row0.Item("DOA") >= #1/1/1900# AndAlso row0.Item("DOA") < #6/7/2079#), row0.Item("DOA").ToString, Replace(row0.Item("DOA").ToString, DatePart(DateInterval.Year, row0.Item("DOA")), "2078")) & "','" & SqlText(row0.Item("SpouseName").ToString) & "','" & SqlText(row0.Item("Add1").ToString) & "','" & SqlText(row0.Item("Add2").ToString) & "','" & SqlText(row0.Item("Add3").ToString) & "'," & _
                                    "'" & SqlText(row0.Item("PinCode").ToString) & "','" & SqlText(row0.Item("Phone_O").ToString) & "','" & SqlText(row0.Item("MobileNo").ToString) & "','" & SqlText(row0.Item("Fax").ToString) & "'," & _
                                    "'" & SqlText(row0.Item("Email").ToString) & "','" & SqlText(row0.Item("Website").ToString) & "','" & SqlText(row0.Item("OtherInfo").ToString) & "','" & SqlText(row0.Item("SaleNotes").ToString) & "','" & row0.Item("Today").ToString & "'," & row0.Item("OpeningPoints").ToString & "," & _
                                     IIf(AccountID <> 1, 1, 0) & ")")

                        ' On this path the salutation is also forced to 82; for a DOB in 1850,
                        ' every "1850" in the date's text becomes "2078" before it is sent.
                        CreateLog("TransferCustomerMaster -- Customer's BirthDate or AnniversaryDate Restricted within - 2078, Where Customer Name : " & strFirstName)
                    Else
                        ' Any other insert error is logged, the row is skipped, and the loop goes
                        ' on to the next customer.
                        CreateLog("TransferCustomerMaster -- " & ex.Message)
                    End If
                End Try

                ProcRow = 4
                ' The progress cell shows the running value, which counts rows processed,
                ' including rows whose insert failed.
                fgFR6m2.Item(4, 1) = I

                I = I + 1
            Next
            ds(0) = Nothing

            blnError = True
        Catch ex As Exception
            ' Reaching here means the query, a connection step or a retry insert threw, so the
            ' customer rows not yet handled are not transferred, and blnFailed records the failure
            ' for the final result.
            CreateLog("TransferCustomerMaster -- " & ex.Message)
            blnError = False
            blnFailed = True
        End Try

        'Transfer Suppliers Master
        Try
            'Clear Connection FR5 & FR6
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            'Clear Dataset
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 4
            ProcCount = 0

            'FR5
            'Suppliers Master Query
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT * from Entity where name is not null and Category=2 and len(ltrim(rtrim([Name])))>0", FR5Conn)

            ' Suppliers are Category 2 rows with a non-blank trimmed name; only the name is
            ' copied, into PrincipalCompanymaster.
            For Each row0 As DataRow In ds(0).Tables(0).Rows
                Try
                    clsDataAccess.InsTableData("insert into PrincipalCompanymaster(PrincipalCompanyName)" & _
                                    "values('" & SqlText(row0.Item("Name").ToString) & "')")

                Catch ex As Exception
                    ' A supplier renamed to RandomNumber() here no longer matches its entity name,
                    ' so brands that point to it resolve to PrincipalCompanyID 1 in
                    ' TransferBrandMaster.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into PrincipalCompanymaster(PrincipalCompanyName)" & _
                                  "values('" & RandomNumber() & "')")

                        CreateLog("TransferCustomerMaster -- PrincipalCompanyName Change to " & UserNumber)
                    Else
                        CreateLog("TransferCustomerMaster -- " & ex.Message)
                    End If
                End Try

                ProcRow = 4
                ' The progress value continues from the last customer number, so the same cell
                ' keeps counting across both sections.
                fgFR6m2.Item(4, 1) = I

                I = I + 1
            Next

            ds(0) = Nothing

            blnError = True
        Catch ex As Exception
            CreateLog("TransferCustomerMaster -- " & ex.Message)
            blnError = False
            blnFailed = True
        End Try

        'Transfer SalesPersons Master
        Try
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            'Clear Dataset
            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 4
            ProcCount = 0

            'FR5
            'SalesPersons Master Query
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT * from Entity where name is not null and Category=32 and len(ltrim(rtrim([Name])))>0", FR5Conn)

            ' Salespersons are Category 32 rows. Title is stored as SalesPersonInitial, and
            ' Commission and CommissionValue are put into the SQL as unquoted text, so they must
            ' format as numbers.
            For Each row0 As DataRow In ds(0).Tables(0).Rows
                Try
                    clsDataAccess.InsTableData("insert into SalesPersonmaster(SalesPersonName,SalesPersonInitial,CommissionPercent,CommissionValue)" & _
                                    "values('" & SqlText(row0.Item("Name").ToString) & "','" & SqlText(row0.Item("Title").ToString) & "'," & row0.Item("Commission") & "," & row0.Item("CommissionValue") & ")")

                Catch ex As Exception
                    ' A duplicate salesperson name is replaced by RandomNumber(), while the
                    ' initial and the commission values stay the same.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into SalesPersonmaster(SalesPersonName,SalesPersonInitial,CommissionPercent,CommissionValue)" & _
                                    "values('" & RandomNumber() & "','" & SqlText(row0.Item("Title").ToString) & "'," & row0.Item("Commission") & "," & row0.Item("CommissionValue") & ")")

                        CreateLog("TransferCustomerMaster -- SalesPersonName Change to " & UserNumber)
                    Else
                        CreateLog("TransferCustomerMaster -- " & ex.Message)
                    End If
                End Try

                ProcRow = 4
                fgFR6m2.Item(4, 1) = I

                I = I + 1
            Next
            ds(0) = Nothing

            blnError = True
        Catch ex As Exception
            CreateLog("TransferCustomerMaster -- " & ex.Message)
            blnError = False
        End Try

        ' Each section overwrites blnError, so blnFailed keeps a failure of the customer or
        ' supplier section: the result is True only when all three sections finished.
        Return blnError And Not blnFailed
    End Function

#End Region

#Region "Product Master Information"
    ''' <summary>
    ''' Copies brands into brandmaster, turning each brand's EntityCode into the PrincipalCompanyID
    ''' of the company with the same name. It reports success through blnError and returns True
    ''' early when migration is off. Its progress goes to cell (5,1) of fgFR6m2, counted from 1.
    ''' </summary>
    Private Function TransferBrandMaster() As Boolean
        Dim strEntNames As String
        Dim PrincipalCompanyId As String = 1

        Try
            'Clear Connection FR5 & FR6
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()
            gblImageId = 0

            'Clear Dataset
            ds(0) = Nothing
            ProcRow = 5
            ProcCount = 0

            ' The connections and counters are reset even when this early return skips the
            ' transfer.
            If Module1.MigrationMode = Migration.No Then
                Return True
            End If

            'FR5
            strEntNames = ""

            'Brand Master Query
            ds(0) = clsDataAccess.ExecuteDataSet("select BrandID,BrandName,isNull(EntityCode,1) as EntityCode ,isNull(Commission,0) as Commission ,isNull(AreaAllotted,0) as AreaAllotted " & _
                        "from brand where brandname not in('[NONE]','[None')", FR5Conn)

            ' Brands named '[NONE]' or '[None' are left out; a null EntityCode reads as 1, and a
            ' null Commission or AreaAllotted reads as 0, so the numeric values in the insert are
            ' never empty.
            I = 1
            For Each row0 As DataRow In ds(0).Tables(0).Rows
                ' Reset for each row so that a brand whose entity lookup finds nothing gets 1
                ' rather than the previous brand's company.
                PrincipalCompanyId = 1

                FR5Conn.Close()
                FR6Conn.Close()

                'Return strEntNames From FR5
                If ReturnFieldNameFromFR5(row0.Item("EntityCode"), "Entity", "Entitycode").Rows.Count > 0 Then
                    ' The entity name found in the source is matched against the
                    ' PrincipalCompanyName values the supplier section inserted; for example,
                    ' entity "Acme Foods" finds the ID of the row inserted from that supplier.
                    strEntNames = ReturnFieldNameFromFR5(row0.Item("EntityCode"), "Entity", "EntityCode").Rows(0).Item("Name").ToString

                    'Return FieldId Of PrincipalCompany
                    PrincipalCompanyId = ReturnFieldIdFromFR6(strEntNames, "PrincipalCompanyMaster", "PrincipalCompanyName", "PrincipalCompanyID")
                End If
                ' Placed outside the If, so a -1 from the name match becomes 1; when the source
                ' lookup finds no row, the reset value of 1 is kept.
                If PrincipalCompanyId = -1 Then
                    PrincipalCompanyId = 1
                End If

                'Open FR5 & FR6 Connection
                FR5Conn.Open()
                FR6Conn.Open()

                ' Commission and AreaAllotted go in unquoted, while the brand name goes through
                ' SqlText.
                Try
                    'Insert Query
                    clsDataAccess.InsTableData("insert into brandmaster(brandName,PrincipalCompanyID,Commission,AreaAllotted) " & _
                                "values('" & SqlText(row0.Item("BrandName").ToString) & "'," & PrincipalCompanyId & "," & row0.Item("Commission") & "," & row0.Item("AreaAllotted").ToString & ")")

                Catch ex As Exception
                    ' The duplicate retry keeps the resolved company and the amounts and changes
                    ' only the brand name, to RandomNumber(); the retry is not guarded, so if it
                    ' throws, the whole brand loop ends in the outer Catch.
                    If ex.Message.ToLower.Contains("unique") And ex.Message.Contains("duplicate key") Then
                        clsDataAccess.InsTableData("insert into brandmaster(brandName,PrincipalCompanyID,Commission,AreaAllotted) " & _
                                   "values('" & RandomNumber() & "'," & PrincipalCompanyId & "," & row0.Item("Commission") & "," & row0.Item("AreaAllotted").ToString & ")")

                        CreateLog("TransferBrandMaster -- brandName Change to " & UserNumber)
                    Else
                        CreateLog("TransferBrandMaster -- " & ex.Message)
                    End If
                End Try

                ProcRow = 5
                fgFR6m2.Item(5, 1) = I
                I = I + 1
            Next
            ds(0) = Nothing

            ' Set only when every brand row was processed; the outer Catch sets it to False and
            ' the method returns it as its result.
            blnError = True
        Catch ex As Exception
            CreateLog("TransferBrandMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

#End Region

    'Doubles single quotes so that a text value can be placed inside a SQL string literal
    Private Shared Function SqlText(ByVal value As String) As String
        ' A Nothing value becomes an empty string, so the caller's quotes then produce an empty
        ' SQL literal.
        If value Is Nothing Then Return ""
        ' For example, O'Neil becomes O''Neil, which SQL Server reads back as O'Neil inside '...'.
        Return value.Replace("'", "''")
    End Function

End Class

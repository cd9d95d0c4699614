Imports System.Data.SqlClient
Imports System.Text
Imports System.Xml
Imports Microsoft.SqlServer.Server


''' <summary>
''' Builds batches of table changes as XML and then runs them against the database. Callers add
''' Insert, Update, Delete and sql elements under one Sql root with the AddXmlFor methods, which
''' store each column as a child element. Attributes on a column (FKey, NoOfChar, Base,
''' GenerateVchNumber, Prefix/Suffix) mark values still to be worked out. SaveXmlData parses that
''' text and turns each element into a command on one connection and transaction, while AddParValue
''' fills in the marked values from GenerateSerialNumber, GenerateMemoID or GenerateCharID. A
''' hashtable carries each generated serial from its KeyName insert to the FKey columns of later
''' elements, so a referencing element must come after the insert it uses. SaveDataToInbox stores
''' incoming XML and queues a reply row for the sending location.
''' </summary>
Public Class clsXmlUtility
    Enum ReportType
        Master
        Voucher
    End Enum
    ''' <summary>
    ''' Character width of a generated ID; each member's value is its width, and GenerateCharID and
    ''' GenerateChildID seed an empty table with that many zeros, so FourDigit gives "0000".
    ''' </summary>
    Enum NoOfChar
        OneDigit = 1
        TwoDigit = 2
        ThreeDigit = 3
        FourDigit = 4
        FiveDigit = 5
        SixDigit = 6
        SevenDigit = 7
        EightDigit = 8
        NineDigit = 9
        TenDigit = 10
    End Enum
    ''' <summary>
    ''' Radix for ReturnNewNumber; the value is how many leading symbols of its 0-9, A-Z table are
    ''' used, so TwentySix counts 0-9 then A-P and rolls over after P.
    ''' </summary>
    Enum Base
        Ten = 10
        TwentySix = 26
        ThirtySix = 36

    End Enum
    ''' <summary>
    ''' Mode for AddParValue; only Update changes its behaviour, by leaving the ID column out of the
    ''' parameters.
    ''' </summary>
    Private Enum IUD
        Insert = 0
        Update = 1
        Delete = 2
    End Enum
    ''' <summary>
    ''' Uses the element's whole text content, which for a Delete built by AddXmlForDelete is only
    ''' its Where text: a Where of "ID = 5" gives " WHERE ID = 5".
    ''' </summary>
    Private Shared Function GetDeleteCommand(ByVal xElement As XElement) As String
        Return " WHERE " + xElement.Value
    End Function
    Private Shared Function GetUpdateCommand(ByVal xElement As XElement, ByVal sIDColumnName As String) As String
        Dim sCommand As String = " set "
        For Each xElementCol As XElement In xElement.Elements
            If xElementCol.Name.LocalName.ToLower <> "where" Then
                If xElementCol.Name.LocalName.ToLower <> sIDColumnName.ToLower Then
                    sCommand &= xElementCol.Name.LocalName + "=@" + xElementCol.Name.LocalName + ","
                End If
            Else
                ' Drops the comma left by the last column before the condition is appended.
                sCommand = sCommand.Remove(sCommand.Length - 1)
                sCommand = sCommand + " where " + xElementCol.Value
            End If
        Next
        Return sCommand
    End Function
    ''' <summary>
    ''' Returns " where " plus the text of the first Where child, or an empty string when there is
    ''' none.
    ''' </summary>
    Private Shared Function GetWhereCondFromXmlNode(ByVal xElement As XElement) As String
        Dim strWhereCon As String = ""
        For Each xElementCol As XElement In xElement.Elements
            If xElementCol.Name.LocalName.ToLower = "where" Then
                strWhereCon &= " where " & xElementCol.Value
                Exit For
            End If
        Next
        Return strWhereCon
    End Function
    Private Shared Function GetColumnNameFromXmlNode(ByVal xElement As XElement) As String
        Dim column As New Text.StringBuilder

        For Each xElementCol As XElement In xElement.Elements
            If xElementCol.Name.LocalName.ToLower <> "where" Then
                column.Append(xElementCol.Name.LocalName + ",")
            End If
        Next
        ' At least one column child is needed: with none the builder is empty, Remove gets -1 and
        ' throws.
        Return column.ToString().Remove(column.Length - 1)
    End Function
    Private Shared Function GetParmFromXml(ByVal xElement As XElement) As String
        Dim Params As New Text.StringBuilder

        For Each xElementCol As XElement In xElement.Elements
            If xElementCol.Name.LocalName.ToLower <> "where" Then
                Params.Append("@" + xElementCol.Name.LocalName + ",")
            End If
        Next
        Return Params.ToString().Remove(Params.Length - 1)
    End Function
    Private Shared Sub AddParValue(ByRef xElement As XElement, ByVal sqlCommand As SqlCommand, ByVal sqlConnection As SqlConnection, ByVal strTableName As String, ByVal mytransaction As SqlTransaction, ByVal hashTable As Hashtable, Optional ByVal sIDColumnName As String = "", Optional ByVal iInsertUpdateDelete As IUD = IUD.Insert)
        ' Clearing first means a reused command never carries parameters from an earlier element.
        sqlCommand.Parameters.Clear()
        Dim columnValue As String = String.Empty

        For Each xElementCol As XElement In xElement.Elements
            ' On Update the ID column is not in the SET list, so no parameter is added for it;
            ' this name match is exact.
            If iInsertUpdateDelete = IUD.Update Then
                If xElementCol.Name.LocalName = sIDColumnName Then
                    Continue For
                End If
            End If
            ' An FKey column's text is a KeyName, looked up in the hashtable where an earlier
            ' GenerateID insert of this batch stored its number. A KeyName with no entry yields
            ' Nothing and the ToString call then throws, which SaveXmlData turns into a rollback.
            If xElementCol.Attributes("FKey").Any() Then
                ' InsertDataIntoXMLNode writes Prefix and Suffix together, so Suffix is read
                ' whenever Prefix exists. Example: a stored 42.0007 with Prefix "INV-" and an
                ' empty Suffix gives "INV-42.0007".
                If xElementCol.Attributes("Prefix").Any() Then
                    sqlCommand.Parameters.AddWithValue("@" + xElementCol.Name.LocalName, xElementCol.Attribute("Prefix").Value & hashTable(xElementCol.Value).ToString & xElementCol.Attribute("Suffix").Value)
                    xElementCol.SetValue(xElementCol.Attribute("Prefix").Value & hashTable(xElementCol.Value).ToString & xElementCol.Attribute("Suffix").Value)
                    xElementCol.RemoveAttributes()
                Else
                    sqlCommand.Parameters.AddWithValue("@" + xElementCol.Name.LocalName, hashTable(xElementCol.Value))
                    xElementCol.SetValue(hashTable(xElementCol.Value).ToString)
                    xElementCol.RemoveAttributes()
                End If

            ElseIf xElementCol.Attributes("GenerateVchNumber").Any Then
                Dim iGentVchNumber As Integer = 0
                iGentVchNumber = GenerateMemoID(sqlConnection, strTableName, CType(xElementCol.Attribute("GenerateVchNumber").Value, Integer), xElementCol.Attribute("VourcherDate").Value, xElementCol.Attribute("VchYMD").Value, mytransaction, xElementCol.Attribute("StartDate").Value, xElementCol.Attribute("EndDate").Value)
                sqlCommand.Parameters.AddWithValue("@" + xElementCol.Name.LocalName, iGentVchNumber)
                xElementCol.SetValue(iGentVchNumber)
                xElementCol.RemoveAttributes()


            ElseIf xElementCol.Attributes("GenerateID").Any Then
                Dim strID As String = ""

                strID = GenerateCharID(sqlConnection, strTableName, xElementCol.Name.LocalName, CType(xElementCol.Attribute("NoOfChar").Value, NoOfChar), CType(xElementCol.Attribute("Base").Value, Base), mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + xElementCol.Name.LocalName, strID)
                xElementCol.SetValue(strID)
                xElementCol.RemoveAttributes()
            ElseIf xElementCol.Attributes("NoOfChar").Any Then
                Dim strID As String = ""
                strID = GenerateCharID(sqlConnection, strTableName, xElementCol.Name.LocalName, CType(xElementCol.Attribute("NoOfChar").Value, NoOfChar), CType(xElementCol.Attribute("Base").Value, Base), mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + xElementCol.Name.LocalName, strID)
                xElementCol.SetValue(strID)
                xElementCol.RemoveAttributes()
            Else

                ' Plain columns pass their text unchanged. The Where child gets no parameter
                ' because its text is spliced into the SQL itself.
                If xElementCol.Name.LocalName.ToLower <> "where" Then
                    sqlCommand.Parameters.AddWithValue("@" + xElementCol.Name.LocalName, xElementCol.Value)
                End If

            End If

        Next

    End Sub
    ''' <summary>
    ''' Rebuilds an element's columns from the database. It keeps its Where text, drops all child
    ''' nodes, then adds one child for each column of every row the Where selects, leaving out
    ''' computed columns and, when GenID8Remote is set, the IDColumnName column. Names are
    ''' lower-cased and each is added first, so they end up in reverse column order. The Where goes
    ''' back last as CDATA, which GetUpdateCommand needs. If no row matches, RemoveAll also strips
    ''' the attributes and leaves an empty element.
    ''' </summary>
    Private Shared Sub AddAllFieldToXML(ByRef xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction)

        Dim sqlCommand As SqlCommand = Nothing
        ' Starts with two empty slots; the search further down depends on them.
        Dim arrComputedColumn(1) As String

        Dim idxColumn As Integer = 0
        Dim idxField As Integer = 0
        Dim sbSQL As StringBuilder
        Dim sWhere As String = ""
        Dim strTablenme As String = ""
        strTablenme = xElement.Attribute("Table").Value
        ' If there are several Where children, the last one wins.
        For Each xElementConditon As XElement In xElement.Elements
            If xElementConditon.Name.LocalName.ToLower = "where" Then
                sWhere = xElementConditon.Value
            End If
        Next
        ' RemoveNodes keeps the attributes (Table, IDColumnName, GenID8Remote) that are read again
        ' below.
        xElement.RemoveNodes()
        sbSQL = New StringBuilder
        ' Names of the table's computed columns; these cannot be written, so they are left out of
        ' the rebuilt element.
        sbSQL.Append("SELECT SC.name FROM sysobjects SO INNER JOIN syscolumns SC ON SO.id = SC.id WHERE SO.Name = @TableName AND SC.IsComputed = 1")
        sqlCommand = New SqlCommand(sbSQL.ToString, sqlConnection)
        sqlCommand.Transaction = myTransaction
        sqlCommand.Parameters.AddWithValue("@TableName", If(strTablenme, ""))
        Using mysqlDataReader As SqlDataReader = sqlCommand.ExecuteReader
            While mysqlDataReader.Read

                For idxField = 0 To mysqlDataReader.FieldCount - 1
                    ' Each name grows the array by one and is stored one slot below the new top,
                    ' so slot 0 and the top slot stay Nothing: with names c1 and c2 the array is
                    ' {Nothing, c1, c2, Nothing}.
                    ReDim Preserve arrComputedColumn(UBound(arrComputedColumn) + 1)
                    arrComputedColumn(UBound(arrComputedColumn) - 1) = mysqlDataReader.GetValue(idxField)
                Next
            End While
        End Using
        ' Sorting puts both Nothing entries first, so every real name sits at index 2 or above.
        ' BinarySearch therefore returns a positive index for a computed column and a negative one
        ' otherwise, which the idxColumn > 0 test relies on.
        Array.Sort(arrComputedColumn)
        sbSQL = New StringBuilder
        ' A Where child is required here, since its text is spliced into the query as is.
        sbSQL.Append("SELECT * FROM " & strTablenme & " WHERE " & sWhere)
        sqlCommand = New SqlCommand(sbSQL.ToString, sqlConnection)
        sqlCommand.Transaction = myTransaction
        Using mysqlDataReader As SqlDataReader = sqlCommand.ExecuteReader
            While mysqlDataReader.Read

                For idxField = 0 To mysqlDataReader.FieldCount - 1


                    If xElement.Attributes("GenID8Remote").Any Then
                        If xElement.Attribute("IDColumnName").Value = mysqlDataReader.GetName(idxField) Then
                            Continue For
                        End If
                    End If
                    idxColumn = Array.BinarySearch(arrComputedColumn, mysqlDataReader.GetName(idxField))
                    If idxColumn > 0 Then
                        Continue For
                    End If
                    Dim xElementNew As XElement = New XElement(mysqlDataReader.GetName(idxField).ToLower, mysqlDataReader.GetValue(idxField))
                    xElement.AddFirst(xElementNew)
                Next

            End While
        End Using
        If xElement.HasElements = False Then
            xElement.RemoveAll()
        Else
            If sWhere.Length > 0 Then
                xElement.Add(New XElement("Where", New XCData(sWhere)))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reports whether the element's Where selects any row of its Table. An element without a Where
    ''' child returns False without touching the database. The condition is spliced into the SQL as
    ''' is, and the reader is only checked for rows, never read.
    ''' </summary>
    Private Shared Function CheckForUpdate(ByVal xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction) As Boolean
        Dim sqlCommand As SqlCommand = Nothing
        Dim sbSQL As New Text.StringBuilder
        Dim bFound As Boolean = False
        For Each xElementCol As XElement In xElement.Elements
            If xElementCol.Name.LocalName.ToLower = "where" Then
                sbSQL.Append("SELECT * FROM " & xElement.Attribute("Table").Value & " WHERE " & xElementCol.Value)
                Exit For
            End If
        Next
        ' The builder stays empty unless a Where child was found.
        If sbSQL.Length > 1 Then

            sqlCommand = New SqlCommand(sbSQL.ToString, sqlConnection)
            sqlCommand.Transaction = myTransaction
            Using mysqlDataReader As SqlDataReader = sqlCommand.ExecuteReader
                If mysqlDataReader.HasRows Then
                    bFound = True
                End If

            End Using
        End If
        Return bFound
    End Function
#Region "OutBox"
    ''' <summary>
    ''' Totals Quantity for one SerialNumber on a separate connection, opened from the value stored
    ''' under HTKey.ConnectionString, so it joins no caller transaction. ISNULL makes a serial with
    ''' no rows return 0 rather than Nothing.
    ''' </summary>
    Public Shared Function ReturnTotal(ByVal dblSerialNumber As Decimal, ByVal strTable As String) As Decimal
        Dim strSelect As New Text.StringBuilder
        Dim sqlCommand As SqlCommand
        Using sqlConnection As New SqlConnection(GLOBAL_HashTable(HTKey.ConnectionString).ToString)
            sqlConnection.Open()
            ' The table name is concatenated into the SQL; only the serial number is a parameter.
            strSelect.Append("SELECT ISNULL(SUM(Quantity), 0) AS Qty FROM " & strTable & " WHERE SerialNumber = @SerialNumber;")
            sqlCommand = New SqlCommand(strSelect.ToString, sqlConnection)
            sqlCommand.Parameters.AddWithValue("@SerialNumber", dblSerialNumber)

            Return CType(sqlCommand.ExecuteScalar, Decimal)
        End Using

    End Function

    ''' <summary>
    ''' Stores an incoming XML message under its outbox ID in InBoxData, at most once per ID. For a
    ''' newly stored message from another location it also queues a reply in OutBoxData that marks
    ''' the sender's outbox row as answered. Everything runs in one transaction. A SqlException
    ''' rolls back and is reported through SqlContext.Pipe instead of being thrown.
    ''' </summary>
    Public Shared Sub SaveDataToInbox(ByVal iCurrentLocationID As Integer, ByVal strXML As String, ByVal iOutboxID As Double, ByVal iFromLocationID As Integer)
        Dim xElement As XElement = Nothing
        Dim sSelect As String = ""
        Dim iserial As Integer = 0
        Dim sqlConnection As SqlConnection = Nothing
        Dim my_Transaction As SqlTransaction = Nothing
        Dim isError As Boolean = False
        Dim sqlCommand As SqlCommand = Nothing

        sqlConnection = New SqlConnection(DataTransfer.GLOBAL_HashTable(DataTransfer.HTKey.ConnectionString).ToString)
        sqlConnection.Open()
        my_Transaction = sqlConnection.BeginTransaction("MyTransaction")
        Try
            Dim sbSQL As New StringBuilder
            sbSQL.Append("Select ID from InBoxData where ID=@ID")
            sqlCommand = New SqlCommand(sbSQL.ToString, sqlConnection)
            sqlCommand.CommandTimeout = 0
            sqlCommand.Transaction = my_Transaction
            sqlCommand.Parameters.AddWithValue("@ID", iOutboxID)
            ' ExecuteScalar returns Nothing when no row has this ID, and in Visual Basic Nothing =
            ' "" is True, so sSelect = "" means the message is new.
            sSelect = CType(sqlCommand.ExecuteScalar, String)
            If sSelect = "" Then
                sbSQL = New StringBuilder
                sbSQL.Append("insert into InboxData(ID,InboxXML) values(@ID, @InboxXml)")
                sqlCommand = New SqlCommand(sbSQL.ToString, sqlConnection)
                sqlCommand.Transaction = my_Transaction
                sqlCommand.CommandTimeout = 0
                sqlCommand.Parameters.AddWithValue("@ID", iOutboxID)
                sqlCommand.Parameters.AddWithValue("@InboxXml", strXML)
                sqlCommand.ExecuteNonQuery()
            End If
            ' A response about OutBoxData is stored and committed with no reply queued.
            If InStr(strXML, "<IsResponse>1</IsResponse>") > 0 And InStr(strXML, "OutBoxData") > 0 Then
                my_Transaction.Commit()
                sqlConnection.Close()
                Return
            End If

            ' Only a message stored just now, from a location ID above zero, gets a reply; a
            ' repeat delivery of the same ID gets none.
            If sSelect = "" And iFromLocationID > 0 Then
                ' The reply is an Update of the sender's OutBoxData row with this ID, setting
                ' IsResponse and IsUploaded to 1.
                Dim strWhere As String = " ID = " & iOutboxID

                listColumnNameValue.Add(New ColumnName.ColumnNameValue("IsResponse", 1))
                listColumnNameValue.Add(New ColumnName.ColumnNameValue("IsUploaded", 1))

                ' xElement starts as Nothing, so AddXmlForUpdate creates the Sql root and hands it
                ' back through the ByRef argument. The empty IDColumnName adds no ID attribute.
                clsXmlUtility.AddXmlForUpdate(xElement, "OutBoxData", listColumnNameValue, strWhere, "", False)

                listColumnNameValue.Clear()
                If xElement.HasElements Then
                    ' Stamps the reply root with POSExeVersion unless it already carries a
                    ' Version.
                    If xElement.Attributes("Version").Any = False Then
                        xElement.Add(New XAttribute("Version", POSExeVersion))
                    End If
                End If

                'Get updated serial number
                Dim dblSerial As Double = clsXmlUtility.GenerateSerialNumber(sqlConnection, "OutboxData", "ID", iCurrentLocationID, my_Transaction)

                sbSQL = New StringBuilder
                ' The reply row gets a fresh serial for this location and is addressed to the
                ' sender through LocationID.
                sbSQL.Append("insert into OutBoxData(ID, OutBoxXML, LocationID,IsResponse) values(@ID, @OutboxXML,@LocationId, @IsResponse)")
                sqlCommand = New SqlCommand(sbSQL.ToString, sqlConnection)
                sqlCommand.CommandTimeout = 0
                sqlCommand.Transaction = my_Transaction
                sqlCommand.Parameters.AddWithValue("@ID", dblSerial)
                sqlCommand.Parameters.AddWithValue("@OutboxXML", xElement.ToString)
                sqlCommand.Parameters.AddWithValue("@IsResponse", 1)
                sqlCommand.Parameters.AddWithValue("@LocationID", iFromLocationID)
                sqlCommand.ExecuteNonQuery()
            End If
            my_Transaction.Commit()
            sqlConnection.Close()
            Return
        Catch ex As SqlException
            my_Transaction.Rollback("MyTransaction")
            SqlContext.Pipe.Send("Error" & ex.Message)

        Finally
            ' Also runs after the early Return paths; closing a connection that is already closed
            ' does nothing.
            If sqlConnection Is Nothing = False Then
                sqlConnection.Close()

            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs the elements of one batch in order, on one connection and in one transaction:
    ''' Insert, Update, Delete and sql, as AddXmlForInsert, AddXmlForUpdate, AddXmlForDelete and
    ''' AddXmlForQuery build them. An Insert with GenerateID gets its IDColumnName from
    ''' GenerateSerialNumber, and the number is kept under its KeyName for the FKey columns after it.
    ''' Commits at the end; on an error rolls back and passes the error on. The export, end-point
    ''' and return-key arguments and the other locations serve the outbox, which this program does
    ''' not keep; they are not used here.
    ''' </summary>
    Public Shared Sub SaveXmlData(ByVal sXML As String, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal bFromFrontEnd As Boolean, ByVal iMLDataType As Integer, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByRef Output1 As Object, Optional ByVal iCommandTimeout As Integer = 600)
        Dim xElementRoot As XElement = Nothing
        Dim sqlConnection As SqlConnection = Nothing
        Dim my_Transaction As SqlTransaction = Nothing
        Dim sqlCommand As SqlCommand = Nothing
        ' KeyName -> generated number, for this batch only
        Dim hashTable As New Hashtable
        Dim strTableName As String = ""
        Dim sIDColumnName As String = ""
        Dim dblSerial As Double = 0

        ' PreserveWhitespace keeps whitespace text inside elements, so a Where or sql text reaches
        ' the SQL exactly as written; Elements skips the whitespace between elements.
        xElementRoot = System.Xml.Linq.XElement.Parse(sXML, LoadOptions.PreserveWhitespace)
        sqlConnection = New SqlConnection(GLOBAL_HashTable(HTKey.ConnectionString).ToString)
        sqlConnection.Open()
        ' Every element and every generator read runs on this transaction, so the whole batch
        ' commits or rolls back as one.
        my_Transaction = sqlConnection.BeginTransaction("MyTransaction")
        Try
            ' Elements run in document order, which matters because an FKey column can only use a
            ' KeyName stored by an earlier insert. Names are matched without case, and any other
            ' element name is skipped.
            For Each xElementSql As XElement In xElementRoot.Elements
                ' A new command per element, so no text or parameters carry over.
                sqlCommand = New SqlCommand("", sqlConnection)
                sqlCommand.CommandTimeout = iCommandTimeout
                sqlCommand.Transaction = my_Transaction
                Select Case xElementSql.Name.LocalName.ToLower
                    Case "insert"
                        strTableName = xElementSql.Attribute("Table").Value
                        If xElementSql.Attributes("GenerateID").Any Then
                            'The new number goes in as one more column
                            sIDColumnName = xElementSql.Attribute("IDColumnName").Value
                            ' The serial comes from the AutoNumber row for this table and ID
                            ' column, with iCreateLocationID as its fraction; 42 at location 7
                            ' gives 42.0007.
                            dblSerial = GenerateSerialNumber(sqlConnection, strTableName, sIDColumnName, iCreateLocationID, my_Transaction)
                            ' SetElementValue replaces a child of that exact name or else adds one
                            ' at the end, so the ID becomes both a column and a parameter of the
                            ' insert.
                            xElementSql.SetElementValue(sIDColumnName, dblSerial)
                            If xElementSql.Attributes("KeyName").Any Then
                                hashTable(xElementSql.Attribute("KeyName").Value) = dblSerial
                            End If
                        End If
                        ' Column and parameter lists are built before AddParValue rewrites any
                        ' values; element names do not change, so they stay in step with the
                        ' parameters.
                        sqlCommand.CommandText = "INSERT INTO " & strTableName & " (" & GetColumnNameFromXmlNode(xElementSql) & ") VALUES (" & GetParmFromXml(xElementSql) & ")"
                        AddParValue(xElementSql, sqlCommand, sqlConnection, strTableName, my_Transaction, hashTable)
                        sqlCommand.ExecuteNonQuery()
                    Case "update"
                        strTableName = xElementSql.Attribute("Table").Value
                        ' Reset so an ID column from an earlier insert is not dropped from this
                        ' update's SET list.
                        sIDColumnName = ""
                        If xElementSql.Attributes("IDColumnName").Any Then
                            sIDColumnName = xElementSql.Attribute("IDColumnName").Value
                        End If
                        sqlCommand.CommandText = "UPDATE " & strTableName & GetUpdateCommand(xElementSql, sIDColumnName)
                        AddParValue(xElementSql, sqlCommand, sqlConnection, strTableName, my_Transaction, hashTable, sIDColumnName, IUD.Update)
                        sqlCommand.ExecuteNonQuery()
                    Case "delete"
                        strTableName = xElementSql.Attribute("Table").Value
                        sqlCommand.CommandText = "DELETE FROM " & strTableName & GetDeleteCommand(xElementSql)
                        sqlCommand.ExecuteNonQuery()
                    Case "sql"
                        ' The element's text runs as given, with no parameters.
                        sqlCommand.CommandText = xElementSql.Value
                        sqlCommand.ExecuteNonQuery()
                End Select
            Next
            my_Transaction.Commit()
        Catch ex As Exception
            my_Transaction.Rollback("MyTransaction")
            ' Throw without an argument passes on the original exception with its stack trace.
            Throw
        Finally
            sqlConnection.Close()
        End Try
    End Sub

    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal iMLDataType As Integer, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal myTransaction As SqlTransaction, ByVal sqlConnection As SqlConnection, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, Optional ByVal bSQLFound As Boolean = False)

    End Sub
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal myTransaction As SqlTransaction, ByVal sqlConnection As SqlConnection, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer)

    End Sub
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal iFromLocationID As Integer, Optional ByVal iLocationID As Integer = 1, Optional ByVal bForAllLocation As Boolean = False, Optional ByVal bMLOutbox As Boolean = True)

    End Sub
#End Region
    ''' <summary>
    ''' Returns the first Sql element of the document. When there is none, it appends a utf-8
    ''' declaration and a new Sql element to the document itself and returns that, which suits an
    ''' empty document.
    ''' </summary>
    Private Shared Function GetRootNode(ByVal xDoc As XmlDocument) As XmlNode
        Dim xmlDeclare As XmlDeclaration
        Dim xRoot As XmlNode
        Dim xNode As XmlNode
        If xDoc.GetElementsByTagName("Sql").Count = 0 Then
            xmlDeclare = xDoc.CreateXmlDeclaration("1.0", "utf-8", "")
            xDoc.AppendChild(xmlDeclare)
            xNode = xDoc.CreateNode(XmlNodeType.Element, "Sql", "")
            xDoc.AppendChild(xNode)
            xRoot = xNode
        Else
            xRoot = xDoc.GetElementsByTagName("Sql").Item(0)
        End If
        Return xRoot
    End Function
    ''' <summary>
    ''' Turns each column entry into a child of the given element, in list order. A list entry
    ''' becomes a child named after its column, filled by recursion and added as a copy. Any other
    ''' entry becomes an element holding its value, with marker attributes that AddParValue later
    ''' acts on. Names are lower-cased unless ColNameLCase is False.
    ''' </summary>
    Public Shared Sub InsertDataIntoXMLNode(ByRef xElementNodeInsert As XElement, ByVal listColumnNameValue As IList(Of ColumnName.ColumnNameValue), Optional ByVal ColNameLCase As Boolean = True)
        Dim iColumnCount As Integer = listColumnNameValue.Count()


        Dim xElementCol As XElement
        Dim xElementListChild As XElement
        For i As Integer = 0 To iColumnCount - 1
            If listColumnNameValue(i).IsList Then
                xElementListChild = Nothing
                If ColNameLCase Then
                    xElementListChild = New XElement(listColumnNameValue(i).ColumnName.ToLower)
                Else
                    xElementListChild = New XElement(listColumnNameValue(i).ColumnName)
                End If

                ' The nested list is built into its own element first and then copied into place
                ' by the XElement copy constructor.
                clsXmlUtility.InsertDataIntoXMLNode(xElementListChild, listColumnNameValue(i).List, ColNameLCase)
                xElementCol = New XElement(xElementListChild)
            Else
                If ColNameLCase Then
                    xElementCol = New XElement(listColumnNameValue(i).ColumnName.ToLower, listColumnNameValue(i).ColumnValue)
                Else
                    xElementCol = New XElement(listColumnNameValue(i).ColumnName, listColumnNameValue(i).ColumnValue)
                End If

                ' FKey marks the value as a KeyName to look up, not as data.
                If listColumnNameValue(i).FKey = True Then
                    xElementCol.Add(New XAttribute("FKey", "Y"))
                End If
                If listColumnNameValue(i).ColumnUserData <> "" Then
                    xElementCol.Add(New XAttribute("UserData", listColumnNameValue(i).ColumnUserData))
                End If
                ' Base and NoOfChar are written only when non-zero; AddParValue reads Base
                ' whenever NoOfChar is present, so an ID column needs both.
                If listColumnNameValue(i).Base <> 0 Then
                    xElementCol.Add(New XAttribute("Base", listColumnNameValue(i).Base))
                End If
                If listColumnNameValue(i).NoOfChar <> 0 Then
                    xElementCol.Add(New XAttribute("NoOfChar", listColumnNameValue(i).NoOfChar))
                End If
                ' The five voucher attributes are written together because AddParValue reads all
                ' of them for a GenerateVchNumber column; VourcherDate keeps the spelling
                ' AddParValue reads.
                If listColumnNameValue(i).GenerateVchNumber = True Then
                    xElementCol.Add(New XAttribute("GenerateVchNumber", listColumnNameValue(i).VoucherID))
                    xElementCol.Add(New XAttribute("VourcherDate", listColumnNameValue(i).VoucherDate))
                    xElementCol.Add(New XAttribute("VchYMD", listColumnNameValue(i).VoucherYMD))
                    xElementCol.Add(New XAttribute("StartDate", listColumnNameValue(i).StartDate))
                    xElementCol.Add(New XAttribute("EndDate", listColumnNameValue(i).EndDate))
                End If
                ' Both attributes are written if either is set, so AddParValue can always read
                ' Suffix next to Prefix.
                If listColumnNameValue(i).Prefix <> "" Or listColumnNameValue(i).Suffix <> "" Then
                    xElementCol.Add(New XAttribute("Prefix", listColumnNameValue(i).Prefix))
                    xElementCol.Add(New XAttribute("Suffix", listColumnNameValue(i).Suffix))
                End If

            End If
            xElementNodeInsert.Add(xElementCol)

        Next
    End Sub
    ''' <summary>
    ''' Same conversion for ColumnNameValueChild entries, with one addition: a nested list whose
    ''' ColumnName is exactly "BASICBANKERSDATE.LIST" (compared before any lower-casing) gets
    ''' TYPE="Date" on its element.
    ''' </summary>
    Public Shared Sub InsertDataIntoXMLNode(ByRef xElementNodeInsert As XElement, ByVal listColumnNameValue As IList(Of ColumnName.ColumnNameValueChild), Optional ByVal ColNameLCase As Boolean = True)
        Dim iColumnCount As Integer = listColumnNameValue.Count()


        Dim xElementCol As XElement
        Dim xElementListChild As XElement
        For i As Integer = 0 To iColumnCount - 1
            If listColumnNameValue(i).IsList Then
                xElementListChild = Nothing
                If ColNameLCase Then
                    xElementListChild = New XElement(listColumnNameValue(i).ColumnName.ToLower)
                Else
                    xElementListChild = New XElement(listColumnNameValue(i).ColumnName)
                End If

                clsXmlUtility.InsertDataIntoXMLNode(xElementListChild, listColumnNameValue(i).List, ColNameLCase)
                If listColumnNameValue(i).ColumnName = "BASICBANKERSDATE.LIST" Then
                    ' Added before the copy below, so the copy carries it.
                    xElementListChild.Add(New XAttribute("TYPE", "Date"))
                End If
                xElementCol = New XElement(xElementListChild)
            Else
                If ColNameLCase Then
                    xElementCol = New XElement(listColumnNameValue(i).ColumnName.ToLower, listColumnNameValue(i).ColumnValue)
                Else
                    xElementCol = New XElement(listColumnNameValue(i).ColumnName, listColumnNameValue(i).ColumnValue)
                End If

                If listColumnNameValue(i).FKey = True Then
                    xElementCol.Add(New XAttribute("FKey", "Y"))
                End If
                If listColumnNameValue(i).ColumnUserData <> "" Then
                    xElementCol.Add(New XAttribute("UserData", listColumnNameValue(i).ColumnUserData))
                End If
                If listColumnNameValue(i).Base <> 0 Then
                    xElementCol.Add(New XAttribute("Base", listColumnNameValue(i).Base))
                End If
                If listColumnNameValue(i).NoOfChar <> 0 Then
                    xElementCol.Add(New XAttribute("NoOfChar", listColumnNameValue(i).NoOfChar))
                End If
                If listColumnNameValue(i).GenerateVchNumber = True Then
                    xElementCol.Add(New XAttribute("GenerateVchNumber", listColumnNameValue(i).VoucherID))
                    xElementCol.Add(New XAttribute("VourcherDate", listColumnNameValue(i).VoucherDate))
                    xElementCol.Add(New XAttribute("VchYMD", listColumnNameValue(i).VoucherYMD))
                    xElementCol.Add(New XAttribute("StartDate", listColumnNameValue(i).StartDate))
                    xElementCol.Add(New XAttribute("EndDate", listColumnNameValue(i).EndDate))
                End If
                If listColumnNameValue(i).Prefix <> "" Or listColumnNameValue(i).Suffix <> "" Then
                    xElementCol.Add(New XAttribute("Prefix", listColumnNameValue(i).Prefix))
                    xElementCol.Add(New XAttribute("Suffix", listColumnNameValue(i).Suffix))
                End If
                If listColumnNameValue(i).IsList Then
                    InsertDataIntoXMLNode(xElementNodeInsert, listColumnNameValue(i).List)
                End If
            End If
            xElementNodeInsert.Add(xElementCol)

        Next
    End Sub
    ''' <summary>
    ''' Appends an Insert for the table, with the name lower-cased, and creates the Sql root when
    ''' the caller passes Nothing. The caller's column list is emptied afterwards so it can be
    ''' refilled for the next statement. The element carries no IDColumnName or GenerateID, so
    ''' SaveXmlData adds no serial to it.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower))
        clsXmlUtility.InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        listColumnNameValue.Clear()
        xElement.Add(xElementInsert)
    End Sub
    ''' <summary>
    ''' Insert with optional IDColumnName, KeyName and GenID8Remote markers. No GenerateID attribute
    ''' is written, so SaveXmlData generates no serial here and does not store the KeyName for later
    ''' FKey columns, because only a GenerateID insert stores one.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal bGenerateGenID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower))
        If String.IsNullOrEmpty(sIDColumnName) = False Then
            xElementInsert.Add(New XAttribute("IDColumnName", sIDColumnName))
        End If

        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If bGenerateGenID8RemoteLocation Then
            xElementInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        clsXmlUtility.InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        listColumnNameValue.Clear()
        xElement.Add(xElementInsert)
    End Sub
    ''' <summary>
    ''' Insert whose IDColumnName is always written. With flgGenerateID, SaveXmlData fills that
    ''' column from GenerateSerialNumber and, when sKeyName is given, keeps the number under it for
    ''' FKey columns later in the batch.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal bGenerateID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))

        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateID Then
            xElementInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If bGenerateID8RemoteLocation Then
            xElementInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        clsXmlUtility.InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        listColumnNameValue.Clear()
        xElement.Add(xElementInsert)
    End Sub
    ''' <summary>
    ''' Like the GenerateID form, plus NoOfChar and Base on the Insert element itself. GetHashCode
    ''' of these Integer-based enums is their numeric value, so FourDigit and ThirtySix are written
    ''' as 4 and 36.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))

        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateID Then
            xElementInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If iNoOfChar > 0 Then
            xElementInsert.Add(New XAttribute("NoOfChar", iNoOfChar.GetHashCode))
        End If
        If iBase > 0 Then
            xElementInsert.Add(New XAttribute("Base", iBase.GetHashCode))
        End If
        clsXmlUtility.InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        listColumnNameValue.Clear()
        xElement.Add(xElementInsert)
    End Sub
    ''' <summary>
    ''' Insert marked GenerateChildID, carrying the width, base, condition, product and location
    ''' that GenerateChildID takes, each written only when set. strWhere, strProductID and
    ''' strLocationCode must not be Nothing, because their Length is read.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateChildID As Boolean, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductID As String, ByVal strLocationCode As String, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue))
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower), New XAttribute("IDColumnName", sIDColumnName))

        If String.IsNullOrEmpty(sKeyName) = False Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateChildID Then
            xElementInsert.Add(New XAttribute("GenerateChildID", "Yes"))
        End If
        If iNoOfChar > 0 Then
            xElementInsert.Add(New XAttribute("NoOfChar", iNoOfChar.GetHashCode))
        End If
        If iBase > 0 Then
            xElementInsert.Add(New XAttribute("Base", iBase.GetHashCode))
        End If
        If strWhere.Length > 0 Then
            xElementInsert.Add(New XAttribute("WhereCond", strWhere))
        End If
        If strProductID.Length > 0 Then
            xElementInsert.Add(New XAttribute("ProductID", strProductID))
        End If
        If strLocationCode.Length > 0 Then
            xElementInsert.Add(New XAttribute("LocationCode", strLocationCode))
        End If

        clsXmlUtility.InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        listColumnNameValue.Clear()
        xElement.Add(xElementInsert)
    End Sub
    ''' <summary>
    ''' Appends an Update whose columns come first and whose Where comes last; GetUpdateCommand
    ''' depends on that order. A non-empty IDColumnName keeps that column out of the SET list.
    ''' </summary>
    Public Shared Sub AddXmlForUpdate(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnName.ColumnNameValue), ByVal sWhereClause As String, ByVal IDColumnName As String, Optional ByVal flgGenerateGenID8Remote As Boolean = False)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If
        Dim xElementUpdate As New XElement("Update", New XAttribute("Table", sTableName.ToLower))
        If IDColumnName <> "" Then
            xElementUpdate.Add(New XAttribute("IDColumnName", IDColumnName))
        End If
        If flgGenerateGenID8Remote Then
            xElementUpdate.Add(New XAttribute("GenID8Remote", "Yes"))
        End If

        Dim iColTotal As Integer = listColumnNameValue.Count

        clsXmlUtility.InsertDataIntoXMLNode(xElementUpdate, listColumnNameValue)
        listColumnNameValue.Clear()

        ' Stored as CDATA, so operators such as < and > appear unescaped in the XML text.
        xElementUpdate.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xElementUpdate)
        listColumnNameValue.Clear()
    End Sub
    ''' <summary>
    ''' Appends a Delete holding only a Where child, so the element's whole text is the condition
    ''' that GetDeleteCommand uses.
    ''' </summary>
    Public Shared Sub AddXmlForDelete(ByRef xElement As XElement, ByVal sTableName As String, ByVal sWhereClause As String)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If


        Dim xElementDelete As New XElement("Delete", New XAttribute("Table", sTableName.ToLower))
        xElementDelete.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xElementDelete)

    End Sub
    ''' <summary>
    ''' Appends raw SQL as a lower-case sql element, which SaveXmlData runs as its text; XElement
    ''' escapes the text on output and the parser restores it.
    ''' </summary>
    Public Shared Sub AddXmlForQuery(ByRef xElement As XElement, ByVal sQuery As String)
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If


        Dim xElementQuery As New XElement("sql", sQuery)

        xElement.Add(xElementQuery)
    End Sub
#Region "Function"
    ''' <summary>
    ''' Takes the next number from the AutoNumber row for the table and field and appends the
    ''' location ID as a four-digit fraction. The UPDATE and SELECT run as one batch in the caller's
    ''' transaction, so the incremented row stays locked until that transaction ends, and another
    ''' transaction's UPDATE of the row waits until then. If no AutoNumber row matches,
    ''' ExecuteScalar returns Nothing, which converts to 0.
    ''' </summary>
    Public Shared Function GenerateSerialNumber(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strFieldName As String, ByVal iLocationID As Integer, ByVal mytransaction As SqlTransaction) As Double
        Dim mySQLCommand As SqlCommand = Nothing
        Dim iSerialNumber As Integer = 0
        Dim dblSerial As Double = 0
        Dim strQuery As String = ""
        ' The Integer becomes its decimal string; 7 gives "7".
        Dim strServer As String = iLocationID
        Dim strSelect As New Text.StringBuilder

        strSelect.Append("UPDATE AutoNumber SET LastNumber = LastNumber + 1 WHERE TableName = @TableName AND FieldName = @FieldName;")
        strSelect.Append("SELECT LastNumber FROM AutoNumber WHERE TableName = @TableName AND FieldName = @FieldName")
        mySQLCommand = New SqlCommand(strSelect.ToString, SQLConnection)
        mySQLCommand.CommandTimeout = 600
        mySQLCommand.Transaction = mytransaction
        mySQLCommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
        mySQLCommand.Parameters.AddWithValue("@FieldName", If(strFieldName, ""))
        iSerialNumber = CType(mySQLCommand.ExecuteScalar, Integer)


        ' Pads to four digits so the ID sits in fixed fraction places: 7 gives "0007", which is
        ' .0007, and LastNumber 42 then gives 42.0007. IDs of four or more digits are used
        ' unpadded, so 12345 gives .12345.
        Select Case strServer.Length
            Case 1
                strServer = "000" & strServer
            Case 2
                strServer = "00" & strServer
            Case 3
                strServer = "0" & strServer
        End Select

        dblSerial = iSerialNumber + CDbl("." & strServer)

        Return dblSerial
    End Function
    ''' <summary>
    ''' Next voucher number for a voucher type in a table. It is one above the highest VchNumber
    ''' already used in the current numbering period for this voucher at this server's location, and
    ''' never below the voucher's StartingNumber. Dates arrive as strings and are converted by SQL
    ''' Server.
    ''' </summary>
    Public Shared Function GenerateMemoID(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal iVoucherID As Integer, ByVal dtVoucherDate As String, ByVal strYMD As String, ByVal mytransaction As SqlTransaction, ByVal dtStartDate As String, ByVal dtEndDate As String) As Integer
        Dim iNewID As Integer
        Dim mySQLCommand As SqlCommand = Nothing
        Dim iStaringNumber As Integer = 0
        Dim strSelect As New Text.StringBuilder
        Dim strPrefix As String = ""
        Dim strFormatType As String = ""
        Dim dateCondition As String

        strSelect.Append("SELECT VM.StartingNumber, VM.Prefix, FM.FormatType FROM VoucherMaster AS VM INNER JOIN FormatMaster AS FM ON VM.NumberSystemID = FM.FormatID WHERE VoucherID = @VoucherID")
        mySQLCommand = New SqlCommand(strSelect.ToString, SQLConnection)
        mySQLCommand.Transaction = mytransaction
        mySQLCommand.Parameters.AddWithValue("@VoucherID", iVoucherID)
        ' If several rows match, the last one read wins.
        Using mySQLDataReader As SqlDataReader = mySQLCommand.ExecuteReader
            While mySQLDataReader.Read
                iStaringNumber = CType(mySQLDataReader.GetValue(0), Integer)
                strPrefix = mySQLDataReader.GetString(1)
                strFormatType = mySQLDataReader.GetString(2)
            End While
        End Using

        dateCondition = ""
        ' FormatType picks the period: Yearly uses the StartDate to EndDate range, Monthly uses
        ' the voucher date's month and year, and Daily uses its day. Style 102 gives yyyy.mm.dd
        ' strings, which compare in date order and drop the time of day.
        Select Case (strFormatType)
            Case "Yearly"
                dateCondition = "CONVERT(Char(10), VoucherDate, 102) BETWEEN CONVERT(char(10), convert(datetime, @StartDate), 102) AND CONVERT(char(10), convert(datetime, @EndDate), 102) "
            Case "Monthly"
                dateCondition = "Month(VoucherDate) = Month(@VoucherDate) AND Year(VoucherDate) = Year(@VoucherDate)"
            Case "Daily"
                dateCondition = "CONVERT(Char(10), VoucherDate, 102) = CONVERT(char(10), convert(datetime, @VoucherDate), 102) "
        End Select
        strSelect = New Text.StringBuilder

        'to check the data in a yearly entry
        If strFormatType = "Yearly" Then
            ' CreateLocationID must equal the LocationID in the Server table, so each location
            ' numbers its own vouchers.
            strSelect.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE " & dateCondition & " AND VoucherID = @VoucherID AND CreateLocationID = (SELECT LocationID FROM Server)")
        Else
            ' Outside Yearly, a row also counts when its VCHIDYMD equals the passed YMD, even if
            ' its date falls outside the period.
            strSelect.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE ((" & dateCondition & ") OR VCHIDYMD = @YMD) AND VoucherID = @VoucherID AND CreateLocationID = (SELECT LocationID FROM Server)")
        End If

        mySQLCommand = New SqlCommand(strSelect.ToString, SQLConnection)
        mySQLCommand.Transaction = mytransaction
        mySQLCommand.Parameters.AddWithValue("@VoucherID", iVoucherID)
        mySQLCommand.Parameters.AddWithValue("@StartDate", If(dtStartDate, ""))
        mySQLCommand.Parameters.AddWithValue("@EndDate", If(dtEndDate, ""))
        mySQLCommand.Parameters.AddWithValue("@VoucherDate", If(dtVoucherDate, ""))
        mySQLCommand.Parameters.AddWithValue("@YMD", If(strYMD, ""))
        ' ISNULL gives 0 for an empty period, so the first number is 1 before the StartingNumber
        ' floor applies. With StartingNumber 1001, an empty period gives 1001 and a highest of
        ' 1005 gives 1006.
        iNewID = CType(mySQLCommand.ExecuteScalar, Integer) + 1
        If iNewID < iStaringNumber Then
            iNewID = iStaringNumber

        End If
        Return iNewID

    End Function
    ''' <summary>
    ''' Returns the ChildID that strWhere already finds in ProductChildMaster with "Old" appended,
    ''' so callers can tell a reused ID. Otherwise it returns the next ID after the highest ChildID
    ''' for the product and location, or the first ID of the given width when there is none.
    ''' Example: ThreeDigit, base ThirtySix and no rows give the seed "000", then "001".
    ''' </summary>
    Public Shared Function GenerateChildID(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strColumnName As String, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductID As String, ByVal strLocationCode As String, ByVal mytransaction As SqlTransaction) As String
        Dim strNewNumber As String
        Dim mySQLCommand As SqlCommand = Nothing
        Dim strLastnumber As String = ""
        Dim strSelect As New Text.StringBuilder
        strSelect.Append("SELECT ChildID FROM ProductChildMaster WHERE  " & strWhere)
        mySQLCommand = New SqlCommand(strSelect.ToString, SQLConnection)
        mySQLCommand.Transaction = mytransaction
        ' No row gives Nothing, which equals "" in Visual Basic, so it counts as not found.
        strLastnumber = CType(mySQLCommand.ExecuteScalar, String)
        If strLastnumber = "" Then
            strSelect = New Text.StringBuilder
            ' MAX compares the IDs as text, which matches their counting order only while all
            ' share one width.
            strSelect.Append("SELECT ISNULL(MAX(ChildID), '') FROM ProductChildMaster WHERE ProductID = @ProductID AND LocationCode = @LocationCode")
            mySQLCommand = New SqlCommand(strSelect.ToString, SQLConnection)
            mySQLCommand.Transaction = mytransaction
            mySQLCommand.Parameters.AddWithValue("@ProductID", If(strProductID, ""))
            mySQLCommand.Parameters.AddWithValue("@LocationCode", If(strLocationCode, ""))
            strLastnumber = CType(mySQLCommand.ExecuteScalar, String)
            ' An empty result from ISNULL means the product has no child yet, so the counter
            ' starts from zeros of the wanted width.
            If strLastnumber = "" Then
                Select Case iNoOfChar
                    Case NoOfChar.OneDigit
                        strLastnumber = "0"
                    Case NoOfChar.TwoDigit
                        strLastnumber = "00"
                    Case NoOfChar.ThreeDigit
                        strLastnumber = "000"
                    Case NoOfChar.FourDigit
                        strLastnumber = "0000"
                    Case NoOfChar.FiveDigit
                        strLastnumber = "00000"
                    Case NoOfChar.SixDigit
                        strLastnumber = "000000"
                    Case NoOfChar.SevenDigit
                        strLastnumber = "0000000"
                    Case NoOfChar.EightDigit
                        strLastnumber = "00000000"
                    Case NoOfChar.NineDigit
                        strLastnumber = "000000000"
                    Case NoOfChar.TenDigit
                        strLastnumber = "0000000000"

                End Select

            End If
            strNewNumber = ReturnNewNumber(strLastnumber, iBase)
        Else
            strNewNumber = strLastnumber & "Old"
        End If

        Return strNewNumber


    End Function
    ''' <summary>
    ''' Next character ID for a column across the whole table. It reads the column's MAX, seeds
    ''' zeros of the given width when the table is empty, and steps the value once with
    ''' ReturnNewNumber. The table and column names are spliced into the SQL. Example: a last value
    ''' of "00Z9" in base ThirtySix gives "00ZA".
    ''' </summary>
    Public Shared Function GenerateCharID(ByVal SQLConnection As SqlConnection, ByVal strTable As String, ByVal strField As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal mytransaction As SqlTransaction) As String
        Dim mySQLCommand As SqlCommand = Nothing
        Dim strLastnumber As String = ""
        Dim strSelect As New Text.StringBuilder

        strSelect.Append("SELECT ISNULL(MAX(" & strField & "), '') AS LastNumber FROM " & strTable)
        mySQLCommand = New SqlCommand(strSelect.ToString, SQLConnection)
        mySQLCommand.Transaction = mytransaction
        strLastnumber = CType(mySQLCommand.ExecuteScalar, String)
        If strLastnumber = "" Then
            Select Case iNoOfChar
                Case NoOfChar.OneDigit
                    strLastnumber = "0"
                Case NoOfChar.TwoDigit
                    strLastnumber = "00"
                Case NoOfChar.ThreeDigit
                    strLastnumber = "000"
                Case NoOfChar.FourDigit
                    strLastnumber = "0000"
                Case NoOfChar.FiveDigit
                    strLastnumber = "00000"
                Case NoOfChar.SixDigit
                    strLastnumber = "000000"
                Case NoOfChar.SevenDigit
                    strLastnumber = "0000000"
                Case NoOfChar.EightDigit
                    strLastnumber = "00000000"
                Case NoOfChar.NineDigit
                    strLastnumber = "000000000"
                Case NoOfChar.TenDigit
                    strLastnumber = "0000000000"

            End Select
        End If

        Return ReturnNewNumber(strLastnumber, iBase)

    End Function
    ''' <summary>
    ''' Adds one to a fixed-width counter written with the first ibase symbols of 0-9, A-Z, working
    ''' by recursion from the right. The width never grows: a counter made only of top digits wraps
    ''' to zeros, so "99" in base Ten gives "00", and an empty string gives an empty string.
    ''' </summary>
    Public Shared Function ReturnNewNumber(ByVal strLastNumber As String, ByVal ibase As Base) As String
        Dim strArr() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", _
                                  "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", _
                                  "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", _
                                  "U", "V", "W", "X", "Y", "Z"}
        Dim strTempNumber As String = strLastNumber
        Dim i As Integer = 0
        Dim strNewNumber As String = ""
        strLastNumber = Right(strLastNumber, 1)

        ' Compares single characters as strings; this works because "0" to "9" sort before "A" to
        ' "Z". Base TwentySix makes "P" the top digit, so "0P" gives "10".
        If strLastNumber >= strArr(ibase - 1) Then
            ' Carry: increment everything left of the last symbol, then append "0". In base
            ' ThirtySix, "00ZZ" becomes ReturnNewNumber("00Z") & "0" = "010" & "0" = "0100".
            strNewNumber = ReturnNewNumber(Left(strTempNumber, strTempNumber.Length - 1), ibase) & strArr(0)
        Else
            ' Finds the symbol's index. A character outside the table runs i up to the last index,
            ' and then nothing is built, so the result is empty.
            Do While strArr(i) <> strLastNumber And i < UBound(strArr)
                i = i + 1
            Loop
            If i < UBound(strArr) Then
                ' No carry: the prefix stays and the last symbol moves up one, so "0128" gives
                ' "0129" in base Ten and "012A" comes after "0129" in base ThirtySix.
                strNewNumber = Left(strTempNumber, strTempNumber.Length - 1) & strArr(i + 1)
            End If
        End If

        Return strNewNumber
    End Function
#End Region
End Class

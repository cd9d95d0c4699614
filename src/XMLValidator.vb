' Checks an imported XML batch before it is used, throwing an exception with a readable message at
' the first rule it breaks and otherwise returning True. ValidateXML collects the root's child
' elements that carry a Table attribute, then, depending on the data type, requires certain tables
' to be present and certain amounts to balance. The private helpers match each element's Table
' attribute against the lower-cased table name, so table attributes in the XML must be lowercase.
' A batch counts as a delete batch when it has a Delete child and no Update child, which relaxes
' several checks.
Imports System.Data.DataTable
Imports System.Xml.Linq
Public Class XMLValidator
    ''' <summary>
    ''' Never returns False: every failed check throws, so callers should catch exceptions rather
    ''' than test the result. The default of -1 matches no Case, so only the non-empty table check
    ''' applies.
    ''' </summary>
    Public Function ValidateXML(ByVal xElement As XElement, Optional ByVal iXMLDataType As MLExportImportDataType = -1) As Boolean
        Dim Success As Boolean = False
        Dim bDeleteXML As Boolean = False
        ' bDeleteXML is True only when a Delete element exists and Update does not. A batch with
        ' both is validated as a normal import.
        If xElement.Element("Delete") Is Nothing = False Then
            ''This is to check that we will import delete record first and then other record in XML
            If xElement.Element("Update") Is Nothing Then bDeleteXML = True
        End If
        ' Only direct children with a Table attribute count. The helpers read that attribute
        ' without a null check, so this filter lets them run safely on xNewElement.
        Dim xNewElement = From X In xElement.Elements() Where X.Attribute("Table") Is Nothing = False
        If xNewElement.Count = 0 Then
            Throw New Exception("XML is missing tables")
        End If
        ''separate product child master from other data 
        Dim xPreProcess = New XElement("Sql", From X1 In xNewElement Where X1.Attribute("Table").Value = "productchildmaster")
        Dim xPostProcess = New XElement("Sql", From X1 In xNewElement Where X1.Attribute("Table").Value <> "productchildmaster")

        Select Case iXMLDataType
            Case MLExportImportDataType.ProductMaster
            Case MLExportImportDataType.ProductStoreData
            Case MLExportImportDataType.StockJournal
            Case MLExportImportDataType.AccountOpening, MLExportImportDataType.AccountReceive, MLExportImportDataType.AccountPayment, _
                 MLExportImportDataType.AccountJournal, MLExportImportDataType.AccountContra, MLExportImportDataType.AccountDebitCreditNote
                ChkAccountTransaction(xNewElement, iXMLDataType, bDeleteXML)
            Case MLExportImportDataType.OpeningStock
                ChkTableExist(xNewElement, "PurchaseHeader", 1, "Opening Master")
                ChkTableExist(xNewElement, "PurchaseDetail", 1, "Opening Child")
                If bDeleteXML = False Then
                    ' The ProductChildMaster rows are required only for non-delete imports. The
                    ' name is lowered before matching, so it matches a "productchildmaster"
                    ' element.
                    ChkTableExist(xNewElement, "ProductChildMaster", 1, "Product Child Master")
                End If
            Case MLExportImportDataType.PurchaseOrder
                ChkTableExist(xNewElement, "PurchaseOrderHeader", 1, "Purchase Order Master")
                ChkTableExist(xNewElement, "PurchaseOrderDetail", 1, "Purchase Order Child")
                If bDeleteXML = False Then
                    ChkTableExist(xNewElement, "ProductChildMaster", 1, "Product Child Master")
                End If
            Case MLExportImportDataType.PurchaseInvoice
                ChkAccountTransaction(xNewElement, iXMLDataType, bDeleteXML)
                ChkTableExist(xNewElement, "PurchaseHeader", 1, "Purchase Master")
                ChkTableExist(xNewElement, "PurchaseDetail", 1, "Purchase Child")
                If bDeleteXML = False Then
                    ChkTableExist(xNewElement, "ProductChildMaster", 1, "Product Child Master")
                End If
            Case MLExportImportDataType.PurchaseReturn
                ChkAccountTransaction(xNewElement, iXMLDataType, bDeleteXML)
                ChkTableExist(xNewElement, "PurchaseReturnHeader", 1, "Purchase Return Master")
                ChkTableExist(xNewElement, "PurchaseReturnDetail", 1, "Purchase Return Child")
            Case MLExportImportDataType.SaleOrder
                ' Passing True here makes the account check accept a single TransactionChild row
                ' and skip the debit/credit checks, whatever the batch's real delete state.
                ChkAccountTransaction(xNewElement, iXMLDataType, True)
                ChkTableExist(xNewElement, "SaleOrderHeader", 1, "Sale Order Master")
                ChkTableExist(xNewElement, "SaleOrderDetail", 1, "Sale Order Child")
            Case MLExportImportDataType.SaleInvoice
                ChkAccountTransaction(xNewElement, iXMLDataType, bDeleteXML)
                ChkTableExist(xNewElement, "SaleHeader", 1, "Sale Master")
                ChkTableExist(xNewElement, "SaleDetail", 1, "Sale Child")
                ChkTableExist(xNewElement, "SalePayment", 1, "Sale Payment")
                If bDeleteXML = False Then
                    ' BillAmount must equal Amount minus ReturnAmount, each summed over all
                    ' SalePayment rows. For example, a bill of 100 paid with 120 and given back 20
                    ' gives 120 - 20 = 100, which passes. A bill of 100 paid with 90 and given
                    ' back 0 throws.
                    If ReturnField(xNewElement, "SaleHeader", "BillAmount") <> (ReturnField(xNewElement, "SalePayment", "Amount") - ReturnField(xNewElement, "SalePayment", "ReturnAmount")) Then
                        Throw New Exception("Payment not Tally with Bil Amount")
                    End If
                End If
            Case MLExportImportDataType.Sale
                ChkTableExist(xNewElement, "SaleHeader", 1, "Sale Master")
                ChkTableExist(xNewElement, "SaleDetail", 1, "Sale Child")
            Case MLExportImportDataType.SaleReturn
                ChkAccountTransaction(xNewElement, iXMLDataType, bDeleteXML)
                ChkTableExist(xNewElement, "SaleReturnHeader", 1, "Sale Return Master")
                ChkTableExist(xNewElement, "SaleReturnDetail", 1, "Sale Return Child")
                ChkTableExist(xNewElement, "SaleReturnPayment", 1, "Sale Payment")
                If bDeleteXML = False Then
                    If ReturnField(xNewElement, "SaleReturnHeader", "BillAmount") <> (ReturnField(xNewElement, "SaleReturnPayment", "Amount") - ReturnField(xNewElement, "SaleReturnPayment", "ReturnAmount")) Then
                        Throw New Exception("Payment not Tally with Bil Amount")
                    End If
                End If

            Case MLExportImportDataType.MaterialRequest
            Case MLExportImportDataType.MaterialIssue
            Case MLExportImportDataType.StockTransfer


        End Select
        ' Reaching this line means every check for the chosen type passed.
        Success = True
        Return Success
    End Function

    ''' <summary>
    ''' An iMinCount of 1 gives a message naming the missing table through strDisplayString. Any
    ''' larger minimum gives a generic count message instead.
    ''' </summary>
    Private Sub ChkTableExist(ByVal xElement As IEnumerable(Of XElement), ByVal strTableName As String, ByVal iMinCount As Integer, Optional ByVal strDisplayString As String = "")
        Dim xNewElement = From X In xElement Where X.Attribute("Table").Value = strTableName.ToLower
        If xNewElement.Count < iMinCount Then
            If iMinCount = 1 Then
                Throw New Exception(strDisplayString & " Table is not present in XML")
            Else
                Throw New Exception("No of Transaction not appropriate in XML")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Overload that only reports whether the table appears at all, so callers can skip checks for
    ''' optional tables.
    ''' </summary>
    Private Function ChkTableExist(ByVal xElement As IEnumerable(Of XElement), ByVal strTableName As String) As Boolean
        Dim xNewElement = From X In xElement Where X.Attribute("Table").Value = strTableName.ToLower
        If xNewElement.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Looks for the field as a child of any table's element, not of one particular table, so one
    ''' match anywhere is enough.
    ''' </summary>
    Private Sub ChkFieldExist(ByVal xElement As IEnumerable(Of XElement), ByVal strfieldName As String, ByVal strDisplayString As String)
        Dim xNewElement = (xElement.Elements(strfieldName.ToLower))
        If xNewElement Is Nothing = True OrElse xNewElement.Any() = False Then
            Throw New Exception("There is no " & strDisplayString & " in the XML")
        End If
    End Sub

    Private Sub ChkTwoFieldTotal(ByVal xElement As IEnumerable(Of XElement), _
                           ByVal strField1Table As String, ByVal strField2Table As String, _
                           ByVal strField1 As String, ByVal strField2 As String, _
                           ByVal strField1DisplayString As String, ByVal strField2DisplayString As String)
        Dim xNewElement = (From X1 In xElement Where X1.Attribute("Table").Value = strField1Table.ToLower)
        Dim xNewElement2 = (From X1 In xElement Where X1.Attribute("Table").Value = strField2Table.ToLower)
        ' Each matching field value goes through Decimal.Parse, so an empty or non-numeric value
        ' throws a FormatException instead of the mismatch message.
        If xNewElement.Elements(strField1.ToLower).Sum(Function(x) Decimal.Parse(x.Value)) <> xNewElement2.Elements(strField2.ToLower).Sum(Function(x) Decimal.Parse(x.Value)) Then
            Throw New Exception(strField1DisplayString & " do not match " & strField2DisplayString)
        End If
    End Sub

    Private Function ReturnField(ByVal xElement As IEnumerable(Of XElement), ByVal strTable As String, ByVal strField As String) As Decimal
        ' Sums the field across every element of the table. For example, two SalePayment rows with
        ' Amount 60 and 40 return 100. If there are no matching rows or fields, the result is 0.
        Dim xNewElement = (From X1 In xElement Where X1.Attribute("Table").Value = strTable.ToLower)
        Return xNewElement.Elements(strField.ToLower).Sum(Function(x) Decimal.Parse(x.Value))
    End Function

    ''' <summary>
    ''' Runs only when a TransactionMaster table is present, so types that call this without account
    ''' rows still pass.
    ''' </summary>
    Private Sub ChkAccountTransaction(ByVal xElement As IEnumerable(Of XElement), ByVal iXMLDataType As MLExportImportDataType, ByVal bDeleteXML As Boolean)
        Dim bTransactionMasterExist As Boolean = ChkTableExist(xElement, "TransactionMaster")
        If bTransactionMasterExist = True Then
            ChkTableExist(xElement, "TransactionMaster", 1, "Account Voucher Master")
            ' Opening vouchers and delete batches need one child row. Every other type needs at
            ' least two, such as a debit row and a credit row. The Integer comes from IIf, which
            ' returns Object and is converted on the call.
            ChkTableExist(xElement, "TransactionChild", IIf(iXMLDataType = MLExportImportDataType.AccountOpening Or bDeleteXML = True, 1, 2), "Account Voucher Child")
            If bDeleteXML = False Then
                ChkFieldExist(xElement, "DebitAmount", "Debit Amount")
                ChkFieldExist(xElement, "CreditAmount", "Credit Amount")
                If iXMLDataType <> MLExportImportDataType.AccountOpening Then
                    ' Opening balances are exempt from this check. For other vouchers, total
                    ' debits must equal total credits across all TransactionChild rows.
                    ChkTwoFieldTotal(xElement, "TransactionChild", "TransactionChild", "DebitAmount", "CreditAmount", "Debit Amount", "Credit Amount")
                End If
            End If
        End If
    End Sub

End Class

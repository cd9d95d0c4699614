Imports System.Data.Sql
Imports System.Data.SqlClient
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm


#Region "Modifier Master"

    ''' <summary>
    ''' Builds RestModifierMaster and RestModifierChild and returns True only when every child
    ''' insert succeeded and no exception reached the outer handler.
    ''' </summary>
    Private Function TransferRestModifierMaster() As Boolean

        Try
            ' Both connections are closed and reopened so each transfer starts from an open
            ' connection, whatever state the previous step left them in.
            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 9
            ProcCount = 0
            ' When no migration is requested the function reports success after the progress row
            ' has been reset, without touching any table.
            If MigrationMode = Migration.No Then Return True

            Dim intError As Integer
            Dim drow As DataRow
            Dim drow2 As DataRow
            Dim KotPrinterName, NewKotID As String
            Dim ModifierId, ProductId As String
            Dim MatchModifierName, MatchProductName As String
            intError = 0
            ' Rows named '[NONE]' or '[None]' are skipped, so these placeholder modifiers get no
            ' master row.
            ds(0) = clsDataAccess.ExecuteDataSet("SELECT ModifierName FROM RestModifier where ModifierName not in('[NONE]','[None]')", FR5Conn)

            I = 1
            For Each drow In ds(0).Tables(0).Rows
                ' Apostrophes are doubled so a name such as O'Brien stays inside the SQL string
                ' literal. Both colour columns start at 0 because the query reads no colours.
                clsDataAccess.InsTableData("insert into RestModifierMaster(ModifierName,ModifierColor,ModifierItemColor) values('" & drow(0).ToString.Replace("'", "''") & "',0,0)")
                I += 1
            Next
            ds(0) = Nothing

            ds(1) = Nothing
            ModifierId = 1
            MatchModifierName = ""
            ProductId = 1
            MatchProductName = ""
            NewKotID = 1
            KotPrinterName = ""
            ' This second pass reads every RestModifier row, including the placeholder names
            ' excluded above.
            ds(1) = clsDataAccess.ExecuteDataSet("Select * from RestModifier ", FR5Conn)
            For Each drow In ds(1).Tables(0).Rows

                ' The name lookups run with both connections closed. They are reopened before the
                ' next product query on FR5Conn and before the insert.
                FR6Conn.Close()
                FR5Conn.Close()
                ' The old modifier ID is mapped to its name and then to the ID of the master row
                ' with the same name. If the old ID is not found, ModifierId keeps the value from
                ' the previous modifier.
                If ReturnFieldNameFromFR5(drow("ModifierID"), "RestModifier", "ModifierId").Rows.Count > 0 Then
                    MatchModifierName = ReturnFieldNameFromFR5(drow("ModifierID"), "RestModifier", "ModifierId").Rows(0).Item("ModifierName").ToString
                    ModifierId = ReturnFieldIdFromFR6(MatchModifierName, "RestModifierMaster", "ModifierName", "ModifierID")
                End If
                FR6Conn.Open()
                FR5Conn.Open()

                ' A product qualifies when the character at the modifier's ID position in its
                ' DisplayAtPOS is '1', and its subgroup, in the modifier's group, has '1' at the
                ' same position. For modifier 3, a DisplayAtPOS of '0010' matches.
                ds(0) = clsDataAccess.ExecuteDataSet("SELECT ProductID, SalePrice,PrinterID FROM ProductMaster WHERE SUBSTRING(DisplayAtPOS, " & drow("ModifierID") & ", 1) = '1' and " _
                                      & "subGroupID in(SELECT Sg.SubGroupID FROM " _
                                      & "SubGroup AS SG INNER JOIN RestModifier RM ON SG.GroupID = RM.GroupID WHERE RM.ModifierID= " & drow("ModifierID") _
                                      & "AND SubString(SG.DisplayAtPOS, " & drow("ModifierID") & ", 1) = '1')" _
                                      & "ORDER BY ProductDescription ", FR5Conn)

                ' The counter restarts for each modifier, so the progress cell shows the count
                ' within the current modifier: 1, 2, 3 for three products, then 1 again.
                I = 1
                For Each drow2 In ds(0).Tables(0).Rows

                    FR6Conn.Close()
                    FR5Conn.Close()
                    If ReturnFieldNameFromFR5(drow2("ProductId"), "ProductMaster", "ProductId").Rows.Count > 0 Then
                        MatchProductName = ReturnFieldNameFromFR5(drow2("ProductId"), "ProductMaster", "ProductId").Rows(0).Item("ProductDescription").ToString
                        ProductId = ReturnFieldIdFromFR6(MatchProductName, "ProductMaster", "ProductName", "ProductID")
                    End If

                    ' The product's printer is mapped by name to an OPOSMaster ID. A missing
                    ' printer, or a lookup result of -1, falls back to ID 1.
                    If ReturnFieldNameFromFR5(drow2("PrinterID"), "sysPrinterMaster", "PrinterID").Rows.Count > 0 Then
                        KotPrinterName = ReturnFieldNameFromFR5(drow2("PrinterID"), "sysPrinterMaster", "PrinterID").Rows(0).Item("PrinterName").ToString
                        NewKotID = ReturnFieldIdFromFR6(KotPrinterName, "OPOSMaster", "OPOSName", "OPOSID")
                        If NewKotID = -1 Then NewKotID = 1
                    Else
                        NewKotID = 1
                    End If

                    FR6Conn.Open()
                    FR5Conn.Open()

                    Try
                        ' InvariantCulture writes the sale price with a '.' decimal point, so 12,5
                        ' on a comma-decimal machine becomes 12.5 and does not split the VALUES
                        ' list.
                        clsDataAccess.InsTableData("insert into RestModifierChild(ModifierId,ProductId,Rate,KotPrinter) values(" & ModifierId & ",'" & ProductId & "'," & Convert.ToString(drow2("SalePrice"), Globalization.CultureInfo.InvariantCulture) & "," & NewKotID & ")")
                        ProcRow = 9
                        fgFR6m3(9, 1) = I
                        I += 1
                    Catch ex As Exception
                        ' A failed insert is logged and flagged, but the loop goes on with the
                        ' next product.
                        CreateLog("TransferRestModifierMaster --  " & ex.Message & " : No Product Found -" & ProductId)
                        intError = 1
                    End Try

                Next

                ds(0) = Nothing
            Next
            ds(1) = Nothing
            ' Any logged insert failure makes the function return False, even though the other
            ' rows were inserted.
            If intError = 0 Then blnError = True Else blnError = False
        Catch ex As Exception
            CreateLog("TransferRestModifierMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError
    End Function

#End Region


#Region "Menu Master"

    ''' <summary>
    ''' Builds RestMenuMaster and RestMenuChild the same way as the modifier transfer, and also maps
    ''' each product's modifier and two forced questions.
    ''' </summary>
    Private Function TransferRestMenuMaster() As Boolean

        Try

            FR5Conn.Close()
            FR5Conn.Open()
            FR6Conn.Close()
            FR6Conn.Open()

            ds(0) = Nothing
            gblImageId = 0
            ProcRow = 10
            ProcCount = 0
            If MigrationMode = Migration.No Then Return True

            Dim intError As Integer

            Dim drow As DataRow
            Dim drow2 As DataRow
            Dim MenuName, KotPrinterName As String
            Dim MenuID, ProductId, ModifierId, ForcedQuestionId1, ForcedQuestionId2, NewKotID As String
            Dim MatchForcedQuestionName1, MatchForcedQuestionName2 As String
            Dim MatchModifierName, MatchProductName As String
            intError = 0

            ds(0) = clsDataAccess.ExecuteDataSet("SELECT MenuName,MenuColorId,MenuItemColorId FROM RestMenu where MenuName not in('[NONE]','[None]')", FR5Conn)

            I = 1
            For Each drow In ds(0).Tables(0).Rows
                ' Unlike modifiers, menus carry their colour IDs over unchanged from MenuColorId
                ' and MenuItemColorId.
                clsDataAccess.InsTableData("insert into RestMenuMaster(MenuName,MenuColor,MenuItemColor) values('" & drow(0).ToString.Replace("'", "''") & "'," & drow(1) & "," & drow(2) & ")")
                I += 1
            Next
            ds(0) = Nothing


            MenuID = 1
            MenuName = ""
            ProductId = 1
            MatchProductName = ""
            ModifierId = 1
            MatchModifierName = ""
            ForcedQuestionId1 = 1
            MatchForcedQuestionName1 = ""
            ForcedQuestionId2 = 1
            MatchForcedQuestionName2 = ""
            KotPrinterName = ""
            NewKotID = 1
            I = 1
            ds(1) = clsDataAccess.ExecuteDataSet("Select * from RestMenu", FR5Conn)
            For Each drow In ds(1).Tables(0).Rows

                FR6Conn.Close()
                FR5Conn.Close()
                If ReturnFieldNameFromFR5(drow("MenuId"), "RestMenu", "MenuId").Rows.Count > 0 Then
                    MenuName = ReturnFieldNameFromFR5(drow("MenuID"), "RestMenu", "MenuId").Rows(0).Item("MenuName").ToString
                    MenuID = ReturnFieldIdFromFR6(MenuName, "RestMenuMaster", "MenuName", "MenuID")
                End If
                FR6Conn.Open()
                FR5Conn.Open()

                ' The same DisplayAtPOS position test as for modifiers is applied, keyed on the
                ' menu ID. This query also fetches the product's modifier, forced questions and
                ' ask flags.
                ds(0) = clsDataAccess.ExecuteDataSet("Select ProductID, SalePrice,PrinterID, ModifierID, ForcedQuestion1ID, ForcedQuestion2ID,AskPrice,AskQuantity FROM ProductMaster WHERE SUBSTRING(DisplayAtPOS, " & drow("MenuID") & ", 1) = '1' and " _
                                      & "subGroupID in(SELECT Sg.SubGroupID FROM " _
                                      & "SubGroup AS SG INNER JOIN RestMenu RM ON SG.GroupID = RM.GroupID WHERE RM.MenuID =  " & drow("MenuID") _
                                      & "AND SubString(SG.DisplayAtPOS, " & drow("MenuID") & ", 1) = '1')" _
                                      & "ORDER BY ProductDescription ", FR5Conn)
                For Each drow2 In ds(0).Tables(0).Rows

                    FR6Conn.Close()
                    FR5Conn.Close()
                    If ReturnFieldNameFromFR5(drow2("PrinterID"), "sysPrinterMaster", "PrinterID").Rows.Count > 0 Then
                        KotPrinterName = ReturnFieldNameFromFR5(drow2("PrinterID"), "sysPrinterMaster", "PrinterID").Rows(0).Item("PrinterName").ToString
                        NewKotID = ReturnFieldIdFromFR6(KotPrinterName, "OPOSMaster", "OPOSName", "OPOSID")
                        If NewKotID = -1 Then NewKotID = 1
                    Else
                        NewKotID = 1
                    End If

                    If ReturnFieldNameFromFR5(drow2("ProductId"), "ProductMaster", "ProductId").Rows.Count > 0 Then
                        MatchProductName = ReturnFieldNameFromFR5(drow2("ProductId"), "ProductMaster", "ProductId").Rows(0).Item("ProductDescription").ToString
                        ProductId = ReturnFieldIdFromFR6(MatchProductName, "ProductMaster", "ProductName", "ProductID")
                    End If

                    ' A product with no modifier or forced question in the old database gets 0, the
                    ' value RestMenuChild holds for none.
                    ModifierId = 0
                    ' The modifier is found by name in RestModifierMaster, so only modifiers
                    ' already inserted there can be matched. Any other modifier stays 0.
                    If ReturnFieldNameFromFR5(drow2("ModifierId"), "RestModifier", "ModifierId").Rows.Count > 0 Then
                        MatchModifierName = ReturnFieldNameFromFR5(drow2("ModifierId"), "RestModifier", "ModifierId").Rows(0).Item("ModifierName").ToString
                        ModifierId = ReturnFieldIdFromFR6(MatchModifierName, "RestModifierMaster", "ModifierName", "ModifierID")
                    End If

                    ForcedQuestionId1 = 0
                    ' Forced questions are matched by ForcedQuestionName in ForcedQuestionMaster,
                    ' which this file does not fill. An unmatched question stays 0.
                    If ReturnFieldNameFromFR5(drow2("ForcedQuestion1ID"), "RestForcedQuestionMaster", "ForcedQuestionID").Rows.Count > 0 Then
                        MatchForcedQuestionName1 = ReturnFieldNameFromFR5(drow2("ForcedQuestion1ID"), "RestForcedQuestionMaster", "ForcedQuestionID").Rows(0).Item("ForcedQuestionName").ToString
                        ForcedQuestionId1 = ReturnFieldIdFromFR6(MatchForcedQuestionName1, "ForcedQuestionMaster", "ForcedQuestionName", "ForcedQuestionID")
                    End If

                    ForcedQuestionId2 = 0
                    If ReturnFieldNameFromFR5(drow2("ForcedQuestion2ID"), "RestForcedQuestionMaster", "ForcedQuestionID").Rows.Count > 0 Then
                        MatchForcedQuestionName2 = ReturnFieldNameFromFR5(drow2("ForcedQuestion2ID"), "RestForcedQuestionMaster", "ForcedQuestionID").Rows(0).Item("ForcedQuestionName").ToString
                        ForcedQuestionId2 = ReturnFieldIdFromFR6(MatchForcedQuestionName2, "ForcedQuestionMaster", "ForcedQuestionName", "ForcedQuestionID")
                    End If

                    FR6Conn.Open()
                    FR5Conn.Open()

                    Try
                        ' AskPrice and AskQuantity are copied as they are into AskPrice and
                        ' AskQty, and MaxQty is always written as 0.
                        clsDataAccess.InsTableData("insert into RestMenuChild(MenuId,ProductId,Rate,KotPrinter,ForcedQuestionId1,ForcedQuestionId2,ModifierID,AskPrice,AskQty,MaxQty) values(" & MenuID & ",'" & ProductId & "'," & Convert.ToString(drow2("SalePrice"), Globalization.CultureInfo.InvariantCulture) & "," & NewKotID & "," & ForcedQuestionId1 & "," & ForcedQuestionId2 & "," & ModifierId & "," & drow2("AskPrice") & "," & drow2("AskQuantity") & ",0)")
                        ProcRow = 10
                        fgFR6m3(10, 1) = I
                        I += 1
                    Catch ex As Exception
                        CreateLog("TransferRestMenuMaster --  " & ex.Message & " : No Product Found -" & ProductId)
                        intError = 1
                    End Try

                Next
                ' Releases the product rows of this menu before the next menu's query refills
                ' ds(0).
                ds(0) = Nothing


            Next
            ds(0) = Nothing

            If intError = 0 Then blnError = True Else blnError = False

        Catch ex As Exception
            CreateLog("TransferRestMenuMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError

    End Function

#End Region


#Region "Product Recipe"

    ''' <summary>
    ''' Copies product recipes into ProductRecipeMaster, mapping both the product and its ingredient
    ''' product to new IDs by product description.
    ''' </summary>
    Private Function TransferProductRecipeMaster() As Boolean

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

            Dim intError As Integer
            Dim drow As DataRow
            Dim RecipeProductName, MatchProductName, NewRecipeProductId, NewProductId As String
            ProcRow = 11
            ProcCount = 0
            intError = 0
            ' Duplicate rows collapse per product, ingredient and rate type, keeping the largest
            ' Qty. Rows with the same product and ingredient but two rate types stay separate and
            ' give two inserts, because RateTypeID is not written.
            ds(0) = clsDataAccess.ExecuteDataSet("select ProductID, RecipeProductID, max(Qty) as Qty, RateTypeID  from productRecipe group by ProductID, RecipeProductID, RateTypeID", FR5Conn)

            I = 1


            For Each drow In ds(0).Tables(0).Rows

                FR6Conn.Close()
                FR5Conn.Close()

                ' A product not found in the old product table leaves its ID empty instead of
                ' keeping the previous row's.
                NewProductId = ""
                If ReturnFieldNameFromFR5(drow("ProductId"), "ProductMaster", "ProductId").Rows.Count > 0 Then
                    MatchProductName = ReturnFieldNameFromFR5(drow("ProductId"), "ProductMaster", "ProductId").Rows(0).Item("ProductDescription").ToString
                    NewProductId = ReturnFieldIdFromFR6(MatchProductName, "ProductMaster", "ProductName", "ProductID")
                End If

                NewRecipeProductId = ""
                If ReturnFieldNameFromFR5(drow("RecipeProductID"), "ProductMaster", "ProductId").Rows.Count > 0 Then
                    RecipeProductName = ReturnFieldNameFromFR5(drow("RecipeProductID"), "ProductMaster", "ProductId").Rows(0).Item("ProductDescription").ToString
                    NewRecipeProductId = ReturnFieldIdFromFR6(RecipeProductName, "ProductMaster", "ProductName", "ProductID")
                End If

                ' Only FR6Conn is reopened here. FR5Conn stays closed for the rest of the loop,
                ' since the recipe rows were all fetched before it.
                FR6Conn.Close()

                FR6Conn.Open()
                Try
                    ' Each recipe row is written with the old Qty as RecipeQuantity and a Quantity
                    ' of 1. An unmatched product or ingredient is written as an empty quoted ID.
                    clsDataAccess.InsTableData("insert into ProductRecipeMaster(ProductID, RecipeQuantity, RecipeProductID, Quantity) values('" & NewProductId & "'," & Convert.ToString(drow("Qty"), Globalization.CultureInfo.InvariantCulture) & ",'" & NewRecipeProductId & "',1)")

                    ProcRow = 11
                    fgFR6m3(11, 1) = I
                    I += 1
                Catch ex As Exception
                    CreateLog("TransferProductRecipeMaster --  " & ex.Message & " : No Product Found -" & NewProductId)
                    intError = 1
                End Try
            Next
            ' The result follows the same rule as the other transfers: True only if no insert
            ' failed.
            If intError = 0 Then blnError = True Else blnError = False

        Catch ex As Exception
            CreateLog("TransferProductRecipeMaster -- " & ex.Message)
            blnError = False
        End Try

        Return blnError

    End Function

#End Region


End Class

Imports System.Threading

''' <summary>
''' The Data Transfer form (frmMain): Transfer empties FR6BlankDB's master tables and copies the
''' master data of FR5Data into it; Close closes it. Every run clears the target first, so the
''' tests do not depend on each other's order.
''' </summary>
Public Class FrmMainTests

    Private Const Target As String = "FR6BlankDB"

    Private Function Count(ByVal sql As String) As Integer
        Return CInt(Db.Scalar(Target, "SELECT COUNT(*) FROM " & sql))
    End Function

    ''' <summary>Presses Transfer; its message boxes are then answered as they come.</summary>
    Private Sub Transfer(ByVal program As Ui)
        Dim button As Button = program.Find(Of Button)("cmdTransfer")
        program.MainForm.BeginInvoke(New Action(AddressOf button.PerformClick))
    End Sub

    <Fact>
    Public Sub TransferCopiesTheMasterDataAndCloseEnds()
        Using program As New Ui("/frmMain")
            Transfer(program)
            Assert.StartsWith("Delete process complete", program.Answer("OK"))
            Assert.StartsWith("Data Transfer complete", program.Answer("OK"))
            For Each box In {"TextBox1", "TextBox2", "TextBox3"}
                Dim name As String = box
                Assert.NotEqual("", program.Run(Function() program.Find(Of TextBox)(name).Text))
            Next

            ' Transfer clears the rows of an earlier run first, so each name is there once.
            Assert.Equal(2, Count("RateTypeMaster"))
            Assert.Equal(1, Count("statemaster s JOIN countrymaster c ON s.CountryID=c.CountryID WHERE s.StateName='North State' AND c.CountryName='Northland'"))
            Assert.Equal(1, Count("productmaster WHERE productid='P003' AND productname='White Shirt'"))
            ' Products keep matrix, tax and unit; a null print name or barcode and an account's
            ' missing group, like a sixth forced-question child, do not stop the transfer.
            Assert.Equal(1, Count("productmaster p JOIN matrixmaster m ON p.MatrixID=m.MatrixID JOIN taxmaster t ON p.TaxIDSale=t.TaxID WHERE p.productid='P003' AND m.MatrixName='Size-Colour' AND t.TaxName='VAT 12.5% Incl'"))
            Assert.Equal(1, Count("productmaster p JOIN unitmaster u ON p.UnitID=u.UnitID WHERE p.productid='P004' AND u.UnitName='Kg' AND p.printname='' AND p.upcean IS NULL"))
            Assert.Equal(1, Count("accountmaster WHERE accountname='Gamma Traders' AND groupid=1"))
            Assert.Equal(1, Count("ForcedQuestionMaster WHERE ForcedQuestionName='Gift Wrap?'"))
            Assert.Equal(2, Count("TaxChild"))
            Assert.Equal(3, Count("ProductChildMaster"))
            Dim child As DataRow = Db.Query(Target, "SELECT p.ProductID, m.MatrixName, a.AccountName, p.SellingPrice, p.MRP, p.Discount FROM ProductChildMaster p " &
                                           "JOIN MatrixMaster m ON p.MatrixID=m.MatrixID JOIN AccountMaster a ON p.AccountID=a.AccountID WHERE p.ProductChildID='P003001'").Rows(0)
            Assert.Equal({"P003", "Size-Colour", "Beta Wholesale"}, {child("ProductID"), child("MatrixName"), child("AccountName")})
            Assert.Equal({300D, 350D, 5D}, {CDec(child("SellingPrice")), CDec(child("MRP")), CDec(child("Discount"))})
            ' The fixed rows stay, and the sample's own 'Administrator' and 'Admin' are not added again.
            Assert.Equal(1, Count("AccountMaster WHERE AccountID=1 AND AccountName='Cash' AND IsFixed=1"))
            Assert.Equal(1, Count("DesignationMaster WHERE DesignationName='Administrator'"))
            Assert.Equal(1, Count("usermaster WHERE username='Admin'"))
            Assert.Equal(3, Count("usermaster"))

            program.Click("cmdClose")
            Assert.True(SpinWait.SpinUntil(Function() program.Ended, 10000), "the form did not close")
        End Using
    End Sub

    <Fact>
    Public Sub ASourceWithoutATableEndsWithTheErrorAndKeepsTheRowsWritten()
        ' Users are read last; the sample's table is kept aside and put back afterwards.
        Db.Query("FR5Data", "SELECT * INTO UserMasterKept FROM UserMaster; DROP TABLE UserMaster")
        Try
            Using program As New Ui("/frmMain")
                Transfer(program)
                program.Answer("OK")
                Assert.Contains("UserMaster", program.Answer("OK"))
                Assert.True(program.WaitFor(Function() program.Find(Of TextBox)("TextBox3").Text <> ""))
                ' A second press after the error opens both connections again.
                Transfer(program)
                Assert.StartsWith("Delete process complete", program.Answer("OK"))
                Assert.Contains("UserMaster", program.Answer("OK"))
            End Using
        Finally
            Db.Query("FR5Data", "SELECT * INTO UserMaster FROM UserMasterKept; DROP TABLE UserMasterKept")
        End Try
        Assert.Equal(3, Count("ProductChildMaster"))
        Assert.Equal(1, Count("usermaster"))
    End Sub

End Class

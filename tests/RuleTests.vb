Imports POSMySQL
Imports POSMySQL.POSControl
Imports ClsWebInventory
Imports pRoMiSeLanguage

'The rules under the jobs, called on the classes that the page calls, against the sample rows.
Public Class RuleTests
    Private ReadOnly cnn As MySql.Data.MySqlClient.MySqlConnection = PageClient.OpenConnection()
    Private ReadOnly inventory As New POSInventoryPOROModule.POSInventoryPOROModule(New CDBUtil, cnn, 2, 1, 2)
    Private resultText As String = ""

    <Fact>
    Public Sub StatusListsFollowTheSearchAction()
        ' With no action the statuses are -1, 1, 2 and 99, and the CreateNewPO action swaps this
        ' for -1, 2 and 3; the PORO list joins both sets.
        Assert.Equal({-1, 1, 2, 99}, Documents.Status(2).Select(Function(s) s.Value))
        Assert.Equal({-1, 2, 3}, Documents.Status(2, Documents.ActionForm.CreateNewPO).Select(Function(s) s.Value))
        Assert.Equal({-1, 1, 2, 3, 4, 99}, Documents.StatusForPORO(2).Select(Function(s) s.Value))
        ' The first argument picks the language: 1 gives the Thai text and 2 the English one,
        ' checked here on the final entry.
        Assert.Equal({"ยกเลิก", "Cancelled"}, {Documents.Status(1).Last().Text, Documents.Status(2).Last().Text})
    End Sub

    <Fact>
    Public Sub LoadDocumentDetailReadsTheHeaderOrSaysWhyNot()
        Dim data As New Document_Data
        ' Document 4 of shop 1 loads into data, and the call returns True.
        Assert.True(inventory.LoadDocumentDetail(4, 1, False, data.DocumentID, data.DocumentShopID, data, resultText))
        Assert.Equal({4, 1, 1, 2, 3}, {data.DocumentID, data.DocumentShopID, data.DocumentTypeID, data.DocumentStatus, data.VendorID})
        Assert.Equal("PO-003", data.DocumentNumber)
        ' The same document asked for under shop 2 returns False, and the reason is left in
        ' resultText.
        Assert.False(inventory.LoadDocumentDetail(4, 2, False, data.DocumentID, data.DocumentShopID, data, resultText))
        Assert.Contains("not found", resultText)
    End Sub

    <Fact>
    Public Sub InventoriesFollowTheStaffRoleAndTheDocumentType()
        Dim list As New List(Of ListInventory_Data)
        inventory.ListInventoryName(2, 1, list, resultText)
        Assert.Equal({1, 2}, list.Select(Function(i) i.InventoryID))
        ' Changing only the second argument from 1 to 39 narrows the result to inventory 1.
        inventory.ListInventoryName(2, 39, list, resultText)
        Assert.Equal({1}, list.Select(Function(i) i.InventoryID))
        Assert.Equal({3}, Shops.GetInventoryView(New CDBUtil, cnn, 1, 3).Select(Function(s) s.ProductLevelID))
    End Sub

    <Fact>
    Public Sub VendorsFollowTheGroupAndTheShop()
        Dim list As New List(Of ListVendorDetail_Data)
        ' -1 lists vendors across all groups, and the names are expected in alphabetical order.
        inventory.Vendor_ListVendor(-1, 1, list, resultText)
        Assert.Equal({"Alpha Foods", "Beta Foods", "Delta Tools", "Gamma Tools"}, list.Select(Function(v) v.VendorName))
        inventory.Vendor_ListVendor(1, 1, list, resultText)
        Assert.Equal({1, 2}, list.Select(Function(v) v.VendorID))
        ' Group 2 with shop 2 leaves only vendor 3, so the shop also filters.
        inventory.Vendor_ListVendor(2, 2, list, resultText)
        Assert.Equal({3}, list.Select(Function(v) v.VendorID))
    End Sub

    <Fact>
    Public Sub DateListsFollowTheLanguage()
        Dim years As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(1, 1, 2)
        ' The values run from last year to two years ahead.
        Assert.Equal({Today.Year - 1, Today.Year, Today.Year + 1, Today.Year + 2}, years.Select(Function(y) y.Value))
        ' Language 1 shows Buddhist Era years: the first value, Y-1, appears as (Y-1)+543, which
        ' equals Y+542.
        Assert.Equal(CStr(Today.Year + 542), years(0).Text)
        Assert.Equal({"มกราคม", "December"}, {Shops.DropDownListDate.Month(1)(0).Text, Shops.DropDownListDate.Month(2)(11).Text})
        ' The day list is 1 to 31 without regard to month.
        Assert.Equal(Enumerable.Range(1, 31), Shops.DropDownListDate.Day(2).Select(Function(d) d.Value))
    End Sub

    <Fact>
    Public Sub LanguageTextsComeInTheirOrderOrFallBackToTheDefault()
        Dim file As String = Path.Combine(AppContext.BaseDirectory, "Language02.xml")
        Dim texts As List(Of Language_Data) = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10008, 1, -1, 2, file)
        Assert.Equal({"Back", "Search"}, texts.Select(Function(t) t.Lang))
        Assert.Equal("เลขที่ใบสั่งซื้อ", pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10008, 3, 1, 1, file).Single().Lang)
        ' Looking up 1 finds "Search", while 2 matches no entry and returns the default passed in.
        Assert.Equal({"Search", "missing"}, {InventoryUtil.GetLangText(texts, 1, "missing"), InventoryUtil.GetLangText(texts, 2, "missing")})
    End Sub
End Class

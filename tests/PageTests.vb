'The page's jobs, driven over HTTP against the sample rows.
Public Class PageTests
    ''' <summary>
    ''' Purchase orders (type 1) of inventory 1 for role 2 in English, with PurchaseDocument_New as
    ''' the requesting form.
    ''' </summary>
    Private Const PurchaseOrders As String = "documentTypeID=1&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=PurchaseDocument_New"

    Private Shared Function Search(ByVal page As PageClient, ByVal ParamArray fields() As String) As String()
        ' Adds the search button as event target to the given field pairs. Other fields keep what
        ' the page last showed, so filters add up over calls.
        page.Post({"__EVENTTARGET", "btnSearchDocument"}.Concat(fields).ToArray())
        Return page.Documents()
    End Function

    Private Shared Function StartDate(ByVal day As Date) As String()
        ' Sets only the start date combos; the end date stays as shown.
        Return {"RdoDocs_DdlDay", day.Day, "RdoDocs_DdlMonth", day.Month, "RdoDocs_DdlYear", day.Year}
    End Function

    ''' <summary>
    ''' On first open, the start date defaults to the first of last month and the end date to today.
    ''' </summary>
    <Fact>
    Public Sub OpenShowsEnglishFormAndDocumentsFromFirstOfLastMonthToToday()
        Dim page As New PageClient
        Dim html As String = page.Open(PurchaseOrders)
        Assert.Contains(">Search Document</span>", html)
        Assert.Contains(">Search</button>", html)
        Assert.Equal({"1", "2"}, page.Options("ddlInv"))
        Assert.Equal({"-1", "1", "2", "3", "4", "99"}, page.Options("ddlDocumentStatus"))
        Assert.Equal({"-1", "1", "2"}, page.Options("ddlVendorGroup"))
        ' One option is All, so four vendors are listed.
        Assert.Equal(4, page.Options("ddlVendor").Length - 1)
        Dim first As Date = Today.AddMonths(-1)
        Assert.Equal({"1", CStr(first.Month), CStr(first.Year)}, {page.Selected("RdoDocs_DdlDay"), page.Selected("RdoDocs_DdlMonth"), page.Selected("RdoDocs_DdlYear")})
        Assert.Equal({CStr(Today.Day), CStr(Today.Month), CStr(Today.Year)}, {page.Selected("RdoDoce_DdlDay"), page.Selected("RdoDoce_DdlMonth"), page.Selected("RdoDoce_DdlYear")})
        Dim rows As String()() = page.Rows()
        Assert.Equal({"PO-001", "PO-002"}, page.Documents())
        ' The cells are row number, document number, date as dd-MM-yyyy, status, vendor, note and
        ' action. The format's "01" is literal, so the day shows as 01.
        Assert.Equal({"1", "PO-001", first.ToString("01-MM-yyyy"), "Working", "Alpha Foods", "first day", "-"}, rows(0))
    End Sub

    <Fact>
    Public Sub OpenInThaiShowsThaiTextsAndBuddhistEraYears()
        Dim page As New PageClient
        Dim html As String = page.Open("documentTypeID=1&InvenID=1&StaffRoleID=2&LangID=1")
        Assert.Contains(">ค้นหาเอกสาร</span>", html)
        Assert.Contains(">มกราคม</option>", html)
        ' The option whose value is the current year shows that year plus 543 in Thai.
        Assert.Equal(CStr(Today.Year + 543), Regex.Match(html, "<option selected=""selected"" value=""" & Today.Year & """>(\d+)<").Groups(1).Value)
        Assert.Equal("กำลังดำเนินการ", page.Rows()(0)(3))
    End Sub

    <Fact>
    Public Sub SearchButtonListsOnlyTheDocumentsThatMatchEveryFilter()
        Dim page As New PageClient
        page.Open(PurchaseOrders)
        ' A start three days back with all statuses gives five documents, in the order the page
        ' lists them.
        Assert.Equal({"PO-006", "PO-007", "PO-008", "PO-003", "PO-002"}, Search(page, StartDate(Today.AddDays(-3)).Concat({"ddlDocumentStatus", "-1"}).ToArray()))
        Assert.Equal("Partly done", page.Rows()(0)(3))
        ' Start date and status stay from the previous search, so only vendor 2 is added here.
        Assert.Equal({"PO-002"}, Search(page, "ddlVendor", "2"))
        Dim yesterday As Date = Today.AddDays(-1)
        ' Moving the end date to yesterday and clearing the vendor drops PO-002.
        Assert.Equal({"PO-006", "PO-007", "PO-008", "PO-003"}, Search(page, "ddlVendor", "-1", "RdoDoce_DdlDay", yesterday.Day, "RdoDoce_DdlMonth", yesterday.Month, "RdoDoce_DdlYear", yesterday.Year))
        Assert.Equal({"PO-003"}, Search(page, "ddlDocumentStatus", "2"))
        ' Vendor group 1 has none of the remaining documents.
        Assert.Empty(Search(page, "ddlVendorGroup", "1"))
        ' Group and status are reset before switching to inventory 2.
        Assert.Equal({"PO-004"}, Search(page, "ddlVendorGroup", "-1", "ddlDocumentStatus", "1", "ddlInv", "2"))
    End Sub

    ''' <summary>
    ''' Each case gives the query, the one document found, a text expected in the third or fifth
    ''' cell, and the row's cell count, which differs by document type.
    ''' </summary>
    <Theory>
    <InlineData("documentTypeID=2&ROPOAction=2", "RO-001", "PO-003", 7)>
    <InlineData("documentTypeID=39", "DR-001", "Beta Foods", 6)>
    <InlineData("documentTypeID=57", "NV-001", "no vendor", 5)>
    <InlineData("documentTypeID=11", "AR-001", "", 6)>
    Public Sub SearchButtonListsEachTypeWithItsColumns(ByVal query As String, ByVal document As String, ByVal thirdOrFifthCell As String, ByVal cells As Integer)
        Dim page As New PageClient
        page.Open(query & "&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=Receipt")
        Assert.Equal({document}, Search(page, "ddlDocumentStatus", "-1"))
        Dim row As String() = page.Rows()(0)
        Assert.Equal(cells, row.Length)
        Assert.Contains(thirdOrFifthCell, {row(2), row(4)})
    End Sub

    ''' <summary>
    ''' ROPOAction asks for source documents to make a new one, so only All, Approved and Partly
    ''' done are offered. The first link opens that form with Action=4 and the first document's ID.
    ''' </summary>
    <Theory>
    <InlineData("ROPOAction=1&documentTypeID=2", "Search purchase orders to make a goods receipt", "PO-006,PO-003", "7")>
    <InlineData("ROPOAction=3&documentTypeID=1", "Search purchase requests to make a purchase order", "PR-001,PR-002", "14")>
    Public Sub SearchForCreatingListsApprovedAndPartlyCarriedOnDocuments(ByVal query As String, ByVal title As String, ByVal documents As String, ByVal firstID As String)
        Dim page As New PageClient
        page.Open(query & "&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=NewDocument")
        Assert.Contains(">" & title & "</span>", page.Html)
        Assert.Equal({"-1", "2", "3"}, page.Options("ddlDocumentStatus"))
        Assert.Equal(documents.Split(","c), Search(page, "ddlDocumentStatus", "-1"))
        Assert.StartsWith("NewDocument.aspx?Action=4&", page.Links()(0))
        Assert.Contains("&DocumentID=" & firstID & "&DocumentShopID=1&", page.Links()(0))
    End Sub

    <Theory>
    <InlineData("RdoDocs_DdlDay", "RdoDocs_DdlMonth")>
    <InlineData("RdoDoce_DdlDay", "RdoDoce_DdlMonth")>
    Public Sub DateThatDoesNotExistGivesTheAlertInsteadOfASearch(ByVal dayCombo As String, ByVal monthCombo As String)
        Dim page As New PageClient
        page.Open(PurchaseOrders)
        ' Day 31 of February does not exist, so the table still holds the results of the first
        ' open and an alert script is emitted.
        Assert.Equal({"PO-001", "PO-002"}, Search(page, "ddlDocumentStatus", "-1", dayCombo, "31", monthCombo, "2"))
        Assert.Contains("alert('!", page.Html)
    End Sub

    <Fact>
    Public Sub DocumentLinksAndSaveAsOpenTheDocumentInTheOpener()
        Dim page As New PageClient
        ' DocumentID 9 from the query comes back as OldDocumentID in each link.
        page.Open(PurchaseOrders & "&DocumentID=9&DocumentShopID=1")
        Search(page, StartDate(Today.AddDays(-2)).Concat({"ddlDocumentStatus", "-1"}).ToArray())
        Dim common As String = "&LangID=2&StaffID=2&StaffRoleID=2&ROPOAction=0&InvenID=1&DocumentID=4&DocumentShopID=1&OldDocumentID=9&OldDocumentShopID=1&DocumentStatus=2"
        ' The first two links both open document 4 with status 2, one with Action=2 and one with
        ' Action=6.
        Assert.Equal({"PurchaseDocument_New.aspx?Action=2" & common, "PurchaseDocument_New.aspx?Action=6" & common}, page.Links().Take(2))
        ' The seventh cell reads Save As on the first row only.
        Assert.Equal({"Save As", "-"}, page.Rows().Select(Function(r) r(6)))
        ' A requestFormID starting with two slashes produces links that start with the host name
        ' and no slashes.
        page.Open("documentTypeID=1&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=%2F%2Fexample.com%2FForm")
        Assert.StartsWith("example.com/Form.aspx?Action=2&", page.Links()(0))
    End Sub

    <Fact>
    Public Sub ChoosingAVendorGroupReloadsItsVendorsAndSearchesAgain()
        Dim page As New PageClient
        page.Open(PurchaseOrders)
        ' Choosing group 2 posts back from ddlVendorGroup itself. It reloads ddlVendor to All plus
        ' vendor 3 and searches again with status All.
        page.Post("__EVENTTARGET", "ddlVendorGroup", "ddlVendorGroup", "2", "ddlDocumentStatus", "-1")
        Assert.Equal({"-1", "3"}, page.Options("ddlVendor"))
        Assert.Equal({"PO-003"}, page.Documents())
        page.Post("__EVENTTARGET", "ddlVendorGroup", "ddlVendorGroup", "-1")
        ' Group -1 brings back All plus the four vendors.
        Assert.Equal(5, page.Options("ddlVendor").Length)
    End Sub

    <Fact>
    Public Sub PageComboShowsTheNextFiftyDocuments()
        Dim page As New PageClient
        ' Document type 12 has 60 documents, and the page shows 50 at a time.
        page.Open("documentTypeID=12&InvenID=1&StaffRoleID=2&LangID=2")
        Assert.Contains("View  1-50 of 60", page.Html)
        Assert.Equal(50, page.Documents().Length)
        ' Page 2 holds the last ten: Range(51, 10) gives 51 to 60, shown as DM-051 to DM-060.
        page.Post("ddlDisplay", "2")
        Assert.Equal(Enumerable.Range(51, 10).Select(Function(n) "DM-0" & n), page.Documents())
    End Sub

    <Fact>
    Public Sub AddReduceModeSearchesTheChosenStockDocumentType()
        Dim page As New PageClient
        page.Open("IsFromAddReduceDoc=1&documentTypeID=12&InvenID=1&StaffRoleID=2&LangID=2")
        ' Add/reduce mode hides the vendor combo.
        Assert.Contains("id=""ddlVendor"" style=""display:none;""", page.Html)
        Assert.Equal({"2", "1"}, page.Options("ddlAddReduce"))
        Assert.Equal({"11", "12"}, page.Options("ddlAddReduceDocumentType"))
        ' The type from the query is preselected among 11 and 12.
        Assert.Equal("12", page.Selected("ddlAddReduceDocumentType"))
        page.Post("ddlDisplay", "2")
        Assert.Equal("DM-051", page.Documents()(0))
        ' Choosing 1 reloads the types to type 10 only, and its search finds AA-001.
        page.Post("__EVENTTARGET", "ddlAddReduce", "ddlAddReduce", "1")
        Assert.Equal({"10"}, page.Options("ddlAddReduceDocumentType"))
        Assert.Equal({"AA-001"}, Search(page))
    End Sub

    <Fact>
    Public Sub BackGoesToTheRequestingFormWithTheDocumentItWasGiven()
        Dim page As New PageClient
        page.Open(PurchaseOrders & "&DocumentID=4&DocumentShopID=1")
        ' Back redirects to the requesting form with Action=1 and the page's query values,
        ' including the given document.
        page.Post("__EVENTTARGET", "btnBack")
        Assert.EndsWith("PurchaseDocument_New.aspx?Action=1&LangID=2&StaffID=2&StaffRoleID=2&ROPOAction=0&InvenID=1&DocumentID=4&DocumentShopID=1", page.Location)
        ' Both the requesting form and DocumentID here carry encoded characters.
        page.Open("documentTypeID=1&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=http%3A%2F%2Fexample.com%2FForm&DocumentID=4%26Action%3D9")
        page.Post("__EVENTTARGET", "btnBack")
        ' The scheme's colon stays encoded and becomes a path segment. The encoded & and = in
        ' DocumentID also stay encoded, so Action keeps the single value 1.
        Assert.StartsWith("/http%3A/example.com/Form.aspx?Action=1&", page.Location)
        Assert.EndsWith("&DocumentID=4%26Action%3d9&DocumentShopID=", page.Location)
    End Sub

    <Fact>
    Public Sub FiltersAreChosenAgainWhenThePageOpensNextInTheSession()
        Dim page As New PageClient
        page.Open(PurchaseOrders)
        ' Inventory, status, start day and vendor group are chosen and searched.
        Search(page, "ddlInv", "2", "ddlDocumentStatus", "2", "RdoDocs_DdlDay", "5", "ddlVendorGroup", "2")
        ' Opening again with a plain GET in the same session shows those filters selected again.
        page.Open(PurchaseOrders)
        Assert.Equal({"2", "2", "5", "2"}, {"ddlInv", "ddlDocumentStatus", "RdoDocs_DdlDay", "ddlVendorGroup"}.Select(Function(c) page.Selected(c)))
    End Sub
End Class

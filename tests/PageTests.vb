'The page's jobs, driven over HTTP against the sample rows.
Public Class PageTests
    Private Const PurchaseOrders As String = "documentTypeID=1&InvenID=1&StaffRoleID=2&LangID=2&requestFormID=PurchaseDocument_New"

    <Fact>
    Public Sub OpenShowsEnglishFormAndDocumentsFromFirstOfLastMonthToToday()
        Dim page As New PageClient
        Dim html As String = page.Open(PurchaseOrders)
        Assert.Contains(">Search Document</span>", html)
        Assert.Contains(">Search</button>", html)
        Assert.Equal({"1", "2"}, page.Options("ddlInv"))
        Assert.Equal({"-1", "1", "2", "3", "4", "99"}, page.Options("ddlDocumentStatus"))
        Assert.Equal({"-1", "1", "2"}, page.Options("ddlVendorGroup"))
        Assert.Equal(4, page.Options("ddlVendor").Length - 1)
        Dim first As Date = Today.AddMonths(-1)
        Assert.Equal({"1", CStr(first.Month), CStr(first.Year)}, {page.Selected("RdoDocs_DdlDay"), page.Selected("RdoDocs_DdlMonth"), page.Selected("RdoDocs_DdlYear")})
        Assert.Equal({CStr(Today.Day), CStr(Today.Month), CStr(Today.Year)}, {page.Selected("RdoDoce_DdlDay"), page.Selected("RdoDoce_DdlMonth"), page.Selected("RdoDoce_DdlYear")})
        Dim rows As String()() = page.Rows()
        Assert.Equal({"PO-001", "PO-002"}, page.Documents())
        Assert.Equal({"1", "PO-001", first.ToString("01-MM-yyyy"), "Working", "Alpha Foods", "first day", "-"}, rows(0))
    End Sub
End Class

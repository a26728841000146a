Imports System.Web
Imports System.Web.UI.WebControls

Imports MySql.Data.MySqlClient
Imports POSMySQL
Imports POSMySQL.POSControl
Imports System.Configuration
Imports POSInventoryPOROModule
Imports ClsWebInventory

Imports pRoMiSeLanguage

Partial Class Inventory_SearchDocument
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared by every query on this page: Page_Load replaces objCnn with the connection from
    ''' objDB.EstablishConnection, and Page_Unload closes it after each request.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Page_Load creates a new docData on each request. It is passed to the add-reduce type lists
    ''' and filled by LoadNewDocument, so nothing in it survives between requests.
    ''' </summary>
    Dim docData As Document_Data
    ''' <summary>
    ''' Page_Load builds objInv from staffID, InvId and langID once those are known. ShopInfo, the
    ''' vendor combos, the add-reduce combos and SearchDocument all call it, so none of them may run
    ''' earlier than that point.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim InvC As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Each ListLangInfo call replaces this list with one language section. Any index read from it
    ''' refers to the section loaded most recently, not to an earlier one.
    ''' </summary>
    Dim ListLangData As New List(Of Language_Data)

    ''' <summary>
    ''' Taken from Session("invId") when present, otherwise from the InvenID query value. It is
    ''' passed as the fallback vendor shop to SearchDocument and ShowVendor.
    ''' </summary>
    Dim InvId As Integer
    ''' <summary>
    ''' These three defaults of 2 stay in effect when the matching query value is absent. They also
    ''' flow into pms_url and so into every link the page builds.
    ''' </summary>
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    ''' <summary>
    ''' Read in Page_Init and passed as the year range to DropDownListDate.Year for both year
    ''' combos. The start-date and end-date year combos therefore always offer the same years.
    ''' </summary>
    Dim startYearInCombo As Integer
    Dim endYearInCombo As Integer
    ''' <summary>
    ''' True only when requestFormID equals "PurchaseDocument_New". It adds the Save As header and a
    ''' Save As cell to each row in ShowReport.
    ''' </summary>
    Dim bolDisplaySaveAs As Boolean
    Dim documentID As Integer
    Dim documentShopID As Integer
    ''' <summary>
    ''' A page path without ".aspx", taken raw from the query string. EncodedRequestFormID escapes
    ''' it before it is placed in a link or redirect.
    ''' </summary>
    Dim requestFormID As String
    ''' <summary>
    ''' Set from the query string only when the value is numeric, otherwise it stays 0. In
    ''' add-reduce mode the page handlers overwrite it with the selected add-reduce document type
    ''' before searching.
    ''' </summary>
    Dim documentTypeID As Integer
    ''' <summary>
    ''' Compared with ActionSearchForm values. 1 and 3 select their own status lists, link targets
    ''' and search routines, and any other value behaves as a normal search.
    ''' </summary>
    Dim ROPOAction As Integer

    'เงื่อนไขการปรับ add -reduce
    Dim isFromAddReduceDoc As Integer

#Region "ROPOAction"
    ''' <summary>
    ''' The number written into the Action query value of generated links. Rows in the create flows
    ''' use LoadForCreateDocument, other rows use LoadNewDocument, and the Back button uses
    ''' LoadOldDocument.
    ''' </summary>
    Public Enum ActionForm
        LoadOldDocument = 1
        LoadNewDocument = 2
        LoadNewUpdateDocument = 3
        LoadForCreateDocument = 4
    End Enum
    ''' <summary>
    ''' ROPOAction from the query string is matched against these values, in ShowDocumentStatus,
    ''' ShowStatusName, ShowReport and SearchDocument.
    ''' </summary>
    Public Enum ActionSearchForm
        SearchDocumentForCreateROPO = 1
        SearchDocumentNormal = 2
        SearchDocumentForCreatePOFromPR = 3
    End Enum
    Private Const ROPOACTION_ROPO_CREATENEWDOCUMENT As Integer = 1
    Private Const ROPOACTION_ROPO_SEARCHDOCUMENT As Integer = 2
    Private Const ROPOACTION_POFROMPR_CREATENEWDOCUMENT As Integer = 3

#End Region

    'pms_url
    Dim pms_url As String = ""

    'header
    Dim lh1 As String = ""
    ''' <summary>
    ''' lh1 through lh6 are filled by SetLanguage from header section 3 and become the column header
    ''' texts in ShowReport. They are plain fields, so they are reloaded on every request.
    ''' </summary>
    Dim lh2 As String = ""
    Dim lh3 As String = ""
    Dim lh4 As String = ""
    Dim lh5 As String = ""
    Dim lh6 As String = ""


    ''' <summary>
    ''' Runs before Page_Load, so both year bounds are ready when ShowYear and ShowDueYear fill the
    ''' combos. Each setting falls back to 5 when it is missing or not numeric.
    ''' </summary>
    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init

        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = ConfigurationManager.AppSettings("StartYearInCombo")
        Else
            startYearInCombo = 5
        End If

        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = ConfigurationManager.AppSettings("EndYearInCombo")
        Else
            endYearInCombo = 5
        End If

    End Sub

    ''' <summary>
    ''' Reads the caller's parameters on every request, builds objInv and loads the texts. On the
    ''' first request it fills all combos, restores earlier criteria from Session and runs an
    ''' initial search. On any postback whose form carries a numeric ddlDisplay, it runs the search
    ''' again with the current combo values, before event handlers such as
    ''' btnSearchDocument_ServerClick run.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Opened here on every request and closed in Page_Unload.
        objCnn = objDB.EstablishConnection

        If Request.QueryString("LangID") IsNot Nothing Then
            ' CInt is applied without a numeric check, so a non-numeric LangID, StaffID,
            ' StaffRoleID, ROPOAction or IsFromAddReduceDoc raises an exception here. Page_Load
            ' has no Try around these lines.
            langID = CInt(Request.QueryString("LangID"))
        End If

        If Request.QueryString("StaffID") IsNot Nothing Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If

        If Request.QueryString("StaffRoleID") IsNot Nothing Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If

        ' Nothing when the caller omits requestFormID. EncodedRequestFormID then returns an empty
        ' string.
        requestFormID = Request.QueryString("requestFormID")

        ' Only this parameter is guarded with IsNumeric; a bad value leaves documentTypeID at 0.
        If IsNumeric(Request.QueryString("documentTypeID")) Then
            documentTypeID = CInt(Request.QueryString("documentTypeID"))
        End If

        If Request.QueryString("ROPOAction") IsNot Nothing Then
            ROPOAction = CInt(Request.QueryString("ROPOAction"))
        End If

        ' Only the value 1 switches the page into add-reduce mode, which hides the vendor filters
        ' and shows the add-reduce combos instead.
        If Request.QueryString("IsFromAddReduceDoc") IsNot Nothing Then
            isFromAddReduceDoc = CInt(Request.QueryString("IsFromAddReduceDoc"))

        Else
            isFromAddReduceDoc = 0
        End If


        ' A common query suffix appended to every link built in ShowReport and
        ' btnBack_ServerClick. Only InvenID is URL-encoded, because it is the one value copied raw
        ' from the query string. Example: langID 2, staffID 5, staffRoleID 3, ROPOAction 0 and
        ' InvenID "4" give "&LangID=2&StaffID=5&StaffRoleID=3&ROPOAction=0&InvenID=4".
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&ROPOAction=" & ROPOAction & "&InvenID=" & HttpUtility.UrlEncode(Request.QueryString("InvenID"))

        'DisplaySaveAs
        If requestFormID = "PurchaseDocument_New" Then
            bolDisplaySaveAs = True
        Else
            bolDisplaySaveAs = False
        End If

        Dim resultText As String = ""
        Dim listShopData As New List(Of Shop_Data)
        Shops.InventoryDefault(objDB, objCnn, staffRoleID, listShopData, resultText)

        ' SearchDocument stores the chosen inventory in Session("invId"). Once a search has run,
        ' that choice wins over the InvenID in the query string.
        If Session("invId") IsNot Nothing Then
            InvId = Session("invId")
        Else
            InvId = Request.QueryString("InvenID")
        End If

        docData = New Document_Data
        ' Must come before ShopInfo, CheckDisplayVendorOrDocumentTypeCombo and SearchDocument
        ' below, and before the postback handlers, because all of them call objInv.
        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        ' Runs on postbacks as well. The header texts live in plain fields that ShowReport needs
        ' on each request.
        SetLanguage()

        ' The default start date is one month back. AddMonths crosses the year boundary: in
        ' January it gives December of the previous year. Year and month are taken from this one
        ' value so they stay consistent.
        Dim nowMonthPart1 As Date = Now.AddMonths(-1)

        If Not Page.IsPostBack Then

            ' Each combo is filled before its SelectedValue is set, because the value being
            ' selected has to match an item in the list. The Session keys restored here are
            ' written at the end of SearchDocument.
            ShowYear()

            If Session("RdoDocs_DdlYear") Is Nothing Then
                RdoDocs_DdlYear.SelectedValue = nowMonthPart1.Year
            Else
                RdoDocs_DdlYear.SelectedValue = Session("RdoDocs_DdlYear")
            End If

            ShowDueYear()

            If Session("RdoDoce_DdlYear") Is Nothing Then
                RdoDoce_DdlYear.SelectedValue = Now.Year
            Else
                RdoDoce_DdlYear.SelectedValue = Session("RdoDoce_DdlYear")
            End If

            ShowMonth()

            If Session("RdoDocs_DdlMonth") Is Nothing Then
                RdoDocs_DdlMonth.SelectedValue = nowMonthPart1.Month
            Else
                RdoDocs_DdlMonth.SelectedValue = Session("RdoDocs_DdlMonth")
            End If

            ShowDueMonth()

            If Session("RdoDoce_DdlMonth") Is Nothing Then
                RdoDoce_DdlMonth.SelectedValue = Now.Month
            Else
                RdoDoce_DdlMonth.SelectedValue = Session("RdoDoce_DdlMonth")
            End If

            ShowDay()

            If Session("RdoDocs_DdlDay") Is Nothing Then
                ' With no saved criteria, the start day defaults to 1 and the end date to today.
                ' The default range therefore runs from the first of last month up to today.
                RdoDocs_DdlDay.SelectedValue = 1
            Else
                RdoDocs_DdlDay.SelectedValue = Session("RdoDocs_DdlDay")
            End If

            ShowDueDay()

            If Session("RdoDoce_DdlDay") Is Nothing Then
                RdoDoce_DdlDay.SelectedValue = Now.Day
            Else
                RdoDoce_DdlDay.SelectedValue = Session("RdoDoce_DdlDay")
            End If

            ' Fills ddlInv before the search below, which passes ddlInv.SelectedValue as the
            ' inventory filter.
            ShopInfo()

            ' Fills either the vendor combos or the add-reduce combos, so their selected values
            ' exist when vendorID, vdGroupID or documentTypeID are read a few lines later.
            CheckDisplayVendorOrDocumentTypeCombo()

            'Document Status
            If Request.QueryString("ROPOAction") IsNot Nothing Then
                ' Search modes 1 and 3 get their own status lists. Every other value, including 2
                ' and 0, uses the normal list.
                Select Case ROPOAction
                    Case ActionSearchForm.SearchDocumentForCreateROPO
                        ShowDocumentStatus(ActionSearchForm.SearchDocumentForCreateROPO)
                    Case ActionSearchForm.SearchDocumentForCreatePOFromPR
                        ShowDocumentStatus(ActionSearchForm.SearchDocumentForCreatePOFromPR)
                    Case Else
                        ShowDocumentStatus(ActionSearchForm.SearchDocumentNormal)
                End Select
            Else
                ShowDocumentStatus(ActionSearchForm.SearchDocumentNormal)
            End If

            ' Status 1 is the default selection until a search has saved one in
            ' Session("docStatus").
            If Session("docStatus") Is Nothing Then
                ddlDocumentStatus.SelectedValue = 1
            Else
                ddlDocumentStatus.SelectedValue = Session("docStatus")
            End If

            Dim vdGroupID As Integer
            Dim vendorID As Integer

            ' In add-reduce mode both vendor filters are sent as -1, and the document type comes
            ' from the add-reduce type combo instead of the query string.
            If isFromAddReduceDoc = 1 Then
                vdGroupID = -1
                vendorID = -1
                'เงื่อนไขการปรับ add -reduce
                documentTypeID = ddlAddReduceDocumentType.SelectedValue
            Else
                vendorID = ddlVendor.SelectedValue
                vdGroupID = ddlVendorGroup.SelectedValue
            End If

            ' New Date throws for a day that does not exist in the chosen month, for example day
            ' 31 with month 4. The empty Catch then leaves the result area unrendered.
            ' SearchDocument also catches and shows its own errors.
            Try

                Dim startDate As Date = New Date(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
                Dim endDate As Date = New Date(RdoDoce_DdlYear.SelectedValue, RdoDoce_DdlMonth.SelectedValue, RdoDoce_DdlDay.SelectedValue)

                SearchDocument(documentTypeID, ddlDocumentStatus.SelectedValue, ddlInv.SelectedValue, startDate, endDate, vdGroupID, vendorID, InvId)

            Catch ex As Exception

            End Try


        End If

        ' ddlDisplay is the plain page-number select that ShowReport writes into the footer; its
        ' onchange submits the form. It is read from Request.Form because it is not a server
        ' control. The criteria come from the combos, which keep their values across the postback.
        If Request.Form("ddlDisplay") IsNot Nothing Then
            Try
                If IsNumeric(Request.Form("ddlDisplay")) Then

                    Dim startDate As Date = New Date(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
                    Dim endDate As Date = New Date(RdoDoce_DdlYear.SelectedValue, RdoDoce_DdlMonth.SelectedValue, RdoDoce_DdlDay.SelectedValue)

                    Dim vdGroupID As Integer
                    Dim vendorID As Integer

                    If isFromAddReduceDoc = 1 Then
                        vdGroupID = -1
                        vendorID = -1
                        'เงื่อนไขการปรับ add -reduce
                        documentTypeID = ddlAddReduceDocumentType.SelectedValue
                    Else
                        vendorID = ddlVendor.SelectedValue
                        vdGroupID = ddlVendorGroup.SelectedValue
                    End If

                    SearchDocument(documentTypeID, ddlDocumentStatus.SelectedValue, ddlInv.SelectedValue, startDate, endDate, vdGroupID, vendorID, InvId)
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Loads three sections of the language file Resources\Language02.xml for the current langID.
    ''' Section 1 holds the buttons, section 2 the filter labels and title, and section 3 the column
    ''' headers. Indexes are read by fixed position, so a section shorter than expected throws, and
    ''' the empty Catch leaves the remaining labels unset.
    ''' </summary>
    Public Sub SetLanguage()
        Try
            Dim langFile As String = "Language02.xml"
            Dim langPath As String = Request.PhysicalApplicationPath
            langPath += "\Resources\"
            langPath += langFile

            ' Each call replaces ListLangData, so the indexes that follow refer to this section
            ' only.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10008, 1, -1, langID, langPath)

            btnBack.InnerText = ListLangData(0).Lang
            btnSearchDocument.InnerText = ListLangData(1).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10008, 2, -1, langID, langPath)

            ' The title label text depends on the search mode. Mode 3 reads index 8 through
            ' InventoryUtil.GetLangText, which is given a default text, while the other modes read
            ' by fixed index.
            Select Case ROPOAction
                Case ActionSearchForm.SearchDocumentForCreateROPO
                    lb1.Text = ListLangData(7).Lang
                Case ActionSearchForm.SearchDocumentForCreatePOFromPR
                    lb1.Text = InventoryUtil.GetLangText(ListLangData, 8, "ค้นหาเอกสารเสนอซื้อ สำหรับสร้างเอกสารรสั่งซื้อ")
                Case Else
                    lb1.Text = ListLangData(0).Lang
            End Select

            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lblVendorGroup.Text = ListLangData(5).Lang
            lblVendor.Text = ListLangData(6).Lang

            lblAddReduce.Text = InventoryUtil.GetLangText(ListLangData, 9, "ประเภทเอกสาร")
            lblAddReduceDocument.Text = InventoryUtil.GetLangText(ListLangData, 10, "ประเภทเอกสาร")

            'Header
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10008, 3, -1, langID, langPath)

            lh1 = ListLangData(0).Lang
            lh2 = ListLangData(1).Lang
            lh3 = ListLangData(2).Lang
            lh4 = ListLangData(3).Lang
            lh5 = ListLangData(4).Lang
            lh6 = ListLangData(5).Lang

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Shows one of two filter sets, depending on isFromAddReduceDoc. In add-reduce mode it hides
    ''' the vendor group and vendor controls with display:none and fills the add-reduce combos.
    ''' Otherwise it hides the add-reduce controls and fills the vendor combos.
    ''' </summary>
    Private Sub CheckDisplayVendorOrDocumentTypeCombo()
        If isFromAddReduceDoc = 1 Then

            lblVendorGroup.Style.Add("display", "none")
            ddlVendorGroup.Style.Add("display", "none")
            lblVendor.Style.Add("display", "none")
            ddlVendor.Style.Add("display", "none")

            lblAddReduce.Style.Add("display", "")
            ddlAddReduce.Style.Add("display", "")
            lblAddReduceDocument.Style.Add("display", "")
            ddlAddReduceDocumentType.Style.Add("display", "")

            ' Order matters: the add/reduce combo must be filled first, because its selected value
            ' decides which document type list is loaded. Reduce is inserted at index 0, so it is
            ' the default.
            LoadAddReduceTypeIntoCombo(langID)
            LoadAddReduceDocumentTypeInCombo(ddlAddReduce.SelectedValue)

        Else
            lblVendorGroup.Style.Add("display", "")
            ddlVendorGroup.Style.Add("display", "")

            lblVendor.Style.Add("display", "")
            ddlVendor.Style.Add("display", "")

            lblAddReduce.Style.Add("display", "none")
            ddlAddReduce.Style.Add("display", "none")
            lblAddReduceDocument.Style.Add("display", "none")
            ddlAddReduceDocumentType.Style.Add("display", "none")

            ' ShowVendorGroup runs first because ShowVendor is given the group's selected value,
            ' which is either restored from Session or -1.
            ShowVendorGroup()
            ShowVendor(ddlVendorGroup.SelectedValue, InvId)

        End If
    End Sub
    ''' <summary>
    ''' Renders the result list as an HTML table into responseText, 50 rows per page. The header
    ''' columns, link targets, status lists, optional Save As column and the page-select footer all
    ''' depend on documentTypeID, ROPOAction and bolDisplaySaveAs.
    ''' </summary>
    Public Sub ShowReport(ByVal objData As List(Of SearchDocumentResult_Data))
        Dim cultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim ipage As Integer
        Dim perpage As Double
        Dim c As Integer

        Dim parameter As String = ""

        If Request.QueryString("page") = Nothing Then
            parameter = "&selStartDay=" & RdoDocs_DdlDay.SelectedValue & "&selStartMonth=" & RdoDocs_DdlMonth.SelectedValue & "&selStartYear=" & RdoDocs_DdlYear.SelectedValue _
                        & "&selEndDay=" & RdoDoce_DdlDay.SelectedValue & "&selEndMonth=" & RdoDoce_DdlMonth.SelectedValue & "&selEndYear=" & RdoDoce_DdlYear.SelectedValue _
                        & "&selShopID=" & ddlInv.SelectedValue & "&selVendor=" & ddlVendor.SelectedValue & "&selVendorGroup=" & ddlVendorGroup.SelectedValue & "&selDocumentStatus=" & ddlDocumentStatus.SelectedValue
        Else
            parameter = "&selStartDay=" & Request.QueryString("selStartDay") & "&selStartMonth=" & Request.QueryString("selStartMonth") & "&selStartYear=" & Request.QueryString("selStartYear") _
                        & "&selEndDay=" & Request.QueryString("selEndDay") & "&selEndMonth=" & Request.QueryString("selEndMonth") & "&selEndYear=" & Request.QueryString("selEndYear") _
                        & "&selShopID=" & Request.QueryString("selShopID") & "&selVendor=" & Request.QueryString("selVendor") & "&selVendorGroup=" & Request.QueryString("selVendorGroup") & "&selDocumentStatus=" & Request.QueryString("selDocumentStatus")
        End If

        ' The page number comes from the posted ddlDisplay value when it is present and numeric. A
        ' non-numeric posted value falls back to a numeric ddlDisplay in the query string. With no
        ' posted value, page 1 is shown.
        If Request.Form("ddlDisplay") Is Nothing Then
            ipage = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            ipage = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            ipage = CInt(Request.QueryString("ddlDisplay"))
        End If
        ' A fixed page size of 50 rows, used for both the page count and the row window.
        perpage = 50
        Dim pagecount As Double = 0
        Dim pageTotal As Double = 0
        Dim start As Integer = 0
        Dim ending As Integer = 0

        ' Document type 57 hides the vendor filters, and further down the vendor column is also
        ' left out for this type.
        If documentTypeID = 57 Then
            Me.lblVendorGroup.Style.Add("display", "none")
            Me.lblVendor.Style.Add("display", "none")
            Me.ddlVendorGroup.Style.Add("display", "none")
            Me.ddlVendor.Style.Add("display", "none")
        End If

        Dim sLink As String = ""
        Dim RowColor As Integer = 0
        Dim sb As Text.StringBuilder
        sb = New System.Text.StringBuilder()


        sb.Append("<table class=""adminlist"" cellspacing""1"">")

        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        sb.Append("<th style=""width:2%;"">#</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh1 & "</th>")
        ' The reference-number column appears only for document type 2 in a normal search. This
        ' condition must match the cell at the same position in each row and the colspan of 8 in
        ' the footer.
        If ((documentTypeID = 2) And (ROPOAction = ActionSearchForm.SearchDocumentNormal)) Then
            sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2 & "</th>")
        End If
        sb.Append(" <th nowrap=""nowrap"" style=""width:15%;"">" & lh3 & "</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:20%;"">" & lh4 & "</th>")
        ' The header cells must stay in the same order and under the same conditions as the cells
        ' written for each row, or the columns shift.
        If documentTypeID <> 57 Then
            sb.Append("<th nowrap=""nowrap"">" & lh5 & "</th>")
        End If
        sb.Append("<th nowrap=""nowrap"">" & lh6 & "</th>")

        If bolDisplaySaveAs Then
            sb.Append("<th nowrap=""nowrap"">Save As</th>")
        End If

        sb.Append("</tr>")
        sb.Append("<thead>")

        sb.Append("<tbody>")

        ' With an empty list no rows are written, pagecount and pageTotal stay 0, and the footer
        ' still renders with no page options.
        If objData.Count > 0 Then
            pagecount = objData.Count
            ' pageTotal is the count divided by 50, rounded up. Example: 120 rows give 2.4, which
            ' rounds up to 3 pages.
            pageTotal = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling(pagecount / perpage)))
            ' A requested page beyond the last is moved to the last page. Example: with 120 rows a
            ' posted page 5 becomes page 3, starting at index 100.
            If ipage > pageTotal Then
                ipage = CInt(pageTotal)
                start = CInt((pageTotal - 1) * Convert.ToInt32(perpage))
            Else
                start = (ipage - 1) * Convert.ToInt32(perpage)
            End If
            ' On the last page the end index is the final element, so a short page does not read
            ' past the list. Example: 120 rows on page 3 cover indexes 100 to 119, while page 2
            ' covers 50 to 99.
            If ipage = pageTotal Then
                ending = Convert.ToInt32(pagecount) - 1
            Else
                ending = start + (Convert.ToInt32(perpage) - 1)
            End If
            ' c is the index into the whole list, so the number in the first column runs on across
            ' pages, from 51 to 100 on page 2.
            For c = start To ending
                ' The row classes alternate, starting with row1 on the first row of every page.
                If RowColor = 0 Then
                    sb.Append("<tr class=""row1"" >")
                    RowColor = 1
                Else
                    sb.Append("<tr class=""row0"" >")
                    RowColor = 0
                End If

                sb.Append("<td style=""text-align:center;"">" & (c + 1) & "</td>")

                ' กำหนดช่อง document ให้เชื่อมโยงกับ document type ของเอกสาร
                If (documentTypeID = 2 And ROPOAction = ActionSearchForm.SearchDocumentForCreateROPO) Then
                    ' กรณี สร้างใบเสร็จ, ตรวจนับสต๊อกจาก ใบส่งสินค้า > ให้เชื่อมโยงไปที่ใบรับสินค้า
                    sLink = EncodedRequestFormID() & ".aspx?Action=" & ActionForm.LoadForCreateDocument & pms_url
                    ' Creating from a type 2 document with search mode 1 links with the
                    ' LoadForCreateDocument action. The click sets the URL of the window that
                    ' opened this popup, then closes the popup. DocumentID and DocumentShopID come
                    ' from the row, while OldDocumentID and OldDocumentShopID are copied
                    ' URL-encoded from this page's query string.
                    sb.Append("<td><a href=""#"" onclick=""javascript:window.parent.opener.document.location.href='" & OpenerLinkScript(sLink & "&DocumentID=" & objData(c).DocumentID & "&DocumentShopID=" & objData(c).DocumentShopID & "&OldDocumentID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentID")) & "&OldDocumentShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentShopID")) & "&DocumentStatus=" & objData(c).DocumentStatus) & "';window.close();"">" & HttpUtility.HtmlEncode(objData(c).DocumentNumber) & "</a></td>")
                ElseIf (documentTypeID = 1 And ROPOAction = ActionSearchForm.SearchDocumentForCreatePOFromPR) Then
                    ' กรณี สร้างใบสั่งซื้อจาก ใบเสนอซื้อ > ให้เชื่อมโยงไปที่ใบเสนอซื้อ
                    sLink = EncodedRequestFormID() & ".aspx?Action=" & ActionForm.LoadForCreateDocument & pms_url
                    ' Document type 1 with search mode 3 also opens the target form with the
                    ' LoadForCreateDocument action, using the same query values.
                    sb.Append("<td><a href=""#"" onclick=""javascript:window.parent.opener.document.location.href='" & OpenerLinkScript(sLink & "&DocumentID=" & objData(c).DocumentID & "&DocumentShopID=" & objData(c).DocumentShopID & "&OldDocumentID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentID")) & "&OldDocumentShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentShopID")) & "&DocumentStatus=" & objData(c).DocumentStatus) & "';window.close();"">" & HttpUtility.HtmlEncode(objData(c).DocumentNumber) & "</a></td>")
                Else
                    sLink = EncodedRequestFormID() & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url
                    ' Every other combination of type and mode opens the row's document with the
                    ' LoadNewDocument action.
                    sb.Append("<td><a href=""#"" onclick=""javascript:window.parent.opener.document.location.href='" & OpenerLinkScript(sLink & "&DocumentID=" & objData(c).DocumentID & "&DocumentShopID=" & objData(c).DocumentShopID & "&OldDocumentID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentID")) & "&OldDocumentShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentShopID")) & "&DocumentStatus=" & objData(c).DocumentStatus) & "';window.close();"">" & HttpUtility.HtmlEncode(objData(c).DocumentNumber) & "</a></td>")
                End If


                ' The reference-number cell, shown under the same condition as the lh2 header.
                If ((documentTypeID = 2) And (ROPOAction = ActionSearchForm.SearchDocumentNormal)) Then
                    sb.Append("<td>" & HttpUtility.HtmlEncode(objData(c).DocumentRefNumber) & "</td>")
                End If


                ' Formatted with the invariant culture and the pattern dd-MM-yyyy, so day and
                ' month are always two digits whatever the server's culture.
                sb.Append("<td>" & objData(c).DocumentDate.ToString("dd-MM-yyyy", cultureInfo) & "</td>")

                ' The status name is looked up with the same mode mapping as the link above.
                ' ShowStatusName loads the status list again for every row.
                If (documentTypeID = 2 And ROPOAction = ActionSearchForm.SearchDocumentForCreateROPO) Then
                    sb.Append("<td>" & ShowStatusName(objData(c).DocumentStatus, ActionSearchForm.SearchDocumentForCreateROPO) & "</td>")
                ElseIf (documentTypeID = 1 And ROPOAction = ActionSearchForm.SearchDocumentForCreatePOFromPR) Then
                    sb.Append("<td>" & ShowStatusName(objData(c).DocumentStatus, ActionSearchForm.SearchDocumentForCreatePOFromPR) & "</td>")
                Else
                    sb.Append("<td>" & ShowStatusName(objData(c).DocumentStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")
                End If

                If documentTypeID <> 57 Then
                    sb.Append("<td>" & HttpUtility.HtmlEncode(objData(c).VendorName) & "</td>")
                End If


                sb.Append("<td>" & HttpUtility.HtmlEncode(objData(c).DocumentNote) & "</td>")

                ' The Save As cell links with Action=6 only when the row's status is above 1,
                ' otherwise it shows "-".
                If bolDisplaySaveAs Then
                    If objData(c).DocumentStatus > 1 Then
                        sb.Append("<td style=""text-align:center;""><a href=""#"" onclick=""javascript:window.parent.opener.document.location.href='" & OpenerLinkScript(EncodedRequestFormID() & ".aspx?Action=" & 6 & pms_url & "&DocumentID=" & objData(c).DocumentID & "&DocumentShopID=" & objData(c).DocumentShopID & "&OldDocumentID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentID")) & "&OldDocumentShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentShopID")) & "&DocumentStatus=" & objData(c).DocumentStatus) & "';window.close();"">Save As</a></td>")
                    Else
                        sb.Append("<td style=""text-align:center;"">-</td>")
                    End If
                End If

                sb.Append("</tr>")
            Next
        End If
        sb.Append("</tbody>")

        sb.Append("<tfoot>")
        sb.Append("<tr>")
        ' The footer cell spans 8 columns when the reference column is present, otherwise 7.
        If (documentTypeID = 2 And ROPOAction = ActionSearchForm.SearchDocumentNormal) Then
            sb.Append("<td colspan=""8"">")
        Else
            sb.Append("<td colspan=""7"">")
        End If
        sb.Append("<div class=""pagination"">")
        ' start and ending are zero-based indexes, so 1 is added for display. Example: 120 rows on
        ' page 3 show "View 101-120 of 120".
        sb.Append("<span>View  " & start + 1 & "-" & ending + 1 & " of " & Format(pagecount, "#,##0") & "</span>  ")
        sb.Append("<span>  Page</span>")
        ' Named ddlDisplay so that Page_Load finds the chosen page in Request.Form. The onchange
        ' submit posts the whole form, and Page_Load then searches again.
        sb.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        ' One option for each page from 1 to pageTotal, with the current page marked selected so
        ' the select shows where the user is.
        For p As Integer = 1 To CInt(pageTotal)
            If p = ipage Then
                sb.Append("<option value=""" & p & """ selected=""selected"">" & p & "</option>")
            Else
                sb.Append("<option value=""" & p & """>" & p & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")

        sb.Append("</table>")

        ' Replaces the whole result area on every search.
        responseText.InnerHtml = sb.ToString

    End Sub
    ''' <summary>
    ''' The URL is first encoded as a JavaScript string, so quotes and backslashes cannot end the
    ''' single-quoted literal in the onclick script. It is then attribute-encoded, because it sits
    ''' inside the double-quoted onclick attribute. The browser decodes the attribute before running
    ''' the script, so the two encodings must be applied in this order.
    ''' </summary>
    Private Function OpenerLinkScript(ByVal url As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(url))
    End Function
    ''' <summary>
    ''' Splits the path on "/", drops empty segments, escapes each segment with Uri.EscapeDataString
    ''' and joins them again. Example: "Inventory//Doc New" becomes "Inventory/Doc%20New". A null or
    ''' empty value gives an empty string.
    ''' </summary>
    Private Function EncodedRequestFormID() As String
        If String.IsNullOrEmpty(requestFormID) Then Return ""
        Return String.Join("/", Array.ConvertAll(requestFormID.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries), Function(s As String) Uri.EscapeDataString(s)))
    End Function
    ''' <summary>
    ''' Rebuilds the start-year combo from DropDownListDate.Year within the configured range. An
    ''' exception is swallowed and leaves the combo empty or partly filled, which then makes setting
    ''' its selected value in Page_Load fail.
    ''' </summary>
    Public Sub ShowYear()
        Try
            RdoDocs_DdlYear.Items.Clear()
            Dim listDateData As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
            If listDateData.Count > 0 Then
                Dim item As ListItem
                For c = 0 To listDateData.Count - 1
                    item = New ListItem()
                    item.Text = listDateData(c).Text
                    item.Value = listDateData(c).Value
                    RdoDocs_DdlYear.Items.Add(item)
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' The same as ShowYear but for the end-date year combo, using the same range so both combos
    ''' list the same years.
    ''' </summary>
    Public Sub ShowDueYear()
        Try
            RdoDoce_DdlYear.Items.Clear()
            Dim listDateData As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
            If listDateData.Count > 0 Then
                Dim item As ListItem
                For c = 0 To listDateData.Count - 1
                    item = New ListItem()
                    item.Text = listDateData(c).Text
                    item.Value = listDateData(c).Value
                    RdoDoce_DdlYear.Items.Add(item)
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Fills the start-date month combo. Its values feed the month argument of New Date in every
    ''' search path.
    ''' </summary>
    Public Sub ShowMonth()
        Try
            RdoDocs_DdlMonth.Items.Clear()
            Dim listDateData As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
            If listDateData.Count > 0 Then
                Dim item As ListItem
                For c = 0 To listDateData.Count - 1
                    item = New ListItem()
                    item.Text = listDateData(c).Text
                    item.Value = listDateData(c).Value
                    RdoDocs_DdlMonth.Items.Add(item)
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Fills the end-date month combo from the same month list used for the start date.
    ''' </summary>
    Public Sub ShowDueMonth()
        Try
            RdoDoce_DdlMonth.Items.Clear()
            Dim listDateData As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
            If listDateData.Count > 0 Then
                Dim item As ListItem
                For c = 0 To listDateData.Count - 1
                    item = New ListItem()
                    item.Text = listDateData(c).Text
                    item.Value = listDateData(c).Value
                    RdoDoce_DdlMonth.Items.Add(item)
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Fills the start-date day combo. The day list does not depend on the chosen month, so a
    ''' combination such as day 31 with month 4 can be picked; the search paths catch the resulting
    ''' New Date error.
    ''' </summary>
    Public Sub ShowDay()
        Try
            RdoDocs_DdlDay.Items.Clear()
            Dim listDateData As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
            If listDateData.Count > 0 Then
                Dim item As ListItem
                For c = 0 To listDateData.Count - 1
                    item = New ListItem()
                    item.Text = listDateData(c).Text
                    item.Value = listDateData(c).Value
                    RdoDocs_DdlDay.Items.Add(item)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the end-date day combo with the same month-independent day list.
    ''' </summary>
    Public Sub ShowDueDay()
        Try
            RdoDoce_DdlDay.Items.Clear()
            Dim listDateData As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
            If listDateData.Count > 0 Then
                Dim item As ListItem
                For c = 0 To listDateData.Count - 1
                    item = New ListItem()
                    item.Text = listDateData(c).Text
                    item.Value = listDateData(c).Value
                    RdoDoce_DdlDay.Items.Add(item)
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses the status list for the filter combo from the search mode. In a normal search,
    ''' document types 1 and 63 use StatusForPORO and all other types use the default Status list.
    ''' The item values become the docStatus sent to SearchDocument.
    ''' </summary>
    Public Sub ShowDocumentStatus(ByVal action As ActionSearchForm)
        Try
            Dim item As ListItem
            Dim listStatusData As List(Of ListItem_Data)
            Select Case action
                Case ActionSearchForm.SearchDocumentForCreateROPO

                    listStatusData = Documents.Status(langID, Documents.ActionForm.CreateNewROPO)

                Case ActionSearchForm.SearchDocumentForCreatePOFromPR

                    listStatusData = Documents.Status(langID, Documents.ActionForm.CreateNewPO)

                Case ActionSearchForm.SearchDocumentNormal

                    If documentTypeID = 1 OrElse documentTypeID = 63 Then
                        listStatusData = Documents.StatusForPORO(langID)
                    Else
                        listStatusData = Documents.Status(langID)
                    End If

                Case Else

                    listStatusData = Documents.Status(langID)

            End Select


            ' The combo is cleared before filling, so calling this again does not duplicate items.
            ddlDocumentStatus.Items.Clear()
            If listStatusData.Count > 0 Then
                For c = 0 To listStatusData.Count - 1
                    item = New ListItem
                    item.Text = listStatusData(c).Text
                    item.Value = listStatusData(c).Value
                    ddlDocumentStatus.Items.Add(item)
                Next
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the inventory combo. It first asks objInv for the inventories the role may use for
    ''' this document type. Only if that list is empty does it fall back to Shops.GetInventoryView,
    ''' which supplies product level names and IDs.
    ''' </summary>
    Public Sub ShopInfo()

        Dim listShopData As List(Of Shop_Data) = New List(Of Shop_Data)

        'POR module จะจำกัดประเภทเอกสารก่อนว่าใบไหน shop อะไรบ้างที่สามารถทำการสร้างได้
        Dim listInventory As New List(Of ListInventory_Data)
        Dim resultText As String = ""
        objInv.ListInventoryName(staffRoleID, documentTypeID, listInventory, resultText)

        If listInventory.Count > 0 Then

            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For c As Integer = 0 To listInventory.Count - 1
                    ddlInv.Items.Insert(c, listInventory(c).InventoryName)
                    ddlInv.Items(c).Value = listInventory(c).InventoryID
                Next
            End If

        Else
            listShopData = Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)

            ddlInv.Items.Clear()

            If ddlInv.Items.Count = 0 Then
                For c As Integer = 0 To listShopData.Count - 1
                    ddlInv.Items.Insert(c, listShopData(c).ProductLevelName)
                    ddlInv.Items(c).Value = listShopData(c).ProductLevelID
                Next
            End If
        End If


        ' A selection is made only when there are items. The saved Session inventory wins over the
        ' InvenID query value, matching how Page_Load chooses InvId.
        If ddlInv.Items.Count > 0 Then
            If Session("invId") IsNot Nothing Then
                ddlInv.SelectedValue = Session("invId")
            Else
                ddlInv.SelectedValue = Request.QueryString("InvenID")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the vendor group combo, with a "-- Select --" entry of value -1 inserted at the top.
    ''' When the lookup fails or returns nothing, a single "-- No Data --" entry of value -1 is
    ''' added, so -1 can always be selected.
    ''' </summary>
    Public Sub ShowVendorGroup()
        Try
            Dim list As New List(Of ListVendorGroup_Data)
            Dim resultText As String = ""
            Dim _item As ListItem
            ddlVendorGroup.Items.Clear()

            If objInv.Vendor_ListVendorGroup(list, resultText) Then
                If list.Count > 0 Then
                    For c As Integer = 0 To list.Count - 1
                        _item = New ListItem()
                        _item.Text = list(c).VendorGroupName
                        _item.Value = list(c).VendorGroupID
                        ddlVendorGroup.Items.Add(_item)
                    Next

                    ddlVendorGroup.Items.Insert(0, "-- Select --")
                    ddlVendorGroup.Items(0).Value = "-1"

                Else
                    _item = New ListItem()
                    _item.Text = "-- No Data --"
                    _item.Value = "-1"
                    ddlVendorGroup.Items.Add(_item)

                End If

            Else
                _item = New ListItem()
                _item.Text = "-- No Data --"
                _item.Value = "-1"
                ddlVendorGroup.Items.Add(_item)
            End If

            ' Restores the group chosen in the last search, or -1. An exception here is swallowed
            ' by the Catch below.
            If Session("vendorGroup") IsNot Nothing Then
                ddlVendorGroup.SelectedValue = Session("vendorGroup")
            Else
                ddlVendorGroup.SelectedValue = -1
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the vendor combo for one vendor group. Whatever vendorShop was passed, it is replaced
    ''' by the shopid of the group's row, and when the group has no row (for example -1) it is
    ''' replaced by 1. A "-- Select --" entry of value -1 is always present.
    ''' </summary>
    Public Sub ShowVendor(vendorGroupID As Integer, vendorShop As Integer)

        Try
            Dim list As New List(Of ListVendorDetail_Data)
            Dim resultText As String = ""
            Dim _item As ListItem
            ddlVendor.Items.Clear()


            Dim dt As DataTable = objDB.List("select * from vendorgroup where vendorgroupid=" & vendorGroupID, objCnn)

            If dt.Rows.Count > 0 Then
                vendorShop = dt.Rows(0)("shopid")
            Else
                vendorShop = 1 '1 = ต้องดึง vendor ทุก shop มาใส่ใน vendor group
            End If


            ' On success with rows, the vendors are listed with "-- Select --" inserted at the
            ' top. An empty result and a failed lookup both leave only the -1 entry.
            If objInv.Vendor_ListVendor(vendorGroupID, vendorShop, list, resultText) Then

                If list.Count > 0 Then
                    For c As Integer = 0 To list.Count - 1
                        _item = New ListItem()
                        _item.Text = list(c).VendorName
                        _item.Value = list(c).VendorID
                        ddlVendor.Items.Add(_item)
                    Next

                    ddlVendor.Items.Insert(0, "-- Select --")
                    ddlVendor.Items(0).Value = "-1"

                Else
                    _item = New ListItem
                    _item.Text = "-- Select --"
                    _item.Value = "-1"
                    ddlVendor.Items.Add(_item)
                End If
            Else
                _item = New ListItem
                _item.Text = "-- Select --"
                _item.Value = "-1"
                ddlVendor.Items.Add(_item)
            End If

            ' Restores the vendor chosen in the last search, or -1. Setting a value that is not in
            ' the new list throws, and the Catch below swallows it.
            If Session("vendor") IsNot Nothing Then
                ddlVendor.SelectedValue = Session("vendor")
            Else
                ddlVendor.SelectedValue = -1
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs one search and renders it. It resolves the vendor's shop, builds the inventory filter,
    ''' calls the objInv search routine that matches the document type and mode, renders the rows
    ''' with ShowReport, and then saves every criterion in Session for the next visit.
    ''' </summary>
    Public Sub SearchDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal docInvID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal vendorGroupID As Integer, ByVal vendorID As Integer, ByVal vendorShopID As Integer)
        Try
            'query
            Dim dt As DataTable = objDB.List("SELECT * FROM vendors WHERE vendorid=" & vendorID, objCnn)

            ' When vendorID matches a vendor row, vendorShopID is replaced by that vendor's
            ' shopid. Otherwise it keeps the value the caller passed, which in every call on this
            ' page is InvId.
            If dt.Rows.Count > 0 Then
                vendorShopID = dt.Rows(0)("shopid")
            End If


            'select inv cmp name
            Dim resultText As String = ""
            Dim listInventory As New List(Of ListInventory_Data)
            ' Every branch passes the document type unchanged to ListInventoryName, so the
            ' inventory list is limited by both the staff role and the document type.
            Select Case documentTypeID
                Case 1
                    objInv.ListInventoryName(staffRoleID, 1, listInventory, resultText)
                Case 2
                    objInv.ListInventoryName(staffRoleID, 2, listInventory, resultText)
                Case 39
                    objInv.ListInventoryName(staffRoleID, 39, listInventory, resultText)
                Case 57
                    objInv.ListInventoryName(staffRoleID, 57, listInventory, resultText)
                Case Else 'ใบเบิก
                    objInv.ListInventoryName(staffRoleID, documentTypeID, listInventory, resultText)
            End Select

            Dim locListInventory As String = ""

            ' An inventory of -1 means every permitted inventory, joined as a comma list such as
            ' "3,7,9". An empty permitted list leaves the filter as an empty string. Any other
            ' value is used as the single inventory ID.
            If docInvID = -1 Then
                If listInventory.Count > 0 Then
                    For cnt As Integer = 0 To listInventory.Count - 1
                        If locListInventory = "" Then
                            locListInventory = listInventory(cnt).InventoryID
                        Else
                            locListInventory = locListInventory & "," & listInventory(cnt).InventoryID
                        End If

                    Next
                End If
            Else
                locListInventory = docInvID
            End If

            Dim listData As List(Of SearchDocumentResult_Data) = New List(Of SearchDocumentResult_Data)

            Select Case documentTypeID
                Case 1

                    'ค้นหาใบเสนอซื้อ เฉพาะ ใบที่ยังไม่สร้างใบสั่งซื้อ
                    If ROPOAction = ActionSearchForm.SearchDocumentForCreatePOFromPR Then
                        Dim strStatusStr As String = ""
                        If docStatus = -1 Then
                            strStatusStr = "2,3"
                        Else
                            strStatusStr = docStatus
                        End If
                        listData = objInv.SearchPODocumentToCreateNewRODocument(63, strStatusStr, startDate, endDate, locListInventory)

                    Else
                        listData = objInv.SearchPODocument(1, docStatus, startDate, endDate, locListInventory, vendorID, vendorGroupID, vendorShopID)

                    End If

                Case 2

                    'ค้นหาใบสั่งซื้อ เฉพาะ ใบที่ยังไม่สร้างใบรับสินค้า
                    If ROPOAction = ActionSearchForm.SearchDocumentForCreateROPO Then
                        Dim strStatusStr As String = ""
                        If docStatus = -1 Then
                            strStatusStr = "2,3"
                        Else
                            strStatusStr = docStatus
                        End If
                        listData = objInv.SearchPODocumentToCreateNewRODocument(1, strStatusStr, startDate, endDate, locListInventory)
                    Else
                        listData = objInv.SearchROFromPODocument(2, docStatus, startDate, endDate, locListInventory, vendorID, vendorGroupID, vendorShopID)
                    End If

                ' Types 39 and 57 and every other type go to SearchDirectRODocument with their own
                ' type ID and all filters.
                Case 39

                    listData = objInv.SearchDirectRODocument(39, docStatus, startDate, endDate, locListInventory, vendorID, vendorGroupID, vendorShopID)

                Case 57

                    listData = objInv.SearchDirectRODocument(57, docStatus, startDate, endDate, locListInventory, vendorID, vendorGroupID, vendorShopID)

                Case Else

                    listData = objInv.SearchDirectRODocument(documentTypeID, docStatus, startDate, endDate, locListInventory, vendorID, vendorGroupID, vendorShopID)

            End Select

            ' Rendering happens before the criteria are saved. If ShowReport throws, Session is
            ' not updated and the exception text is shown instead.
            ShowReport(listData)


            'Keep
            Session("invId") = ddlInv.SelectedValue
            ' These keys, together with invId just above, are read back in Page_Load on the next
            ' first request, and in ShopInfo, ShowVendorGroup and ShowVendor, so the popup reopens
            ' with the last criteria.
            Session("RdoDocs_DdlDay") = RdoDocs_DdlDay.SelectedValue
            Session("RdoDocs_DdlMonth") = RdoDocs_DdlMonth.SelectedValue
            Session("RdoDocs_DdlYear") = RdoDocs_DdlYear.SelectedValue
            Session("RdoDoce_DdlDay") = RdoDoce_DdlDay.SelectedValue
            Session("RdoDoce_DdlMonth") = RdoDoce_DdlMonth.SelectedValue
            Session("RdoDoce_DdlYear") = RdoDoce_DdlYear.SelectedValue
            Session("docStatus") = ddlDocumentStatus.SelectedValue
            Session("vendorGroup") = ddlVendorGroup.SelectedValue
            Session("vendor") = ddlVendor.SelectedValue

        Catch ex As Exception
            ' The exception text is HTML-encoded before it replaces the result area, so markup in
            ' a message is shown as text.
            responseText.InnerHtml = HttpUtility.HtmlEncode(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the detail of the given document into docData through objInv.LoadDocumentDetail and
    ''' returns that call's result. On an exception it shows the encoded error in the result area
    ''' and returns False.
    ''' </summary>
    Public Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByRef resultText As String) As Boolean
        Try
            If objInv.LoadDocumentDetail(DocID, ShopID, False, docData.DocumentID, docData.DocumentShopID, docData, resultText) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            responseText.InnerHtml = HttpUtility.HtmlEncode(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Looks up the display name of a status in the list that belongs to the search mode. The list
    ''' is scanned in full, so if a value appears more than once the last match wins. An empty
    ''' string is returned when nothing matches or the lookup fails.
    ''' </summary>
    Public Function ShowStatusName(ByVal statusID As Integer, ByVal action As ActionSearchForm) As String
        Dim statusName As String = ""
        Try
            Dim listStatusData As List(Of ListItem_Data)
            Select Case action
                Case ActionSearchForm.SearchDocumentForCreateROPO
                    listStatusData = Documents.StatusForPORO(langID)
                Case ActionSearchForm.SearchDocumentForCreatePOFromPR
                    listStatusData = Documents.Status(langID, Documents.ActionForm.CreateNewPO)
                Case ActionSearchForm.SearchDocumentNormal
                    ' Mirrors the normal-search rule in ShowDocumentStatus: types 1 and 63 use the
                    ' StatusForPORO list, so the names match the filter combo.
                    listStatusData = If(documentTypeID = 1 OrElse documentTypeID = 63, Documents.StatusForPORO(langID), Documents.Status(langID))
                Case Else
                    listStatusData = Documents.Status(langID)
            End Select

            If listStatusData.Count > 0 Then
                For c = 0 To listStatusData.Count - 1
                    If listStatusData(c).Value = statusID Then
                        statusName = listStatusData(c).Text
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return statusName
    End Function
    ''' <summary>
    ''' Closes the connection that Page_Load opened, after the page has rendered.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Reloads the vendors for the newly chosen group and searches again at once. The group and the
    ''' vendor that ShowVendor restored are passed directly, without the add-reduce check used in
    ''' the other search paths.
    ''' </summary>
    Protected Sub ddlVendorGroup_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlVendorGroup.SelectedIndexChanged
        Try
            ShowVendor(ddlVendorGroup.SelectedValue, InvId)

            Dim startDate As Date = New Date(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
            Dim endDate As Date = New Date(RdoDoce_DdlYear.SelectedValue, RdoDoce_DdlMonth.SelectedValue, RdoDoce_DdlDay.SelectedValue)

            SearchDocument(documentTypeID, ddlDocumentStatus.SelectedValue, ddlInv.SelectedValue, startDate, endDate, ddlVendorGroup.SelectedValue, ddlVendor.SelectedValue, InvId)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Validates the six date combos and runs the search. Each date is built in its own Try, so an
    ''' impossible date raises an alert and moves focus to the day combo of the date that failed.
    ''' </summary>
    Protected Sub btnSearchDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSearchDocument.ServerClick
        Try

            ' Both dates need all their parts above -1 before any search is attempted. If any part
            ' is -1, nothing happens and no alert is shown.
            If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And _
               RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then


                Dim startDate As Date
                Dim endDate As Date

                Try
                    startDate = New Date(RdoDocs_DdlYear.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlDay.SelectedValue)
                Catch ex As Exception
                    ' The alert is registered under the key "AlertDocDate", so it is added to the
                    ' page at most once per request.
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "AlertDocDate", "alert('!พบการเลือกวันที่ในการค้นหาเอกสารไม่ถูกต้อง กรุณาตรวจสอบใหม่อีกครั้ง');", True)
                    RdoDocs_DdlDay.Focus()
                    Exit Sub
                End Try

                Try
                    endDate = New Date(RdoDoce_DdlYear.SelectedValue, RdoDoce_DdlMonth.SelectedValue, RdoDoce_DdlDay.SelectedValue)
                Catch ex As Exception
                    Page.ClientScript.RegisterStartupScript(Me.GetType(), "AlertDocDate", "alert('!พบการเลือกวันที่ในการค้นหาเอกสารไม่ถูกต้อง กรุณาตรวจสอบใหม่อีกครั้ง');", True)
                    RdoDoce_DdlDay.Focus()
                    Exit Sub
                End Try

                Dim vdGroupID As Integer
                Dim vendorID As Integer

                ' The add-reduce mode rules here match Page_Load: the vendor filters become -1 and
                ' the type comes from the add-reduce document type combo.
                If isFromAddReduceDoc = 1 Then
                    vdGroupID = -1
                    vendorID = -1
                    'เงื่อนไขการปรับ add -reduce
                    documentTypeID = ddlAddReduceDocumentType.SelectedValue
                Else
                    vendorID = ddlVendor.SelectedValue
                    vdGroupID = ddlVendorGroup.SelectedValue
                End If

                SearchDocument(documentTypeID, ddlDocumentStatus.SelectedValue, ddlInv.SelectedValue, startDate, endDate, vdGroupID, vendorID, InvId)

            End If

        Catch ex As Exception
            ' Any other failure during the search shows the same alert and moves focus to the
            ' start day combo.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "AlertDocDate", "alert('!พบการเลือกวันที่ในการค้นหาเอกสารไม่ถูกต้อง กรุณาตรวจสอบใหม่อีกครั้ง');", True)
            RdoDocs_DdlDay.Focus()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns to the calling form with the LoadOldDocument action. It passes back the DocumentID
    ''' and DocumentShopID this page received, URL-encoded, plus the common pms_url parameters.
    ''' </summary>
    Protected Sub btnBack_ServerClick(sender As Object, e As EventArgs) Handles btnBack.ServerClick
        Try
            Dim sLink As String = ""
            sLink = EncodedRequestFormID() & ".aspx?Action=" & ActionForm.LoadOldDocument & pms_url
            Response.Redirect(sLink & "&DocumentID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentID")) & "&DocumentShopID=" & HttpUtility.UrlEncode(Request.QueryString("DocumentShopID")))
        Catch ex As Exception

        End Try
    End Sub

#Region "AddReduce"
    ''' <summary>
    ''' Fills the add/reduce combo from language section 10022, with Reduce at index 0 and Add at
    ''' index 1. The values come from Documents.AddReduceDocType, which
    ''' LoadAddReduceDocumentTypeInCombo switches on. The language text is loaded with the langID
    ''' field.
    ''' </summary>
    Public Sub LoadAddReduceTypeIntoCombo(lang_id As Integer)
        ddlAddReduce.Items.Clear()

        Dim langFile As String = "Language02.xml"
        Dim langPath As String = Request.PhysicalApplicationPath
        langPath += "\Resources\"
        langPath += langFile
        ' Replaces ListLangData, so any later reads from it see section 10022, not the texts
        ' SetLanguage loaded.
        ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10022, 1, -1, langID, langPath)

        'Reduce
        Me.ddlAddReduce.Items.Insert(0, InventoryUtil.GetLangText(ListLangData, 5, "ใบปรับลดสต๊อก"))
        Me.ddlAddReduce.Items(0).Value = Documents.AddReduceDocType.ReduceStock

        'Add
        Me.ddlAddReduce.Items.Insert(1, InventoryUtil.GetLangText(ListLangData, 6, "ใบปรับเพิ่มสต๊อก"))
        Me.ddlAddReduce.Items(1).Value = Documents.AddReduceDocType.AddStock
    End Sub

    ''' <summary>
    ''' Refreshes the document type list whenever add versus reduce changes, so the type combo
    ''' always matches the chosen direction.
    ''' </summary>
    Protected Sub ddlAddReduce_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlAddReduce.SelectedIndexChanged
        LoadAddReduceDocumentTypeInCombo(ddlAddReduce.SelectedValue)

    End Sub

    ''' <summary>
    ''' Lists the add or reduce document types through objInv, then preselects the entry whose ID
    ''' equals documentTypeID. A caller that passes a type in the query string finds it selected.
    ''' Any other docType value leaves the list empty, so the combo ends up cleared.
    ''' </summary>
    Public Sub LoadAddReduceDocumentTypeInCombo(docType As ClsWebInventory.Documents.AddReduceDocType)
        Dim listAddReduceDocType As New List(Of AddReduceDocumentType_Data)
        Dim res As String = ""
        Select Case docType
            Case Documents.AddReduceDocType.AddStock
                objInv.AddReduce_ListAddDocumentType(docData, listAddReduceDocType, res)
            Case Documents.AddReduceDocType.ReduceStock
                objInv.AddReduce_ListReduceDocumentType(docData, listAddReduceDocType, res)
        End Select

        Me.ddlAddReduceDocumentType.Items.Clear()
        If listAddReduceDocType.Count > 0 Then
            Dim idx As Integer = -1

            For c As Integer = 0 To listAddReduceDocType.Count - 1
                ddlAddReduceDocumentType.Items.Insert(c, listAddReduceDocType(c).DocumentTypeName)
                ddlAddReduceDocumentType.Items(c).Value = listAddReduceDocType(c).DocumentTypeID

                ' When several entries match, the last one is selected; when none match, the combo
                ' keeps its default first item.
                If documentTypeID = listAddReduceDocType(c).DocumentTypeID Then
                    idx = c
                End If
            Next
            If idx <> -1 Then
                ddlAddReduceDocumentType.SelectedIndex = idx
            End If
        End If

    End Sub
#End Region
End Class

Partial Public Class Inventory_SearchDocument

    '''<summary>
    '''lb1 control.
    '''</summary>
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb2 control.
    '''</summary>
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlInv control.
    '''</summary>
    Protected WithEvents ddlInv As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnSearchDocument control.
    '''</summary>
    Protected WithEvents btnSearchDocument As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnBack control.
    '''</summary>
    Protected WithEvents btnBack As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''lb5 control.
    '''</summary>
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlDocumentStatus control.
    '''</summary>
    Protected WithEvents ddlDocumentStatus As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lb3 control.
    '''</summary>
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoDocs_DdlDay control.
    '''</summary>
    Protected WithEvents RdoDocs_DdlDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDocs_DdlMonth control.
    '''</summary>
    Protected WithEvents RdoDocs_DdlMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDocs_DdlYear control.
    '''</summary>
    Protected WithEvents RdoDocs_DdlYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblVendorGroup control.
    '''</summary>
    Protected WithEvents lblVendorGroup As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAddReduce control.
    '''</summary>
    Protected WithEvents lblAddReduce As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlVendorGroup control.
    '''</summary>
    Protected WithEvents ddlVendorGroup As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlAddReduce control.
    '''</summary>
    Protected WithEvents ddlAddReduce As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lb4 control.
    '''</summary>
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoDoce_DdlDay control.
    '''</summary>
    Protected WithEvents RdoDoce_DdlDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDoce_DdlMonth control.
    '''</summary>
    Protected WithEvents RdoDoce_DdlMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDoce_DdlYear control.
    '''</summary>
    Protected WithEvents RdoDoce_DdlYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblVendor control.
    '''</summary>
    Protected WithEvents lblVendor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAddReduceDocument control.
    '''</summary>
    Protected WithEvents lblAddReduceDocument As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlVendor control.
    '''</summary>
    Protected WithEvents ddlVendor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlAddReduceDocumentType control.
    '''</summary>
    Protected WithEvents ddlAddReduceDocumentType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''responseText control.
    '''</summary>
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class

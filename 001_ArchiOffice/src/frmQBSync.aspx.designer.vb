Partial Public Class frmQBSync

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lblSmartMatch control.
    '''</summary>
    Protected WithEvents lblSmartMatch As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSyncSet control.
    '''</summary>
    Protected WithEvents lblSyncSet As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkEmpSend control.
    '''</summary>
    Protected WithEvents lnkEmpSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkVendSet control.
    '''</summary>
    Protected WithEvents lnkVendSet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkClientsSend control.
    '''</summary>
    Protected WithEvents lnkClientsSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkProjectsSend control.
    '''</summary>
    Protected WithEvents lnkProjectsSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkJobCodesSend control.
    '''</summary>
    Protected WithEvents lnkJobCodesSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkAccountCodesSend control.
    '''</summary>
    Protected WithEvents lnkAccountCodesSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkTimeEntriesSend control.
    '''</summary>
    Protected WithEvents lnkTimeEntriesSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkInvoicesSend control.
    '''</summary>
    Protected WithEvents lnkInvoicesSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPaymentSend control.
    '''</summary>
    Protected WithEvents lnkPaymentSend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkSendAll control.
    '''</summary>
    Protected WithEvents lnkSendAll As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkEmpGet control.
    '''</summary>
    Protected WithEvents lnkEmpGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkVendGet control.
    '''</summary>
    Protected WithEvents lnkVendGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkClientsGet control.
    '''</summary>
    Protected WithEvents lnkClientsGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkProjectsGet control.
    '''</summary>
    Protected WithEvents lnkProjectsGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkJobCodesGet control.
    '''</summary>
    Protected WithEvents lnkJobCodesGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkAccountCodesGet control.
    '''</summary>
    Protected WithEvents lnkAccountCodesGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkTimeEntriesGet control.
    '''</summary>
    Protected WithEvents lnkTimeEntriesGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkExpenseEntriesGet control.
    '''</summary>
    Protected WithEvents lnkExpenseEntriesGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkInvoicesGet control.
    '''</summary>
    Protected WithEvents lnkInvoicesGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPaymentGet control.
    '''</summary>
    Protected WithEvents lnkPaymentGet As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkGetAll control.
    '''</summary>
    Protected WithEvents lnkGetAll As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkGethelp control.
    '''</summary>
    Protected WithEvents lnkGethelp As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''hdnConnection control.
    '''</summary>
    Protected WithEvents hdnConnection As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnLoggedUser control.
    '''</summary>
    Protected WithEvents hdnLoggedUser As Global.System.Web.UI.WebControls.HiddenField
End Class

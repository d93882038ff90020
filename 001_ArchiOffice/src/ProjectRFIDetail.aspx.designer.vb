Option Strict On
Option Explicit On

Partial Public Class ProjectRFIDetail

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Label5 control.
    '''</summary>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCreatedDate control.
    '''</summary>
    Protected WithEvents txtCreatedDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label6 control.
    '''</summary>
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCreateTime control.
    '''</summary>
    Protected WithEvents txtCreateTime As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lnkAssignProject control.
    '''</summary>
    Protected WithEvents lnkAssignProject As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkViewProject control.
    '''</summary>
    Protected WithEvents lnkViewProject As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txtclcprojectnamefull control.
    '''</summary>
    Protected WithEvents txtclcprojectnamefull As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label20 control.
    '''</summary>
    Protected WithEvents Label20 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDescription control.
    '''</summary>
    Protected WithEvents txtDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''donBtn control.
    '''</summary>
    Protected WithEvents donBtn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gridContact control.
    '''</summary>
    Protected WithEvents gridContact As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDateReceived control.
    '''</summary>
    Protected WithEvents txtDateReceived As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lnkDueDate control.
    '''</summary>
    Protected WithEvents lnkDueDate As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txtDueDate control.
    '''</summary>
    Protected WithEvents txtDueDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label12 control.
    '''</summary>
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDateReturned control.
    '''</summary>
    Protected WithEvents txtDateReturned As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label4 control.
    '''</summary>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkbtnAssignDocs control.
    '''</summary>
    Protected WithEvents lnkbtnAssignDocs As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''gridDocs control.
    '''</summary>
    Protected WithEvents gridDocs As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''ddlprojectContact control.
    '''</summary>
    Protected WithEvents ddlprojectContact As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnContactSearch control.
    '''</summary>
    Protected WithEvents btnContactSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnAddAllContact control.
    '''</summary>
    Protected WithEvents btnAddAllContact As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnAddContact control.
    '''</summary>
    Protected WithEvents btnAddContact As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hdn_contact control.
    '''</summary>
    Protected WithEvents hdn_contact As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnAssignRFIContact control.
    '''</summary>
    Protected WithEvents hdnAssignRFIContact As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnAssignRFIDocuments control.
    '''</summary>
    Protected WithEvents hdnAssignRFIDocuments As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnStoreDocPath control.
    '''</summary>
    Protected WithEvents hdnStoreDocPath As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEditRFI control.
    '''</summary>
    Protected WithEvents hdnEditRFI As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnAOMode control.
    '''</summary>
    Protected WithEvents hdnAOMode As Global.System.Web.UI.WebControls.HiddenField
End Class

Option Strict On
Option Explicit On

Partial Public Class ProjectAddNewProject

    '''<summary>
    '''pagetitle control.
    '''</summary>
    Protected WithEvents pagetitle As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlmain control.
    '''</summary>
    Protected WithEvents pnlmain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlproject control.
    '''</summary>
    Protected WithEvents pnlproject As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''radBillable control.
    '''</summary>
    Protected WithEvents radBillable As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''radRFP control.
    '''</summary>
    Protected WithEvents radRFP As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''radInternal control.
    '''</summary>
    Protected WithEvents radInternal As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''gridTemplates control.
    '''</summary>
    Protected WithEvents gridTemplates As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''btnCancelProject control.
    '''</summary>
    Protected WithEvents btnCancelProject As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnContProject control.
    '''</summary>
    Protected WithEvents btnContProject As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlclient control.
    '''</summary>
    Protected WithEvents pnlclient As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Panel6 control.
    '''</summary>
    Protected WithEvents Panel6 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtsearch control.
    '''</summary>
    Protected WithEvents txtsearch As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmd_find control.
    '''</summary>
    Protected WithEvents cmd_find As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkfind control.
    '''</summary>
    Protected WithEvents lnkfind As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''grid control.
    '''</summary>
    Protected WithEvents grid As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''divTemplateMsg control.
    '''</summary>
    Protected WithEvents divTemplateMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlprjName control.
    '''</summary>
    Protected WithEvents pnlprjName As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''spanprjname control.
    '''</summary>
    Protected WithEvents spanprjname As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtprjName control.
    '''</summary>
    Protected WithEvents txtprjName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''spanprjno control.
    '''</summary>
    Protected WithEvents spanprjno As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtprjNo control.
    '''</summary>
    Protected WithEvents txtprjNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnCancelClient control.
    '''</summary>
    Protected WithEvents btnCancelClient As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnback control.
    '''</summary>
    Protected WithEvents btnback As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnContClient control.
    '''</summary>
    Protected WithEvents btnContClient As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnDocOk control.
    '''</summary>
    Protected WithEvents btnDocOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Hidden_Contact_Id control.
    '''</summary>
    Protected WithEvents Hidden_Contact_Id As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnshowpnl control.
    '''</summary>
    Protected WithEvents hdnshowpnl As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnshowpnl2 control.
    '''</summary>
    Protected WithEvents hdnshowpnl2 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnmatchpid control.
    '''</summary>
    Protected WithEvents hdnmatchpid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnPid control.
    '''</summary>
    Protected WithEvents hdnPid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnPnum control.
    '''</summary>
    Protected WithEvents hdnPnum As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnPname control.
    '''</summary>
    Protected WithEvents hdnPname As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnDocErr control.
    '''</summary>
    Protected WithEvents hdnDocErr As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnProjectProcess control.
    '''</summary>
    Protected WithEvents hdnProjectProcess As Global.System.Web.UI.WebControls.HiddenField
End Class

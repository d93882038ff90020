Option Strict On
Option Explicit On

Partial Public Class Finddocuments

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''currentDateString control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lblprjno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblprjno As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblprjname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblprjname As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_to control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_to As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_calsent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_calsent As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_prjno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_prjno As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_contactname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_contactname As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_lvby control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_lvby As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_lstvby control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_lstvby As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblprjno0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblprjno0 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_senton0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_senton0 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblcontact control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblcontact As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_prjname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_prjname As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lbl_to control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_to As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnFind control.
    '''</summary>
    Protected WithEvents btnFind As Global.System.Web.UI.WebControls.Button
End Class

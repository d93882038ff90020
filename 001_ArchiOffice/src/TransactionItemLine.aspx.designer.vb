Option Strict On
Option Explicit On


Partial Public Class TransactionItemLine

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''TransactionDetailFrm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TransactionDetailFrm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''transItemDetailGrd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents transItemDetailGrd As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''amountappliedTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amountappliedTxt As Global.System.Web.UI.WebControls.TextBox
End Class

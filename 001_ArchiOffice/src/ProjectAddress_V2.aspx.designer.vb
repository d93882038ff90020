Option Strict On
Option Explicit On


Partial Public Class ProjectAddress
    Inherits Global.System.Web.UI.Page

    Public Sub New()
    End Sub

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

End Class

Partial Public Class DocHelper

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''iii control.
    '''</summary>
    Protected WithEvents iii As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hdnFURL control.
    '''</summary>
    Protected WithEvents hdnFURL As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnFileHelperMDT control.
    '''</summary>
    Protected WithEvents hdnFileHelperMDT As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnFileUncPath control.
    '''</summary>
    Protected WithEvents hdnFileUncPath As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnLoggedUserId control.
    '''</summary>
    Protected WithEvents hdnLoggedUserId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnArchiOfficeConnection control.
    '''</summary>
    Protected WithEvents hdnArchiOfficeConnection As Global.System.Web.UI.WebControls.HiddenField
End Class

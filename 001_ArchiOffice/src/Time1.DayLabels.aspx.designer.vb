Option Strict On
Option Explicit On


Partial Public Class Time1

    '''<summary>
    '''lblSunday control.
    '''</summary>
    Protected WithEvents lblSunday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblMonday control.
    '''</summary>
    Protected WithEvents lblMonday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTuesday control.
    '''</summary>
    Protected WithEvents lblTuesday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblWednesday control.
    '''</summary>
    Protected WithEvents lblWednesday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblThursday control.
    '''</summary>
    Protected WithEvents lblThursday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFriday control.
    '''</summary>
    Protected WithEvents lblFriday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSaturday control.
    '''</summary>
    Protected WithEvents lblSaturday As Global.System.Web.UI.WebControls.Label


End Class

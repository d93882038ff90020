Partial Public Class ChartDetail

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnDateFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDateFrom As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnDateTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDateTo As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEmp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnEmp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnChargeStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnChargeStatus As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnReimbStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnReimbStatus As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnExclude control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnExclude As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdn_selectedPrincipalCount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdn_selectedPrincipalCount As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''pnlactionstrip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlactionstrip As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lbChartType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbChartType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''preview_chart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents preview_chart As Global.System.Web.UI.DataVisualization.Charting.Chart

    '''<summary>
    '''dateRange control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dateRange As Global.LorleNia.DateTimeRangeSelector

    '''<summary>
    '''txtPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPrincipal As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkPrincipal As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''chkExcludeThisMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkExcludeThisMonth As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''rdlCharge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdlCharge As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rdlReimbursable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdlReimbursable As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''btnSaveFilters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSaveFilters As Global.System.Web.UI.WebControls.Button
End Class

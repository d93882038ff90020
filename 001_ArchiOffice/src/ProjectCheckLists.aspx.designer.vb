Partial Public Class ProjectCheckLists

	'''<summary>
	'''Head1 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

	'''<summary>
	'''form1 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

	'''<summary>
	'''chkUseTFT control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents chkUseTFT As Global.System.Web.UI.WebControls.CheckBox

	'''<summary>
	'''chkUseCompProg control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents chkUseCompProg As Global.System.Web.UI.WebControls.CheckBox

	'''<summary>
	'''lnkSave control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

	'''<summary>
	'''lnkRefresh control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton

	'''<summary>
	'''lnkLoad control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents lnkLoad As Global.System.Web.UI.WebControls.LinkButton

	'''<summary>
	'''gridCheckListTop control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents gridCheckListTop As Global.System.Web.UI.WebControls.GridView

	'''<summary>
	'''lblTotBudHrs control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents lblTotBudHrs As Global.System.Web.UI.WebControls.Label

	'''<summary>
	'''lblTotTaskBudHrs control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents lblTotTaskBudHrs As Global.System.Web.UI.WebControls.Label

	'''<summary>
	'''lblTotActHrs control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents lblTotActHrs As Global.System.Web.UI.WebControls.Label

	'''<summary>
	'''hdnBufferState control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents hdnBufferState As Global.System.Web.UI.WebControls.HiddenField

	'''<summary>
	'''pnlCheckListsBottom control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents pnlCheckListsBottom As Global.System.Web.UI.WebControls.Panel

	'''<summary>
	'''hdnSelectedPhaseId control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents hdnSelectedPhaseId As Global.System.Web.UI.WebControls.HiddenField

	'''<summary>
	'''hndParentId control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents hndParentId As Global.System.Web.UI.WebControls.HiddenField

	'''<summary>
	'''sysInfocontainer control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents sysInfocontainer As Global.System.Web.UI.WebControls.Panel

	'''<summary>
	'''sysDecimalSeperator control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents sysDecimalSeperator As Global.System.Web.UI.WebControls.HiddenField

	'''<summary>
	'''sysGroupSeperator control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents sysGroupSeperator As Global.System.Web.UI.WebControls.HiddenField

	'''<summary>
	'''sysTestValue control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents sysTestValue As Global.System.Web.UI.WebControls.HiddenField

	'''<summary>
	'''sysSymbol control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents sysSymbol As Global.System.Web.UI.WebControls.HiddenField
End Class

Partial Public Class ChecklistTaskSearch

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PanelTop control.
    '''</summary>
    Protected WithEvents PanelTop As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label7 control.
    '''</summary>
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Button1 control.
    '''</summary>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button2 control.
    '''</summary>
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlmain control.
    '''</summary>
    Protected WithEvents pnlmain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''panelChklistSearch1 control.
    '''</summary>
    Protected WithEvents panelChklistSearch1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblProj control.
    '''</summary>
    Protected WithEvents lblProj As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtproject_number_ft control.
    '''</summary>
    Protected WithEvents txtproject_number_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtproject_Name_ft control.
    '''</summary>
    Protected WithEvents txtproject_Name_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblPrjType control.
    '''</summary>
    Protected WithEvents lblPrjType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel5 control.
    '''</summary>
    Protected WithEvents Panel5 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chkflag_billable_ft control.
    '''</summary>
    Protected WithEvents chkflag_billable_ft As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkflag_rfp_ft control.
    '''</summary>
    Protected WithEvents chkflag_rfp_ft As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkflag_internal_ft control.
    '''</summary>
    Protected WithEvents chkflag_internal_ft As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtproject_type_id_ft control.
    '''</summary>
    Protected WithEvents txtproject_type_id_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProjPhase control.
    '''</summary>
    Protected WithEvents lblProjPhase As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtphase_name_ft control.
    '''</summary>
    Protected WithEvents txtphase_name_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProjStatus control.
    '''</summary>
    Protected WithEvents lblProjStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtstatus control.
    '''</summary>
    Protected WithEvents txtstatus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label17 control.
    '''</summary>
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label9 control.
    '''</summary>
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtbudget_start_date control.
    '''</summary>
    Protected WithEvents txtbudget_start_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtbudget_hours control.
    '''</summary>
    Protected WithEvents txtbudget_hours As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label8 control.
    '''</summary>
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label10 control.
    '''</summary>
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtbudget_complete_date control.
    '''</summary>
    Protected WithEvents txtbudget_complete_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtbudget_amount control.
    '''</summary>
    Protected WithEvents txtbudget_amount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Panel2 control.
    '''</summary>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label12 control.
    '''</summary>
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label13 control.
    '''</summary>
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_actual_start_date control.
    '''</summary>
    Protected WithEvents txtclc_actual_start_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtclc_actual_hours control.
    '''</summary>
    Protected WithEvents txtclc_actual_hours As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label15 control.
    '''</summary>
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label16 control.
    '''</summary>
    Protected WithEvents Label16 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_actual_complete_date control.
    '''</summary>
    Protected WithEvents txtclc_actual_complete_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtclc_actual_amount control.
    '''</summary>
    Protected WithEvents txtclc_actual_amount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Panel3 control.
    '''</summary>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label18 control.
    '''</summary>
    Protected WithEvents Label18 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label19 control.
    '''</summary>
    Protected WithEvents Label19 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_variance_start_date control.
    '''</summary>
    Protected WithEvents txtclc_variance_start_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label26 control.
    '''</summary>
    Protected WithEvents Label26 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label25 control.
    '''</summary>
    Protected WithEvents Label25 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_variance_hours control.
    '''</summary>
    Protected WithEvents txtclc_variance_hours As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label20 control.
    '''</summary>
    Protected WithEvents Label20 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label21 control.
    '''</summary>
    Protected WithEvents Label21 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_variance_complete_date control.
    '''</summary>
    Protected WithEvents txtclc_variance_complete_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtclc_variance_amount control.
    '''</summary>
    Protected WithEvents txtclc_variance_amount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Panel4 control.
    '''</summary>
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label22 control.
    '''</summary>
    Protected WithEvents Label22 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_percent_complete_actual control.
    '''</summary>
    Protected WithEvents txtclc_percent_complete_actual As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label24 control.
    '''</summary>
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_percent_complete_estimated control.
    '''</summary>
    Protected WithEvents txtclc_percent_complete_estimated As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTask control.
    '''</summary>
    Protected WithEvents lblTask As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txttask control.
    '''</summary>
    Protected WithEvents txttask As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTaskType control.
    '''</summary>
    Protected WithEvents lblTaskType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtdescription_ft control.
    '''</summary>
    Protected WithEvents txtdescription_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCmpltBy control.
    '''</summary>
    Protected WithEvents lblCmpltBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcompleted_by_id control.
    '''</summary>
    Protected WithEvents txtcompleted_by_id As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblRespUser control.
    '''</summary>
    Protected WithEvents lblRespUser As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtuser_id_ft control.
    '''</summary>
    Protected WithEvents txtuser_id_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblRespCntct control.
    '''</summary>
    Protected WithEvents lblRespCntct As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcontact_id_ft control.
    '''</summary>
    Protected WithEvents txtcontact_id_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDescr control.
    '''</summary>
    Protected WithEvents lblDescr As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txttask_comment control.
    '''</summary>
    Protected WithEvents txttask_comment As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblExample control.
    '''</summary>
    Protected WithEvents lblExample As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hdncompleted_by_id control.
    '''</summary>
    Protected WithEvents hdncompleted_by_id As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdncontact_id_ft control.
    '''</summary>
    Protected WithEvents hdncontact_id_ft As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnuser_id_ft control.
    '''</summary>
    Protected WithEvents hdnuser_id_ft As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnproject_type_id control.
    '''</summary>
    Protected WithEvents hdnproject_type_id As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''panel6 control.
    '''</summary>
    Protected WithEvents panel6 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnextend control.
    '''</summary>
    Protected WithEvents btnextend As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnreduce control.
    '''</summary>
    Protected WithEvents btnreduce As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnsearch control.
    '''</summary>
    Protected WithEvents btnsearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''crInfocontainer control.
    '''</summary>
    Protected WithEvents crInfocontainer As Global.System.Web.UI.WebControls.Panel
End Class

Partial Public Class SubmittalsSearch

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
    '''leftPanelSubmittalssSearch control.
    '''</summary>
    Protected WithEvents leftPanelSubmittalssSearch As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblProjNo control.
    '''</summary>
    Protected WithEvents lblProjNo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblProjnm control.
    '''</summary>
    Protected WithEvents lblProjnm As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtproject_number_ft control.
    '''</summary>
    Protected WithEvents txtproject_number_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtproject_name_ft control.
    '''</summary>
    Protected WithEvents txtproject_name_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblContact control.
    '''</summary>
    Protected WithEvents lblContact As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcontact_id_ft control.
    '''</summary>
    Protected WithEvents txtcontact_id_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCSI control.
    '''</summary>
    Protected WithEvents lblCSI As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcsi_nrI control.
    '''</summary>
    Protected WithEvents txtcsi_nrI As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDesc control.
    '''</summary>
    Protected WithEvents lblDesc As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_event_description control.
    '''</summary>
    Protected WithEvents txtclc_event_description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblResp control.
    '''</summary>
    Protected WithEvents lblResp As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtresponsible_user_id control.
    '''</summary>
    Protected WithEvents txtresponsible_user_id As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblReffTo control.
    '''</summary>
    Protected WithEvents lblReffTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtreffered_to control.
    '''</summary>
    Protected WithEvents txtreffered_to As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''hdncontact_id_ft control.
    '''</summary>
    Protected WithEvents hdncontact_id_ft As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''rightPanelSubmittalssSearch control.
    '''</summary>
    Protected WithEvents rightPanelSubmittalssSearch As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblSubNo control.
    '''</summary>
    Protected WithEvents lblSubNo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSubType control.
    '''</summary>
    Protected WithEvents lblSubType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSubStatus control.
    '''</summary>
    Protected WithEvents lblSubStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtsubmittal_nr control.
    '''</summary>
    Protected WithEvents txtsubmittal_nr As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtsubmittal_type_id_ft control.
    '''</summary>
    Protected WithEvents txtsubmittal_type_id_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtstatus_id_ft control.
    '''</summary>
    Protected WithEvents txtstatus_id_ft As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblColorSel control.
    '''</summary>
    Protected WithEvents lblColorSel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcolor_selected control.
    '''</summary>
    Protected WithEvents txtcolor_selected As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblMatSel control.
    '''</summary>
    Protected WithEvents lblMatSel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtmaterial_selected control.
    '''</summary>
    Protected WithEvents txtmaterial_selected As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblDate control.
    '''</summary>
    Protected WithEvents lblDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRec control.
    '''</summary>
    Protected WithEvents lblRec As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRet control.
    '''</summary>
    Protected WithEvents lblRet As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRef control.
    '''</summary>
    Protected WithEvents lblRef As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRetToGC control.
    '''</summary>
    Protected WithEvents lblRetToGC As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtclc_event_date control.
    '''</summary>
    Protected WithEvents txtclc_event_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtdate_returned control.
    '''</summary>
    Protected WithEvents txtdate_returned As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtdate_referred control.
    '''</summary>
    Protected WithEvents txtdate_referred As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtdate_returned_to_gc control.
    '''</summary>
    Protected WithEvents txtdate_returned_to_gc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblPlanned control.
    '''</summary>
    Protected WithEvents lblPlanned As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtplanned_submittal_date control.
    '''</summary>
    Protected WithEvents txtplanned_submittal_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblSubBy control.
    '''</summary>
    Protected WithEvents lblSubBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtsubmitted_by control.
    '''</summary>
    Protected WithEvents txtsubmitted_by As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblComments control.
    '''</summary>
    Protected WithEvents lblComments As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcomments control.
    '''</summary>
    Protected WithEvents txtcomments As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblCrtDate control.
    '''</summary>
    Protected WithEvents lblCrtDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drscreate_date control.
    '''</summary>
    Protected WithEvents drscreate_date As Global.LorleNia.DateTimeRangeSelector

    '''<summary>
    '''lblModifDt control.
    '''</summary>
    Protected WithEvents lblModifDt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drsmodify_date control.
    '''</summary>
    Protected WithEvents drsmodify_date As Global.LorleNia.DateTimeRangeSelector

    '''<summary>
    '''lblCrtBy control.
    '''</summary>
    Protected WithEvents lblCrtBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtcreated_by_id control.
    '''</summary>
    Protected WithEvents txtcreated_by_id As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblModifBy control.
    '''</summary>
    Protected WithEvents lblModifBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtmodified_by_id control.
    '''</summary>
    Protected WithEvents txtmodified_by_id As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''panel2 control.
    '''</summary>
    Protected WithEvents panel2 As Global.System.Web.UI.WebControls.Panel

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
End Class

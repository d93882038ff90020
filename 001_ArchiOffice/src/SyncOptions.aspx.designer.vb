Partial Public Class SyncOptions

    '''<summary>
    '''syncoptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents syncoptions As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlsyncchkoptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlsyncchkoptions As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lbl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkcontacts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkcontacts As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkemails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkemails As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Label2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkevents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkevents As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''pnlsyncmsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlsyncmsg As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hdnissyncenable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnissyncenable As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnhdnArchiOfficeConnection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnhdnArchiOfficeConnection As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnUserId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnUserId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnaction control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnaction As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnactionID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnactionID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdncontext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdncontext As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnistwoway control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnistwoway As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hndServerTimeInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hndServerTimeInfo As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnLoggedUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnLoggedUser As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnexports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnexports As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnattachments_contact control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnattachments_contact As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnattachments_event control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnattachments_event As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnattachments_email control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnattachments_email As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnappPath control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnappPath As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdncontactSyncID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdncontactSyncID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdneventSyncID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdneventSyncID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnmailSyncID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnmailSyncID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnapp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnapp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdncontact control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdncontact As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnevent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnevent As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnemail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnemail As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdntask control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntask As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnpost control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnpost As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnnote control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnnote As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdndeleted control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdndeleted As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnLastSyncContacts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnLastSyncContacts As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnLastSyncEvents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnLastSyncEvents As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnLastSyncEmails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnLastSyncEmails As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnContactSyncApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnContactSyncApp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEventSyncApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnEventSyncApp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnEmailSyncApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnEmailSyncApp As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnSyncFolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnSyncFolder As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnFlagUploadAttachments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnFlagUploadAttachments As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnSyncUtilityMDT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnSyncUtilityMDT As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnAutoArchiveMails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnAutoArchiveMails As Global.System.Web.UI.WebControls.HiddenField
End Class

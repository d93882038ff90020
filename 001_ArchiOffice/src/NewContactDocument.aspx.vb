' Declares the server controls and per-request fields behind an ASP.NET Web Forms page whose
' markup holds tree views, panels, a contacts grid, a file upload and many hidden fields. Every
' control field is declared WithEvents, so any method with a Handles clause naming one of them is
' wired to that control's events. The hidden fields carry their values out to the browser and back
' with each postback, which lets state survive between requests. The remaining fields are ordinary
' instance fields that start over with each new page instance.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Web.UI

Partial Public Class NewContactDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET fills these fields from controls in the markup whose IDs match the field names, so
    ''' renaming a field without changing the markup ID leaves the field Nothing at run time.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblDocIsUnsaved As Global.System.Web.UI.WebControls.Label
    Protected WithEvents panelquickdocs As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tv_quickdocs As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents panelalldocs As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents panelattach As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnl_selectfolder As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents rb_attachfolders As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents imgAttachmentInfo As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Pnl_selectsource As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btn_view As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnLanchDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents txt_pathdesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnl_document_date_time As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents rd_Dateoption As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents projectdet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnl_Assigned_Project As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txt_Project_Number As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_Project_Name As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Pnl_Assigned_Contacts As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkAddContact As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A DataGrid shows rows only after a data source is set and DataBind is called; it keeps its
    ''' rendered rows across postbacks through view state.
    ''' </summary>
    Protected WithEvents grd_Contacts As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnl_assigned_notebook As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txt_assigned_notebook As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnl_title_date As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txt_title As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_date As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSequenceNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSequenceNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt_Description As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chk_Filter As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txt_filter_title As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlOperator As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtContains As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlTypeFilter As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents txt_filter As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btn_create As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btn_cancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents tvProjectStructure As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ddlprojectContact As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnContactSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnAddAllContact As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnAddContact As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnOkInfo As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' The posted file from this control can only be read during the postback that submits it; on
    ''' later requests it holds no file.
    ''' </summary>
    Protected WithEvents fileUploaddocument As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnNoDocExists As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' HiddenField values are posted back with the form, so a value set here or by client script
    ''' before submit can be read on the next request. Values are strings, so flags and numbers
    ''' stored in them must be converted when read.
    ''' </summary>
    Protected WithEvents gettabname As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDocPath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDocType As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_contact As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_Project_Number As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_Project_Name As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnTabSelected As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsGeneralFolder As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnUnsaved As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnRadioAttachType As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAttachmentDocPath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFlagRequireData As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCallFrom As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsAssignedContact As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnChekDialogState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDateoption As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnNodePath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnLoadSelectedProjectStructure As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedNodeParentId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsSystemDoc As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCheckUniqueDocforProject As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFileUncPath As Global.System.Web.UI.WebControls.HiddenField

#Region "variable declaration"
    ''' <summary>
    ''' A new Page instance is built for every request, so this DataSet and the DataTables below
    ''' start empty each time and anything loaded into them is lost when the request ends.
    ''' </summary>
    Dim dataset As New DataSet
    ''' <summary>
    ''' Starts as Nothing, so any member call on it before it is assigned throws a
    ''' NullReferenceException.
    ''' </summary>
    Dim sqlnative As SQLNative
    ''' <summary>
    ''' Both SQL string fields start empty rather than Nothing, so string comparisons and
    ''' concatenation on them work without a null check.
    ''' </summary>
    Dim sql_data As String = String.Empty
    Dim dtContact As New DataTable
    Dim ls_sql As String = ""
    Dim dtUNCPath As New DataTable

#End Region

    ''' <summary>
    ''' In VB the field initializers above run after the base Page constructor and before this body,
    ''' so the DataSet, DataTables and strings are already created when the body starts.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Event"
#End Region

End Class

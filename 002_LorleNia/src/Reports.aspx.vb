' Declares the server-side half of an ASP.NET Web Forms page: the Page subclass, one protected
' WithEvents field per markup control, two private per-request fields, and a parameterless
' constructor. The page framework fills each control field from the markup control with the same
' ID, so the names here must match those IDs exactly. The fields are the shared state any page
' logic would read and write during a request. Because System.Web.Mail and System.Net.Mail are
' both imported, an unqualified MailMessage would be ambiguous and needs a namespace prefix.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Web.Mail
Imports System.Object
Imports System.Web.SessionState
Imports System.Web.Configuration
Imports System.Net.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Security.Cryptography
Imports LorleNia.YTD.ReportingCenter

Public Partial Class Reports
    Inherits Page

    ''' <summary>
    ''' Protected rather than private so the class compiled from the markup, which inherits this
    ''' one, can assign it; WithEvents lets methods attach to control events with Handles clauses.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Renaming any of these fields without also changing the matching markup ID leaves the field
    ''' Nothing at run time and breaks any Handles clause that names it.
    ''' </summary>
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents tvStandardReports As System.Web.UI.WebControls.TreeView
    ''' <summary>
    ''' A DataGrid and, further down, a GridView are both declared; they raise different event sets,
    ''' so handlers written for one do not carry over to the other.
    ''' </summary>
    Protected WithEvents gridCustomReports As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ddCustomReports As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblReportName As System.Web.UI.WebControls.Label
    Protected WithEvents txtDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgPreview As System.Web.UI.WebControls.Image
    Protected WithEvents divDisplayDetails As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblDisplayDetails As System.Web.UI.WebControls.Label
    Protected WithEvents divSortControls As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblSortBy As System.Web.UI.WebControls.Label
    Protected WithEvents chkEmployee As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblEmployee As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpRole As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkPageBreak As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkServiceType As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblServiceType As System.Web.UI.WebControls.Label
    Protected WithEvents chkProject As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblProject As System.Web.UI.WebControls.Label
    Protected WithEvents ddProject As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkPhase As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblPhase As System.Web.UI.WebControls.Label
    Protected WithEvents chkJobCode As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblJobCode As System.Web.UI.WebControls.Label
    Protected WithEvents chkExpenseType As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblExpenseType As System.Web.UI.WebControls.Label
    Protected WithEvents lblSortddOne As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each label, checkbox and dropdown here is a separate field; nothing in this class links a
    ''' checkbox to the control beside it, so any such pairing must be done in page logic.
    ''' </summary>
    Protected WithEvents firstSortDD As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkAddressToUse As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblAddressToUse As System.Web.UI.WebControls.Label
    Protected WithEvents gridAddressToUse As System.Web.UI.WebControls.GridView
    Protected WithEvents lblDropDownOne As System.Web.UI.WebControls.Label
    Protected WithEvents ddOne As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDropDownTwo As System.Web.UI.WebControls.Label
    Protected WithEvents ddTwo As System.Web.UI.WebControls.DropDownList
    Protected WithEvents divBottom As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblRecordsInclude As System.Web.UI.WebControls.Label
    Protected WithEvents lblAsOf As System.Web.UI.WebControls.Label
    Protected WithEvents txtASOFDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkShowHide As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblShowHide As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectStatus As System.Web.UI.WebControls.Label
    Protected WithEvents ddProjectStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDateRange As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A project-defined control type rather than a System.Web one; it must resolve through the
    ''' imported namespaces or the project's own namespace.
    ''' </summary>
    Protected WithEvents drsstart_date_ft As DateTimeRangeSelector
    Protected WithEvents chkUseCurrentFoundSet As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents lblRecordCount As System.Web.UI.WebControls.Label
    Protected WithEvents div2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOutputFormat As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' These four are independent RadioButton fields; whether choosing one clears the others
    ''' depends on their GroupName, not on anything in this class.
    ''' </summary>
    Protected WithEvents rdbPDF As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbRTF As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbExport As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbViewer As System.Web.UI.WebControls.RadioButton
    Protected WithEvents btnSaveReport As System.Web.UI.WebControls.Button
    Protected WithEvents btnRunReport As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' HiddenField values travel to the browser and return on postback, so client script can change
    ''' them before the server reads them.
    ''' </summary>
    Protected WithEvents hiddenDescriptionOldValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlSaveCustomReport As System.Web.UI.WebControls.Panel
    Protected WithEvents lblCustomName As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomName As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSharedReport As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSaveCustomReport As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelCustomReport As System.Web.UI.WebControls.Button
    Protected WithEvents hdnCustomReportName As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFlagPublic As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Like the other hidden fields, it keeps its value across postbacks through the posted form
    ''' and view state.
    ''' </summary>
    Protected WithEvents VScrollPos As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnRunReport As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSaveModify As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnShowChkShared As System.Web.UI.WebControls.HiddenField
    Protected WithEvents crInfocontainer As System.Web.UI.WebControls.Panel
    Protected WithEvents AODateFormat As System.Web.UI.WebControls.HiddenField

#Region "Variables"
    ''' <summary>
    ''' Class-level Dim is Private; since a new page object is built for every request, this table
    ''' starts empty each time and keeps nothing across postbacks unless it is stored elsewhere.
    ''' </summary>
    Dim dt_CurrentSearchtable As New DataTable
    ''' <summary>
    ''' Also rebuilt on every request, so a value set during one postback is gone by the next.
    ''' </summary>
    Dim fstrSearchTableName As String = String.Empty
#End Region

    ''' <summary>
    ''' Public and parameterless so the page framework can construct the page; VB runs the two field
    ''' initializers above inside this constructor, right after the base Page constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

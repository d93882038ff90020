' Declares the server controls of an ASP.NET Web Forms page as protected WithEvents fields, so the
' controls defined in the page markup bind to them by ID and their events can be handled with
' Handles clauses. The controls cover a contacts grid, milestone entry, service grids with hour
' and billing totals, a charts panel, function and profile code grids, a project structure tree,
' and several dialog buttons. Hidden fields carry small values between the browser and the server
' on each postback. The two DataTable fields belong to the page instance.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET assigns each control to the field whose name matches its ID in the markup. If a
    ''' field is renamed without renaming the control ID, the field stays Nothing at run time.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblcurrentform As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlInfo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlInfoprjcontacts As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pncontactsTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents linkbtnAddContacts As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' This is a DataGrid, unlike the GridView controls further down. It raises ItemCommand and
    ''' ItemDataBound rather than RowCommand and RowDataBound, so its handlers use different
    ''' signatures.
    ''' </summary>
    Protected WithEvents gridInfoprjcontacts As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlInfoprjmilestones As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlmilestoneTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkbtnAddMilestones As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The text in these boxes is posted back as a string. Numeric work on it needs parsing, and an
    ''' empty box gives an empty string.
    ''' </summary>
    Protected WithEvents txtTotalAccuredProfit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProfitability As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProfitability As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnRefresh As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Both service grids are GridView controls. They keep their rows in view state between
    ''' postbacks only while view state stays enabled for them.
    ''' </summary>
    Protected WithEvents gridBasicServices As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents gridAdditionalServices As Global.System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' These labels show totals next to the grids. A Label's Text is not posted back, so it keeps a
    ''' server-set value across postbacks only through view state.
    ''' </summary>
    Protected WithEvents lblBCostToDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBBilledToDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBTotalBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblATotTotalHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblATotBudHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblATotOverBudHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlCharts As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents panelChartsContainer As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlSF330 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlFunctionCodes As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlDiscTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents linkbtnAddFunctioncodes As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A LinkButton and an ImageButton are declared for the same section. Each raises its own Click
    ''' postback, so both need handlers if both are shown.
    ''' </summary>
    Protected WithEvents btnAddFunctionCodes As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents gridFunctionCodes As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlProfileCodes As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlExperienceTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkAddProfileCodes As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnAddProfileCodes As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' A HiddenField posts its Value back with every form submit. Client script and server code can
    ''' share state through these fields, and the value is an empty string until something sets it.
    ''' </summary>
    Protected WithEvents HiddenSelectedItem As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenPrev_prj_contact_id As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenContactMemberRole As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenEventStatus As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnproject_id As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridProfileCodes As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlMilestones As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMilestones As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAddAllMilestone As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnAddMilestones As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelMilestone As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' The TreeView posts expanded and selected node state back with the form. hdnNodePath,
    ''' declared below, is a separate string field next to it.
    ''' </summary>
    Protected WithEvents tvProjectStructure As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents grid_active As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents imgInfoActive As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnActive As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btniInactive As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnActiveCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnOkInfo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnCancelDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnLinkDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnBothDoc As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' These hidden fields follow the same round trip. They are read as strings on each postback,
    ''' so any numeric IDs among them must be parsed before use.
    ''' </summary>
    Protected WithEvents hdnPanelToShow As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPnlName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnddlMilestoneName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdntxtMilestoneName As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMilestoneId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnGeneralQV As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnGeneralCharts As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnChekDialogState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnActiveInactive As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDocumentId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnNodePath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContactSortOrderFirst As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContactSortOrderSecond As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAOMode As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' HasFile is False when the form is submitted without a chosen file. The posted file is only
    ''' available in the request that carries it.
    ''' </summary>
    Protected WithEvents uploadPhoto As Global.System.Web.UI.WebControls.FileUpload

    ''' <summary>
    ''' A new empty DataTable with no columns is made for each page object, and ASP.NET creates a
    ''' fresh page object for every request. Any columns or rows added here are therefore lost
    ''' across postbacks unless they are rebuilt or stored elsewhere.
    ''' </summary>
    Dim dtBasic As New DataTable
    Dim dtAddl As New DataTable

    ''' <summary>
    ''' The control fields above are still Nothing when this constructor runs. ASP.NET fills them
    ''' while building the control tree after construction, so control setup belongs in page
    ''' lifecycle events instead.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

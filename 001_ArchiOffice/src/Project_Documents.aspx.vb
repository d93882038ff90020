' Declares the server controls and per-request state of an ASP.NET Web Forms page built on
' System.Web.UI.Page. The page framework binds each Protected WithEvents field to the markup
' control whose ID matches the field name. Renaming either side breaks that binding and leaves the
' field Nothing. WithEvents lets methods of this class attach to control events, such as button
' clicks, through Handles clauses. The two private fields hold working state that is rebuilt with
' every page instance, and the parameterless constructor adds no setup of its own.
Partial Public Class Project_Documents
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field's type must stay compatible with the control type declared in markup under the
    ''' same ID, because the framework assigns the markup control to this field.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents imgDocColorInfo As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lnkSaveNode As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSaveAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkbtnDeleteDocTemplate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAddRoot As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAddChild As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjectFolder As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkOpenProjectFolder As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtTitle As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtContains As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlOperator As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtDocPath As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFolder As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDlgCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ddlDocTemplate As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btndocOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btndocCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnCancelDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnLinkDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnBothDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnRedDocsCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnReddocDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnOkInfo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents txtProjectFolder As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSetProjectFolder As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblPathTip As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnProjectFolderCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnProjectFolderOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnMove As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' This is an HtmlTextArea, not a TextBox web control, so its text is read and written through
    ''' its Value property rather than Text.
    ''' </summary>
    Protected WithEvents taSelecedRowsinfo As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents btnOrpCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnOrpOK As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' HiddenField values are strings posted back with the form. Anything stored in them survives a
    ''' postback only as text, can be altered on the client, and must be parsed again on the server
    ''' before use as a number or path.
    ''' </summary>
    Protected WithEvents hdnNewFolder As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMainParentID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnStoreDocPath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_PrefDocId As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnhasNode As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectFolderPath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnNodePath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsrowSelected As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnGridScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCreateFolder As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDeleteDoc As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' This starts as an empty string for each page instance. ASP.NET creates a new page object per
    ''' request, so a value set during one request is not carried into the next.
    ''' </summary>
    Private treeNodeAdded As String = ""
    ''' <summary>
    ''' This is created with no columns or rows, so columns must be added before any row is. Like
    ''' the string above, it lasts only for the current request unless it is saved elsewhere.
    ''' </summary>
    Private dtDocumentIds As New DataTable

    ''' <summary>
    ''' The body is empty. The two field initializers above run as part of construction, after the
    ''' base Page constructor.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

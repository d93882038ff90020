' Declares the page-level state and server controls for a contact editing web page. This includes
' a SQL text buffer, a DataSet, empty-string fields for contact name and address parts, toolbar
' link buttons, hidden fields, dropdowns and name inputs. The constructor does nothing.
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports ArchiUI
Imports System.Web.UI.WebControls
Partial Class ContactEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET creates a new page object for each request, so these start empty on every request
    ''' and keep nothing between postbacks.
    ''' </summary>
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet

    ''' <summary>
    ''' These start as empty strings rather than Nothing, so reading one before it is assigned
    ''' yields an empty string.
    ''' </summary>
    Dim fs_companies As String = ""
    Dim fs_salutation As String = ""
    Dim fs_firstname As String = ""
    Dim fs_middlename As String = ""
    Dim fs_lastname As String = ""
    Dim fs_address1 As String = ""
    Dim fs_address2 As String = ""
    Dim fs_city As String = ""
    Dim fs_state As String = ""
    Dim fs_country As String = ""

    ''' <summary>
    ''' WithEvents lets Handles clauses attach handlers to these controls; the fields are bound to
    ''' markup controls with matching IDs.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents contact_detail As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtContactNameFull As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_save As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnknew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDuplicate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkdelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkcmd_mylist As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkfind As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkrefind As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkfindall As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ScriptManager_Contact As Global.System.Web.UI.ScriptManager
    Protected WithEvents UpdatePanel_contact As Global.System.Web.UI.UpdatePanel
    Protected WithEvents Hidden_chkbilling As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_chkMailing As Global.System.Web.UI.WebControls.HiddenField

    Protected WithEvents lblresult As Label
    Protected WithEvents hdncurrentID As HiddenField
    Protected WithEvents hdnIDcollection As HiddenField
    Protected WithEvents hdnLogTab As HiddenField
    Protected WithEvents hdnDelContact As HiddenField
    Protected WithEvents hdnDelConatctall As HiddenField
    Protected WithEvents hdnAOMode As HiddenField
    Protected WithEvents ddLabel As DropDownList
    Protected WithEvents ddEnvelope As DropDownList
    Protected WithEvents lblFN As Label
    ''' <summary>
    ''' HtmlInputText fields are plain HTML inputs running at the server, so their contents are read
    ''' through Value, not Text.
    ''' </summary>
    Protected WithEvents txtFirstName As HtmlInputText
    Protected WithEvents LblMI As Label
    Protected WithEvents txtMiddleName As HtmlInputText
    Protected WithEvents LblLN As Label
    Protected WithEvents txtLastName As HtmlInputText
#Region ""

#End Region

    ''' <summary>
    ''' The implicit MyBase.New call still runs the Page base constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

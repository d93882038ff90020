' Declares a web page's server controls and the private fields for slip data, which start out
' empty on every request.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web
Imports System.Data.SqlClient

Imports System.Security

Imports System.Drawing

Partial Public Class TEDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets event handlers attach to these controls through Handles clauses without
    ''' wiring them up by hand.
    ''' </summary>
    Protected WithEvents TeDeailForm As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Main As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmdAddUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Div_EditableFields As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlTextFields As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgSlipstatus As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblTEStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlApprovedcontrols As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkrequireApproval As Global.System.Web.UI.WebControls.CheckBox

    ''' <summary>
    ''' Starts as Nothing, so code that reads the table or row before it is filled must check for
    ''' Nothing first.
    ''' </summary>
    Private _slipDetail As DataTable = Nothing
    Private _row As DataRow = Nothing
    ''' <summary>
    ''' Defaults to True. ASP.NET builds a new page object for each request, so this value does not
    ''' carry over between postbacks by itself.
    ''' </summary>
    Private _istime As Boolean = True

    Private _slipID As String

    Private _timeexpenseObj As Time_Expense
    ''' <summary>
    ''' At class level, Dim makes this field private like the ones above. It starts as False on
    ''' every request.
    ''' </summary>
    Dim _slipinselectdindexchanged As Boolean = False

    ''' <summary>
    ''' The field initializers run before this empty constructor body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

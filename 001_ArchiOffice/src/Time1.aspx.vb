' Declares the server controls and working fields of a Web Forms page class, written as a partial
' class. ASP.NET assigns each WithEvents field the markup control whose ID matches, which lets
' Handles clauses attach to its events. A new page object is built for each request, so these
' fields start over every time.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Math
Imports System.Web
Imports System

Partial Public Class Time1
    Inherits System.Web.UI.Page

    Protected WithEvents TimeCard As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' HiddenField values travel in the posted form, so what is kept here survives a postback only
    ''' by round-tripping through the browser.
    ''' </summary>
    Protected WithEvents hdnBufferState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Lbl_Emp As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddEmployee As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Hidden_Tax2 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hiddenusertaskfortask As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hiddentask As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnumber As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents pname As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtTEWeek_HdenValue As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnOldPhaseID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents cmdOneDay As Global.System.Web.UI.WebControls.Button
    Protected WithEvents crInfocontainer As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents CrSymbol As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrDecimalSeperator As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrGroupSeperator As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents crTestValue As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents AODateFormat As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' These instance fields hold nothing across postbacks, because each request gets a fresh page
    ''' object.
    ''' </summary>
    Dim dt As DataTable = Nothing
    Dim dr As DataRow = Nothing
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet
    Dim _Hours As Double

    ''' <summary>
    ''' Field initializers, such as the new DataSet, run inside this constructor before its empty
    ''' body.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

' A report renderer, not rebuilt: a plain managed stand-in with the called types and members only,
' so the report jobs run. This file: CrystalDecisions.Web.CrystalReportViewer, a WebControl that
' renders its ReportDocument as HTML (report name, selection formula, parameters, connection).
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CrystalDecisions.Web

    Public Enum ToolPanelViewType
        None = 0
        ParameterPanel = 1
        GroupTree = 2
    End Enum

    Public Class NavigateEventArgs
        Inherits EventArgs
        Public Property CurrentPageNumber As Integer
        Public Property NewPageNumber As Integer
    End Class

    Public Class ViewerEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub NavigateEventHandler(ByVal source As Object, ByVal e As NavigateEventArgs)
    Public Delegate Sub RefreshEventHandler(ByVal source As Object, ByVal e As ViewerEventArgs)

    <ToolboxData("<{0}:CrystalReportViewer runat=server></{0}:CrystalReportViewer>")>
    Public Class CrystalReportViewer
        Inherits WebControl

        Public Event Navigate As NavigateEventHandler
        Public Event ReportRefresh As RefreshEventHandler

        Private m_zoom As Integer = 100

        Public Property ReportSource As Object
        Public Property DisplayToolbar As Boolean = True
        Public Property DisplayStatusbar As Boolean = True
        Public Property HasPrintButton As Boolean = True
        Public Property HasExportButton As Boolean = True
        Public Property HasDrillUpButton As Boolean = True
        Public Property HasDrilldownTabs As Boolean = True
        Public Property HasRefreshButton As Boolean = True
        Public Property HasSearchButton As Boolean = True
        Public Property HasGotoPageButton As Boolean = True
        Public Property HasPageNavigationButtons As Boolean = True
        Public Property HasZoomFactorList As Boolean = True
        Public Property EnableDrillDown As Boolean = True
        Public Property ToolPanelView As ToolPanelViewType

        Public Sub Zoom(ByVal percent As Integer)
            m_zoom = percent
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ''' <summary>
        ''' Unlike the real viewer, which draws an interactive report page with toolbar and panels,
        ''' this stub writes only the HTML-encoded text of doc.Describe inside a pre block. It
        ''' ignores every Display, Has and Enable flag and ToolPanelView, and turns the Zoom percent
        ''' into a CSS zoom value.
        ''' </summary>
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim doc = TryCast(ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
            If doc Is Nothing OrElse Not doc.IsLoaded Then
                writer.Write("<p class=""report-empty"">No report is loaded.</p>")
                Return
            End If
            writer.Write("<pre class=""report"" style=""zoom:" & m_zoom & "%"">")
            writer.Write(HttpUtility.HtmlEncode(doc.Describe("")))
            writer.Write("</pre>")
        End Sub

        Protected Overridable Sub OnNavigate(ByVal e As NavigateEventArgs)
            RaiseEvent Navigate(Me, e)
        End Sub

        Protected Overridable Sub OnReportRefresh(ByVal e As ViewerEventArgs)
            RaiseEvent ReportRefresh(Me, e)
        End Sub
    End Class

End Namespace

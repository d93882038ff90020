' Provides a from/to date picker backed by a named-range dropdown and two text boxes. When read,
' the date properties parse the text boxes; when set, they store into fields, and each setter
' reruns Page_Load so the boxes show the change at once. During Init, Page_Load is also attached
' to the page's PreLoad, so a named range's dates are written before the page's own Load and then
' again on the control's Load.
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI

Partial Public Class DateTimeRangeSelector
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Hold the last dates set or computed. Page_Load copies them into the text boxes, but the
    ''' getters read the boxes, not these fields.
    ''' </summary>
    Dim _fromeDate As Date?
    Dim _toDate As Date?
    Dim _ddRange As String

    Public Property ddRange As String
        Get
            _ddRange = ddlrange.SelectedItem.Value
            Return _ddRange
        End Get

        Set(value As String)
            ' When no item matches, FindByValue returns Nothing and the resulting exception is
            ' swallowed, but the value is still stored below.
            Try
                ddlrange.SelectedIndex = -1
                ddlrange.Items.FindByValue(value).Selected = True
            Catch ex As Exception

            End Try

            _ddRange = value
            ' A named range shows its dates at once, as the date setters show theirs.
            Page_Load(Nothing, Nothing)
        End Set
    End Property

    Public Property FromDate As Date?
        Get
            Try
                ' Empty text, or text that fails to parse, yields Nothing, because the getter then
                ' ends without a Return.
                If Not String.IsNullOrEmpty(txtfromdate.Text) Then
                    _fromeDate = Date.Parse(gf_ConvertToSystemDate(txtfromdate.Text))
                    Return _fromeDate
                End If
            Catch ex As Exception
                _fromeDate = Nothing
            End Try
        End Get
        Set(value As Date?)

            If Not _fromeDate.HasValue Then
                _fromeDate = New Date
            End If

            ' A value that parses is stored, and anything else clears the field. If the dropdown
            ' holds a named range, the Page_Load call replaces this value with the range's dates.
            Dim myTest As Boolean = Date.TryParse(value, _fromeDate)

            If Not myTest Then
                _fromeDate = Nothing
            Else
                _fromeDate = value
            End If

            Page_Load(Nothing, Nothing)
        End Set
    End Property

    Public Property ToDate As Date?
        Get
            Try
                If Not String.IsNullOrEmpty(txttodate.Text) Then
                    _toDate = Date.Parse(gf_ConvertToSystemDate(txttodate.Text))
                    Return _toDate
                End If
            Catch ex As Exception
                _toDate = Nothing
            End Try

        End Get
        Set(value As Date?)
            If Not _toDate.HasValue Then
                _toDate = New Date
            End If

            ' Follows the same rule as FromDate: a parsed value is stored, otherwise the field is
            ' cleared, and a named range then overrides it.
            Dim myTest As Boolean = Date.TryParse(value, _toDate)

            If Not myTest Then
                _toDate = Nothing
            Else
                _toDate = value
            End If

            Page_Load(Nothing, Nothing)
        End Set
    End Property

    Public WriteOnly Property PostBackRequired As Boolean
        Set(value As Boolean)
            ' The Boolean is written as its text, True or False.
            Me.txtPostback.Text = value
        End Set
    End Property

    ' The page loads before its controls: a named range's dates are there for the page's own Load too.
    Private Sub DateTimeRangeSelector_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        AddHandler Page.PreLoad, AddressOf Page_Load
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A named range gives its dates by its name, as gp_selStaticDate computes them.
        If ddlrange.SelectedValue <> "-None-" AndAlso ddlrange.SelectedValue <> "Custom" Then
            ' -None- and Custom leave the fields as they were set. Any other value is a range name
            ' whose dates overwrite both fields.
            Dim lFrom, lTo As DateTime
            gp_selStaticDate(ddlrange.SelectedValue, lFrom, lTo)
            _fromeDate = lFrom
            _toDate = lTo
        End If
        ' A box is written only when its field has a value, in the current culture's short date
        ' format, so a cleared field leaves its box unchanged.
        If _fromeDate.HasValue Then
            txtfromdate.Text = _fromeDate.Value.ToShortDateString
        End If

        If _toDate.HasValue Then
            txttodate.Text = _toDate.Value.ToShortDateString
        End If
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    Public Enum DateType
        FromDate
        ToDate
        Both
    End Enum

    Public Sub lf_SetTextBoxDate(dateKind As DateType, value As String)
        ' Both is not handled here, so it changes neither box, whereas lf_Clear does handle it.
        If dateKind = DateType.ToDate Then
            txttodate.Text = value
        ElseIf dateKind = DateType.FromDate Then
            txtfromdate.Text = value
        End If
    End Sub

    Public Sub lf_Clear(dateKind As DateType)
        If dateKind = DateType.ToDate Then
            txttodate.Text = ""
        ElseIf dateKind = DateType.FromDate Then
            txtfromdate.Text = ""
        ElseIf dateKind = DateType.Both Then
            txtfromdate.Text = ""
            txttodate.Text = ""
        End If
    End Sub
End Class

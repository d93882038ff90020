Imports System.Text.RegularExpressions

Partial Public Class BillingTests

    <Fact>
    Public Sub OptionsFrm_ViewDraft_HandsTheDraftToTheReportCenter()
        Dim project = NewProject("B-3040", True, 80D)
        Dim b = Options(Generate(Start(), project), project).Get("Billing/OptionsFrm.aspx")
        b.Post("Billing/OptionsFrm.aspx", "ViewDraftBtn=ViewDraftBtn")
        Dim open As Match = Regex.Match(b.Html, "window\.open\('\.\./Main/ReportCenter\.aspx\?LoadApp=BULKINVOICE&InvoiceNos=(INV_NUMS_[^']*)'")
        Assert.True(open.Success, b.Html)
        Assert.Equal(CStr(_f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)), CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(1).Value)))
    End Sub
End Class

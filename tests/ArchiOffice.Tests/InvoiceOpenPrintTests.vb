Imports System.Text.RegularExpressions

Partial Public Class BillingTests

    <Fact>
    Public Sub BillingSearch_FoundInvoice_OpensFromItsRow()
        ' A project numbered B-3060 whose slips amount to 75.
        Dim project = NewProject("B-3060", True, 75D)
        Dim b = Generate(Start(), project)
        OnDraft(b, project, "btnFinalizeInvoice")
        Dim number As String = _f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0", project).ToString()
        b.Get("Search/BillingSearch.aspx?Page=Billing")
        b.Post("Search/BillingSearch.aspx?Page=Billing", "txtinvoice_number=" & number, "btnsearch=btnsearch")
        ' The row's window.open call is HTML-encoded in the page: &#39; for the quotes and &amp;
        ' between query pairs. Group 1 captures the InvoiceDetail address up to the closing &#39;.
        Dim open As Match = Regex.Match(b.Html, "window\.open\(&#39;\.\./(Billing/InvoiceDetail\.aspx\?[^&]*(?:&amp;[^&]*)*)&#39;")
        Assert.True(open.Success, b.Html)
        ' Decoding turns &amp; back into & before the request.
        b.Get(Net.WebUtility.HtmlDecode(open.Groups(1).Value))
        Assert.True(b.Status = 200, b.Html)
        ' The detail page shows the searched number as an input's value.
        Assert.Contains("value=""" & number & """", b.Html)
    End Sub
End Class

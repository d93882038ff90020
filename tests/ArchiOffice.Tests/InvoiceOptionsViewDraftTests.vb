Imports System.Text.RegularExpressions

Partial Public Class BillingTests

    <Fact>
    Public Sub OptionsFrm_ViewDraft_HandsTheDraftToTheReportCenter()
        Dim project = NewProject("B-3040", True, 80D)
        Dim b = Options(Generate(Start(), project), project).Get("Billing/OptionsFrm.aspx")
        ' A list still stored under the user's 7th key: the draft's list goes under the 8th.
        Dim key As String = "INV_NUMS_" & CType(_f.Scalar("SELECT user_id FROM user_table WHERE user_logon = 'Admin'"), Guid).ToString() & "_"
        ' Claims suffix 7 under the Admin key only when that row is absent, so the page has to
        ' store the draft's list under another suffix.
        _f.Scalar("INSERT INTO AOSTable (ParamName, ParamValue) SELECT @p0, 'Z' WHERE NOT EXISTS (SELECT 1 FROM AOSTable WHERE ParamName = @p0)", key & "7")
        b.Post("Billing/OptionsFrm.aspx", "ViewDraftBtn=ViewDraftBtn")
        ' Removed right after the post, so the next run finds suffix 7 free again.
        _f.Scalar("DELETE FROM AOSTable WHERE ParamName = @p0", key & "7")
        ' Group 1 is the AOSTable key that the ReportCenter address passes as InvoiceNos.
        Dim open As Match = Regex.Match(b.Html, "window\.open\('\.\./Main/ReportCenter\.aspx\?LoadApp=BULKINVOICE&InvoiceNos=(INV_NUMS_[^']*)'")
        Assert.True(open.Success, b.Html)
        ' With suffix 7 taken, the list is expected under suffix 8.
        Assert.Equal(key & "8", open.Groups(1).Value)
        ' The row under that key holds the draft's invoice number.
        Assert.Equal(CStr(_f.Scalar("SELECT invoice_number FROM invoice WHERE project_id = @p0 AND flag_draft = 1", project)), CStr(_f.Scalar("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", open.Groups(1).Value)))
    End Sub
End Class

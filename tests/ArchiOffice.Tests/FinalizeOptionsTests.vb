Partial Public Class BillingTests

    <Fact>
    Public Sub OptionsFrm_Finalize_FromTheProjectsBillingTab_EndsOnTheFormWithTheInvoiceNumbered()
        Dim project = NewProject("B-3060", True, 300D)
        ' The project's page puts its client in the session (as the Billing tab's frames find it).
        Dim b = OptionsForm(Generate(Start(), project), project)
        b.Post("Billing/OptionsFrm.aspx", "FinalizeBtn=FinalizeBtn")
        Assert.True(b.Status = 200, b.Html)
        Assert.DoesNotContain("id=""FinalizeBtn""", b.Html)
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM invoice WHERE project_id = @p0 AND flag_finalized = 1 AND flag_draft IS NULL AND invoice_number NOT LIKE '<%'", project)))
    End Sub
End Class

Imports System.Text.RegularExpressions

''' <summary>Master report rows under the ids the Report Center reads its filters by.</summary>
Partial Public Class ReportCenterTests

    ''' <summary>
    ''' Runs Print Summary to PDF, mails the resulting report document, and then reads the
    ''' attachment back from the SMTP server's printout.
    ''' </summary>
    <Fact>
    Public Sub Reports_PrintSummary_MailedReportCarriesTheShowOutstandingChoice()
        AllowAllReports()
        Dim b = OpenReport("Print Summary")
        Assert.Contains("Show Outstanding Only", b.Body)
        ' A value of Nothing for chkUseCurrentFoundSet removes that box from the post, as if it
        ' were unchecked.
        b.PostBack(button:="btnRunReport", values:=Values("OutputFormat", "rdbPDF", "chkUseCurrentFoundSet", Nothing))
        b.Get("frmEmail.aspx?ReportDoc=" & Uri.EscapeDataString("ReportDocument_Print Summary") & "&EmailTo=summary%40example.com&pSubject=Summary")
        b.PostBack("lnkSend", values:=Values("txtAttachment", "Print Summary.doc", "txtMessage", "Billing summary"))
        Dim mail = _f.MailWith("Print Summary.doc")
        ' The server prints the attachment body as lines like b'QUJD'. The regex collects those
        ' lines after the filename, and splitting off "b'", quotes and whitespace leaves base64
        ' text that is joined back together.
        Dim base64 = String.Concat(Regex.Match(mail, "filename=""Print Summary\.doc""'\s+b''\s+((?:b'[A-Za-z0-9+/=]+'\s+)+)").Groups(1).Value.Split({"b'", "'", vbCr, vbLf, " "}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Contains("SHOWADDITIONAL = True", Text.Encoding.UTF8.GetString(Convert.FromBase64String(base64)))
    End Sub
End Class

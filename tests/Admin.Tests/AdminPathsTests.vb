Imports System.Text.RegularExpressions

''' <summary>The paths window of Billing Defaults and its folder picker, over HTTP.</summary>
Public Class AdminPathsTests
    Implements IClassFixture(Of Servers)

    ''' <summary>
    ''' Through IClassFixture one Servers instance is shared by both tests, so they use the same web
    ''' server, SQL server and work folder.
    ''' </summary>
    Private ReadOnly S As Servers

    Public Sub New(s As Servers)
        Me.S = s
    End Sub

    ''' <summary>The children a folder node's expand sign fetches, as the tree's script asks for them.</summary>
    Private Shared Function Expand(ByVal b As Browser, ByVal html As String, ByVal folder As String) As String
        ' The tree's markup encodes quotes as &#39;, so they are turned back into ' before
        ' matching. Group 1 captures the node's index path, such as "0_3", from the toggle call
        ' whose folder argument is the given folder.
        Dim m = Regex.Match(html.Replace("&#39;", "'"), "TreeView_ToggleExpand \('tv','([0-9_]+)','" & Regex.Escape(folder) & "'")
        Assert.True(m.Success, "no folder " & folder)
        ' The callback is sent the way the tree's script sends it: callback ID "tv", then a
        ' parameter made of the index path, the folder and three empty fields, all joined by "|".
        ' Its answer replaces Browser.Html.
        b.Post("__CALLBACKID=tv", "__CALLBACKPARAM=" & m.Groups(1).Value & "|" & folder & "|||")
        Return b.Html
    End Function

    <Fact>
    Public Sub FolderList_AFolderBelowAnExpandedOne_Expands()
        ' Eight hex characters of a new Guid give a folder name that no earlier run has left
        ' behind in /tmp.
        Dim folder = "picker-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory(Path.Combine("/tmp", folder, "Invoices"))
        Try
            Dim b As New Browser(S)
            ' RootFolder is empty and IsAbsolutePath=True, and the test expects the first page to
            ' show a "tmp" node it can expand.
            Dim page = b.Get("folderlist.aspx?frm=frmOtherSettings&txtBox=txtPrefInvPath&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True")
            Dim tmp = Expand(b, page, "tmp")
            ' The callback left only tmp's children in Html. Restoring the full page puts back the
            ' form's hidden fields and action, which the next Post reads.
            b.Html = page
            ' The new folder is found in tmp's children markup, and its own children must include
            ' Invoices.
            Assert.Contains(">Invoices<", Expand(b, tmp, folder))
        Finally
            ' This runs in Finally, so the folder tree is deleted recursively even when an
            ' assertion fails.
            Directory.Delete(Path.Combine("/tmp", folder), True)
        End Try
    End Sub

    <Fact>
    Public Sub InvoicePaths_FromBillingDefaults_ShowsAndSavesTheInvoicesPathAlone()
        Dim app = S.NewAppFolder()
        Dim admin As New Browser(S)
        admin.Get("frmStartupOptions.aspx?ReturnURL=http://127.0.0.1/Default.aspx&ReturnPath=" & app)
        ' "New" creates AdmInvPath and its tables; "Open" then writes the app's settings for it.
        ' Only "New" posts a company name.
        For Each mode In {"New", "Open"}
            admin.Get("frmNewdatabase.aspx?Mode=" & mode & "&DataProviderType=SQL")
            Dim fields As New List(Of String) From {"txtDatabaseName=AdmInvPath", "txtSQLServerName=" & S.ServerName(),
                "txtSQLUserID=sa", "txtSQLPassword=pw", "chkAuthenticationMode=0", "cmdOK=OK"}
            If mode = "New" Then fields.Add("txtCompanyName=Acme Architects")
            admin.Post(fields.ToArray())
        Next
        ' The rows the master import would add (it stops at OleDb).
        S.Execute("AdmInvPath", "INSERT INTO preferences (pref_id, doc_storage_path_win, doc_link_path_win) VALUES (NEWID(), '\\srv\templates', '\\srv\docs')")
        ' preferences also gets two paths, so the test can show below that saving the invoices
        ' path leaves them unchanged.
        S.Execute("AdmInvPath", "INSERT INTO invoice_defaults (invoice_defaults_id, invoices_path_pc) VALUES (NEWID(), '\\srv\invoices')")

        ' As Billing Defaults opens it: a window of its own, with the settings folder.
        Dim b As New Browser(S)
        ' A fresh Browser has no cookies from the admin session. SettingPath is the app's Setting
        ' folder with a trailing slash.
        b.Get("frmOtherSettings.aspx?Mode=SavePrefInvoicePaths&DataProviderType=SQL&sfromPage=Preferences&SettingPath=" & app & "/Setting/")
        Assert.Contains("value=""\\srv\invoices""", b.Html)
        ' Opened in this mode, the page shows the stored invoices path and leaves out the template
        ' location box.
        Assert.DoesNotContain("txtTemplateLocation", b.Html)
        b.Post("txtPrefInvPath=\\srv\billing", "cmdSave=Save")
        ' Only invoices_path_pc takes the posted value; the two preferences paths must still hold
        ' what was inserted above.
        Assert.Equal("\\srv\billing", S.Scalar("AdmInvPath", "SELECT invoices_path_pc FROM invoice_defaults"))
        Assert.Equal("\\srv\templates", S.Scalar("AdmInvPath", "SELECT doc_storage_path_win FROM preferences"))
        Assert.Equal("\\srv\docs", S.Scalar("AdmInvPath", "SELECT doc_link_path_win FROM preferences"))
    End Sub
End Class

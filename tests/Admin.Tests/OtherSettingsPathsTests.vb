''' <summary>frmOtherSettings after "open an existing data file": the folders typed there are saved.</summary>
Partial Public Class AdminTests

    <Fact>
    Public Sub OtherSettings_SavesTheTypedFolders()
        Dim app = S.NewAppFolder()
        Dim b = StartSession(app)
        PostDatabasePage(b, "New", "Acme Architects", "AdmTyped", "pw")
        PostDatabasePage(b, "Open", "", "AdmTyped", "pw")
        ' The row the master import would add (it stops at OleDb).
        S.Execute("AdmTyped", "INSERT INTO preferences (pref_id) VALUES (NEWID())")
        Directory.CreateDirectory(app & "/Templates")
        b.Get("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open")
        b.Post("txtTemplateLocation=" & app & "/Templates", "txtProjContactLocation=" & app, "txtLegacyInvoicesLoc=", "cmdSave=Save")
        Assert.Equal((app & "/Templates").Replace("/", "\"), S.Scalar("AdmTyped", "SELECT doc_storage_path_win FROM preferences"))
        Assert.Equal(app.Replace("/", "\"), S.Scalar("AdmTyped", "SELECT doc_link_path_win FROM preferences"))
    End Sub
End Class

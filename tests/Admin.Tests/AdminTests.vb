Imports ArchiOfficeAdmin

''' <summary>The jobs of the setup app (006) over HTTP, against the SQL Server stand-in.</summary>
Partial Public Class AdminTests
    Implements IClassFixture(Of Servers)

    ''' <summary>
    ''' Through IClassFixture one Servers instance is shared by every test in this partial class,
    ''' including those in the other file.
    ''' </summary>
    Private ReadOnly S As Servers

    Public Sub New(s As Servers)
        Me.S = s
    End Sub

    ''' <summary>Opens frmStartupOptions the way 002's mdlStartUp sends a new installation there.</summary>
    Private Function StartSession(app As String) As Browser
        ' ReturnPath carries the app folder, and Ini reads the settings file from that folder's
        ' Setting subfolder.
        Dim b As New Browser(S)
        b.Get("frmStartupOptions.aspx?ReturnURL=http://127.0.0.1/Default.aspx&ReturnPath=" & app)
        Return b
    End Function

    ''' <summary>
    ''' Returns one key of the APPSETTINGS section. The new-database test expects an empty string
    ''' for a key the failed creation never wrote.
    ''' </summary>
    Private Function Ini(app As String, key As String) As String
        ' The same read as 002 mdlStartUp.gp_LoadApplicationSettings (its path: <app>\Setting\AO2015Setting.ini).
        Return TimeLockRegLic.ff_GetSettings("APPSETTINGS", key, app & "\Setting\AO2015Setting.ini")
    End Function

    Private Sub PostDatabasePage(b As Browser, mode As String, company As String, db As String, pwd As String)
        ' The GET loads the page's form first, so Post can send its hidden fields to its action.
        b.Get("frmNewdatabase.aspx?Mode=" & mode & "&DataProviderType=SQL")
        ' chkAuthenticationMode=0 with a user ID and password selects a SQL login, which the open
        ' test later sees stored as UseWinAuth "0".
        Dim fields As New List(Of String) From {"txtDatabaseName=" & db, "txtSQLServerName=" & S.ServerName(),
            "txtSQLUserID=sa", "txtSQLPassword=" & pwd, "chkAuthenticationMode=0", "cmdOK=OK"}
        ' The company name box is shown (and so posted) only for a new database.
        If mode = "New" Then fields.Add("txtCompanyName=" & company)
        b.Post(fields.ToArray())
    End Sub

    <Fact>
    Public Sub StartupOptions_StartsTheSettingsFileAndGoesOnToNewDatabase()
        Dim app = S.NewAppFolder()
        Dim b = StartSession(app)
        ' Just opening the startup page, before any post, writes BQAPPMODE and a DataMode into the
        ' settings file.
        Assert.Equal("Exists", Ini(app, "BQAPPMODE"))
        Assert.NotEqual("", Ini(app, "DataMode"))
        ' cmdOK is posted as image-button click coordinates. Choice 1 is the new-file option; the
        ' other test file maps NEW to 1. Browser doesn't follow redirects, so the target is read
        ' from Location.
        b.Post("radCompanyFileOptions=1", "DBType=radSQL", "cmdOK.x=5", "cmdOK.y=5")
        Assert.Equal("/Admin/frmNewdatabase.aspx?Mode=New&DataProviderType=SQL", b.Location)
    End Sub

    <Fact>
    Public Sub NewDatabase_CreatesTheTablesAndStopsAtTheMasterImport()
        Dim app = S.NewAppFolder()
        Dim b = StartSession(app)
        PostDatabasePage(b, "New", "Acme Architects", "AdmNew", "pw")
        ' The master rows come from an Access file through OleDb, which Mono lacks.
        Assert.Contains("An error occurred while creating a new data base", b.Html)
        Assert.Contains("OleDb", b.Html)
        ' The count query only succeeds if AdmNew and its ol_client table were created; a count of
        ' 0 shows no master rows arrived.
        Assert.Equal(0, CInt(S.Scalar("AdmNew", "SELECT COUNT(*) FROM ol_client")))
        Assert.Equal("", Ini(app, "InitialCatalog"))
    End Sub

    <Fact>
    Public Sub OpenDatabase_WritesTheSettingsTheWebAppReadsAndMakesTheAdminUser()
        Dim app = S.NewAppFolder()
        Dim b = StartSession(app)
        PostDatabasePage(b, "New", "Acme Architects", "AdmOpen", "pw")
        ' The same database is opened with a different password. The settings written must hold
        ' this later one, not the one used to create it.
        PostDatabasePage(b, "Open", "", "AdmOpen", "s3cret")
        ' A successful open redirects straight on to the other-settings page, carrying requestfrom
        ' and mode in the query.
        Assert.Equal("/Admin/frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open", b.Location)
        Assert.Equal("Exists", Ini(app, "BQAPPMODE"))
        Assert.Equal("SQL", Ini(app, "DataProvider"))
        Assert.Equal(S.ServerName(), Ini(app, "ServerName"))
        Assert.Equal("AdmOpen", Ini(app, "InitialCatalog"))
        Assert.Equal("sa", Ini(app, "UID"))
        Assert.Equal("0", Ini(app, "UseWinAuth"))
        ' PWD and ProdCode are stored encrypted; DoDecrypt must give back the posted password and
        ' the product code.
        Assert.Equal("s3cret", mdlGProc.DoDecrypt(Ini(app, "PWD")))
        Assert.Equal("AO2015", mdlGProc.DoDecrypt(Ini(app, "ProdCode")))
        ' The ol_client row and the Admin user with its password appear only after Open, since
        ' creation stopped before the master import.
        Assert.Equal(1, CInt(S.Scalar("AdmOpen", "SELECT COUNT(*) FROM ol_client")))
        Assert.Equal("Admin", S.Scalar("AdmOpen", "SELECT user_password FROM user_table WHERE user_logon = 'Admin'"))
    End Sub

    <Fact>
    Public Sub OtherSettings_SavesThePaths()
        Dim app = S.NewAppFolder()
        Dim b = StartSession(app)
        PostDatabasePage(b, "New", "Acme Architects", "AdmPaths", "pw")
        PostDatabasePage(b, "Open", "", "AdmPaths", "pw")
        ' The rows the master import would add (it stops at OleDb).
        S.Execute("AdmPaths", "INSERT INTO preferences (pref_id) VALUES (NEWID())")
        S.Execute("AdmPaths", "INSERT INTO invoice_defaults (invoice_defaults_id) VALUES (NEWID())")
        ' The page is loaded only after the rows exist, so its form reflects them before the post.
        b.Get("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open")
        ' Both folder boxes get the app folder, and the legacy invoices box gets a UNC-style path
        ' that is stored as typed.
        b.Post("txtTemplateLocation=" & app, "txtProjContactLocation=" & app,
               "txtLegacyInvoicesLoc=\\srv\invoices", "cmdSave=Save")
        ' A successful save answers with script that calls fp_Redirect rather than with an HTTP
        ' redirect.
        Assert.Contains("fp_Redirect(0, '')", b.Html)
        Assert.Equal("\\srv\invoices", S.Scalar("AdmPaths", "SELECT invoices_path_pc FROM invoice_defaults"))
        ' The folders typed are saved by their own path (no share on Mono).
        Assert.Equal(app.Replace("/", "\"), S.Scalar("AdmPaths", "SELECT doc_storage_path_win FROM preferences"))
        Assert.Equal(app.Replace("/", "\"), S.Scalar("AdmPaths", "SELECT doc_link_path_win FROM preferences"))
    End Sub

    <Fact>
    Public Sub FolderList_FillsTheOpenersTextBoxWithTheChosenFolder()
        Dim b As New Browser(S)
        ' This uses the same folder list query as the paths tests, but the target box is
        ' txtTemplateLocation.
        b.Get("folderlist.aspx?frm=frmOtherSettings&txtBox=txtTemplateLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True")
        ' The link whose text is "tmp" carries its postback argument HTML-encoded. Group 1 takes
        ' that argument up to the next entity.
        Dim arg = Text.RegularExpressions.Regex.Match(b.Html, "__doPostBack\(&#39;tv&#39;,&#39;([^&]*)&#39;\)"">tmp<").Groups(1).Value
        Assert.NotEqual("", arg)
        b.Post("__EVENTTARGET=tv", "__EVENTARGUMENT=" & arg)
        ' Choosing the folder answers with script that passes its backslash path and the opener's
        ' box name to updateWin.
        Assert.Contains("updateWin('\\tmp','txtTemplateLocation')", b.Html)
    End Sub

    <Theory>
    <InlineData("New", "", "pw", "Company Name is required to create the data file. Please enter your company name.")>
    <InlineData("Open", "", "", "You need to provide SQL Server Name, Database Name, User ID and Password.")>
    Public Sub DatabasePage_AsksForTheRequiredFields(mode As String, company As String, pwd As String, message As String)
        ' Each data row leaves one required field empty: New with no company name, and Open with
        ' no password.
        Dim b = StartSession(S.NewAppFolder())
        PostDatabasePage(b, mode, company, "AdmMissing", pwd)
        Assert.Contains(message, b.Html)
    End Sub
    <Fact>
    Public Sub LicenceCheck_RefusesAStoredKeyTheLibraryDoesNotAccept()
        ' With an empty database name the connection string has an empty Initial Catalog, so
        ' CREATE DATABASE runs against the login's default database.
        S.Execute("", "CREATE DATABASE AdmLic")
        S.Execute("AdmLic", "CREATE TABLE BQLicense (ProductCode nvarchar(20), LicKey nvarchar(100))")
        S.Execute("AdmLic", "INSERT INTO BQLicense (ProductCode, LicKey) VALUES ('AO2015E', 'MADE-UP-KEY')")
        Using cn As New SqlConnection(S.ConnectionString("AdmLic"))
            cn.Open()
            ' For a stored key the library rejects, gf_CheckLicensing answers 1 and the paid-user
            ' count stays 0.
            Assert.Equal(1, TimeLockRegLic.gf_CheckLicensing(cn, "Acme Architects", "AO2015", "ArchiOffice2015", "2015V160"))
        End Using
        Assert.Equal(0, TimeLockRegLic.gvi_NumOfPaidUsers)
    End Sub
End Class

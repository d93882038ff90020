Imports ui = System.Web.UI
Imports System.IO
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI.HtmlControls
Partial Public Class frmStartupOptions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The hidden field hdnMode gets the value gs_ProductMode has before this load runs, because
    ''' the settings that recompute it are read further down.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session("isFirstTime") = False
        RegisterHiddenField("hdnMode", gs_ProductMode)
        Page.Header.DataBind()

        ' All the setup runs only on the first GET; postbacks skip it, and the page keeps its
        ' state from the controls.
        If Not IsPostBack Then

            ' The version text comes from the file version of the running assembly, not from its
            ' assembly version.
            Dim lasmVersion As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Dim ls_Version As String

            ls_Version = lasmVersion.FileVersion
            ls_Version = "Version: " + ls_Version
            Me.lblVersion.Text = ls_Version
            Session("ls_Version") = ls_Version

            ' Returning false stops the Cancel button from posting back, so it only closes the
            ' window on the client.
            Me.cmdCancel.OnClientClick = "javascript:window.close(); return false;"

            ' Without query parameters nothing below runs, so Session("gs_SettingPath") and
            ' ProductMode remain unset.
            If Me.Request.QueryString.Count > 0 Then
                ' Appending "" turns a missing parameter (Nothing) into an empty string, so later
                ' string operations do not fail.
                Dim ls_ReturnURL As String = Me.Request.QueryString("ReturnURL") & ""
                Dim ls_ReturnPath As String = Me.Request.QueryString("ReturnPath") & ""
                Session("strRequestReturnURL") = ls_ReturnURL
                ' Forward slashes become backslashes so the value can be joined into a Windows
                ' file path below.
                Session("strRequestReturnPath") = ls_ReturnPath.Replace("/", "\")

                ' The settings path is set once per session, so a different ReturnPath on a later
                ' visit in the same session does not change it.
                If Session("gs_SettingPath") Is Nothing Then
                    Dim ls_Settingpath As String = Session("strRequestReturnPath") & "\Setting\" & "AO2015Setting.ini"
                    Session("gs_SettingPath") = ls_Settingpath
                End If

                Try
                    ' Any error while building the DirectoryInfo or applying permissions is
                    ' swallowed, and the settings are read anyway.
                    Dim lDir As DirectoryInfo = New DirectoryInfo(Session("gs_SettingPath"))
                    gp_ApplyFolderPermission(lDir)
                Catch ex As Exception

                End Try

                Dim BQAPPMODE As String
                Dim DataMode As String
                BQAPPMODE = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "BQAPPMODE", Session("gs_SettingPath"))
                DataMode = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataMode", Session("gs_SettingPath"))
                ' If BQAPPMODE is empty or contains NEW, the stored date is set up once. With no
                ' DataMode it is today plus 15 days (on day D it writes D+15); if DataMode already
                ' exists, it is set to yesterday. Writing BQAPPMODE as "Exists" keeps this branch
                ' from running again.
                If BQAPPMODE = "" Or BQAPPMODE.ToUpper.Contains("NEW") Then
                    Dim TmpDate As DateTime = Now

                    If DataMode = "" Then
                        TmpDate = TmpDate.AddDays(15)
                    Else
                        TmpDate = TmpDate.AddDays(-1)
                    End If
                    ' The date is saved as a short date string in the current culture, so decoding
                    ' it on a machine with a different date format may fail and fall into the
                    ' Catch below.
                    DataMode = DoEncrypt(TmpDate.ToShortDateString)
                    TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataMode", DataMode, Session("gs_SettingPath"))

                    TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                Else
                    Try
                        ' A stored date more than 31 days ahead is reset to yesterday: with
                        ' DataMode holding D+40 the difference is 40, which exceeds 31, so D-1 is
                        ' written; a value of D+15 is left as it is.
                        Dim TmpDate As DateTime = DoDecrypt(DataMode)
                        If DateDiff(DateInterval.Day, Now, TmpDate) > 31 Then '31 days
                            TmpDate = Now
                            TmpDate = TmpDate.AddDays(-1)
                            DataMode = DoEncrypt(TmpDate.ToShortDateString)
                            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataMode", DataMode, Session("gs_SettingPath"))
                            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                        End If
                    Catch ex As Exception
                        ' Any failure to decode or convert DataMode is treated like an
                        ' out-of-range date, and yesterday is written.
                        Dim TmpDate As DateTime = Now
                        TmpDate = TmpDate.AddDays(-1)
                        DataMode = DoEncrypt(TmpDate.ToShortDateString)
                        TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataMode", DataMode, Session("gs_SettingPath"))
                        TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))

                    End Try

                End If
                ' The mode is ArchiOffice when the setting is empty, missing or ARCHIOFFICE in any
                ' case; any other value becomes EngineerOffice. Both the session and the global
                ' are kept in step.
                Current.Session("ProductMode") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProductMode", Current.Session("gs_SettingPath"))
                If Not Current.Session("ProductMode") Is Nothing Then
                    If Current.Session("ProductMode") = "" OrElse CStr(Current.Session("ProductMode")).ToUpper = "ARCHIOFFICE" Then
                        Current.Session("ProductMode") = "ArchiOffice"
                        gs_ProductMode = "ArchiOffice"
                    Else
                        Current.Session("ProductMode") = "EngineerOffice"
                        gs_ProductMode = "EngineerOffice"
                    End If
                Else
                    Current.Session("ProductMode") = "ArchiOffice"
                    gs_ProductMode = "ArchiOffice"
                End If
                ' Session("gs_MyProductName") is built from the normalized mode, for example
                ' "EngineerOffice 2015".
                Session("gs_MyProductName") = Current.Session("ProductMode") & "" & " 2015"
                ' OpenAs picks the radio item: OPEN gives index 0, NEW gives 1 and SAMPLE gives 2,
                ' which also turns off MSDE and SQL; any other value falls back to NEW.
                If Not Request.QueryString("OpenAs") Is Nothing Then
                    Session("OpenAs") = Request.QueryString("OpenAs").ToUpper
                    radCompanyFileOptions.ClearSelection()
                    Select Case Session("OpenAs").ToString.ToUpper
                        Case "NEW"
                            radCompanyFileOptions.Items(1).Selected = True
                        Case "OPEN"
                            radCompanyFileOptions.Items(0).Selected = True
                        Case "SAMPLE"
                            radCompanyFileOptions.Items(2).Selected = True
                            radMSDE.Enabled = False
                            radSQL.Enabled = False
                        Case Else
                            radCompanyFileOptions.Items(1).Selected = True
                    End Select
                End If
                ' With CalledFromGlobalSetting=TRUE the page acts at once: cmdOK_Click redirects
                ' with endResponse True, which ends the request, so fp_AddControlAttributes is not
                ' reached on that path.
                If Not Request.QueryString("CalledFromGlobalSetting") Is Nothing Then
                    Dim ls_string As String = Me.Request.QueryString("CalledFromGlobalSetting")
                    Select Case ls_string.ToUpper
                        Case "TRUE"
                            If Request.QueryString("DataProviderType") = "JET" Then
                                radStandard.Checked = True
                                radSQL.Checked = False
                            ElseIf Request.QueryString("DataProviderType") = "SQL" Then
                                radSQL.Checked = True
                                radStandard.Checked = False
                            End If
                            Call cmdOK_Click(Nothing, Nothing)
                        Case Else

                    End Select
                End If
                Call fp_AddControlAttributes()
            Else

            End If
        End If
    End Sub


    Private Sub fp_AddControlAttributes()
        ' The help link opens its topic client-side, passing the product mode; Trim("") adds
        ' nothing to the string.
        Me.lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/archioffice_admin_options.htm',false,'" + Current.Session("ProductMode") & Trim("") + "');return false;")
    End Sub

    Protected Sub radCompanyFileOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radCompanyFileOptions.SelectedIndexChanged
        ' The sample option (index 2) allows only the Standard provider; the other options enable
        ' all three providers again.
        If radCompanyFileOptions.SelectedIndex = 2 Then
            radStandard.Enabled = True
            radMSDE.Enabled = False
            radSQL.Enabled = False
        Else
            radStandard.Enabled = True
            radMSDE.Enabled = True
            radSQL.Enabled = True
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As ui.ImageClickEventArgs) Handles cmdOK.Click
        ' DBtype is fixed, so the redirect carries SQL whichever provider radio button is checked.
        Dim DBtype As String = "SQL"
        ' The selected item value is matched to 0, 1 or 2 and mapped to Mode Open, New or
        ' OpenSample; any other value causes no redirect, and the page just renders again.
        Select Case radCompanyFileOptions.SelectedValue
            Case 0
                Response.Redirect("frmNewdatabase.aspx?Mode=Open&DataProviderType=" & DBtype, True)
            Case 1
                Response.Redirect("frmNewdatabase.aspx?Mode=New&DataProviderType=" & DBtype, True)
            Case 2
                Response.Redirect("frmNewdatabase.aspx?Mode=OpenSample&DataProviderType=" & DBtype, True)
        End Select
    End Sub

End Class

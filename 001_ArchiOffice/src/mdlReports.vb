Imports System.Web
Imports System.Web.UI

Public Module mdlReports
    Public Enum LandingModule
        ContextReport
        ReportCenter
        Invoice
        BulkInvoice
        CustomInvoice
        CustomReport
    End Enum
    Public g_ReportObject As New ArrayList
    Public Sub gp_OpenReport(ByVal ReportName As String, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal Page1 As System.Web.UI.Page, Optional ByVal ChangePath As Boolean = False, Optional ByVal FiltersEnabled As Boolean = False)
        If ReportName.ToUpper = "IR" OrElse ReportName.ToUpper = "BR" Then
        Else
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing
        End If
        System.Web.HttpContext.Current.Session("currentReport") = Nothing
        Session("Report_Name") = ReportName
        Dim g As New Guid
        g = Guid.NewGuid
        ReportName = ReportName & g.ToString

        If FiltersEnabled Then
            Session("ReportFromNavigator") = False
        Else
            Session("ReportFromNavigator") = True
        End If

        Do While (InStr(ReportName, " ") Or InStr(ReportName, "(") Or InStr(ReportName, ")") Or InStr(ReportName, "-") Or InStr(ReportName, ","))
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")
        Loop

        Dim s As String = "", ds_SQL As String = "", ds_SetSQL As Boolean = True

        Dim SubLocation(0) As String
        Dim SubLocation1(0) As String
        Dim ReportView As String
        If ChangePath Then
            ReportView = "../ReportCenter/ReportView.aspx"
        Else
            ReportView = "ReportCenter/ReportView.aspx"
        End If
        ReportName = "Reports"
        Page1.ClientScript.RegisterClientScriptBlock(GetType(Page), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & ReportView & "','" & ReportName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
    End Sub
    Public Function gp_LaunchReportCenterApplication(Optional ByVal isContextReport As Boolean = False) As String
        gp_LaunchReportCenterApplication = ""

        If Not String.IsNullOrWhiteSpace(HttpContext.Current.Request.QueryString("LoadApp")) Then
            If HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "REPORTCENTER" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.ReportCenter)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CONTEXTREPORT" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "INVOICE" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.Invoice)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "BULKINVOICE" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.BulkInvoice)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CUSTOMINVOICE" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.CustomInvoice)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CUSTOMREPORT" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.CustomReport)
            End If
        ElseIf isContextReport Then
            gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
        End If
    End Function
    Public Function gf_BuildReportCenterLandingPageURL(ByVal pLandingModule As LandingModule) As String
        gf_BuildReportCenterLandingPageURL = ""
        Dim lReportCenterAppURL As String = ""

        ''''''''''''''''''''''''''''''''''''''''
        '' STEP 1: Get the stem URL
        lReportCenterAppURL = gf_GetReportCenterAppURL()
        ''''''''''''''''''''''''''''''''''''''''

        Dim lConString As String = ""

        lConString = System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(HttpContext.Current.Session("gs_ConnectString")))

        Dim lConfigurationInfo As String = ""

        lConfigurationInfo = "&DBConString=" & lConString & "&UserID=" & HttpContext.Current.Session("gs_user_id") & _
                             "&PFFullName=" & HttpContext.Current.Session("ProdFlavorFullName") & _
                             "&DBEMsg=" & HttpContext.Current.Session("DashBoardEvalMessage") & _
                             "&PMode=" & HttpContext.Current.Session("ProductMode")

        lConfigurationInfo = System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(lConfigurationInfo))

        ''We need to add the new parameter in the connection string for Host Mode. Also, landing path depends on host or not
        Dim lLandingPage As String = String.Empty
        If pLandingModule = LandingModule.ReportCenter Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=ReportCenter&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=ReportCenter"
            End If
        ElseIf pLandingModule = LandingModule.ContextReport Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=ContextReport&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=ContextReport"

            End If

            lLandingPage = lLandingPage & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode("&SessionName=" & HttpContext.Current.Request.QueryString("SessionName") & "&sort=" & HttpContext.Current.Request.QueryString("sort") & "&SelectionFormula=" & HttpContext.Current.Request.QueryString("SelectionFormula")))
        ElseIf pLandingModule = LandingModule.Invoice Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=INVOICE&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=INVOICE"
            End If

            lLandingPage = lLandingPage & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode("&InvoiceNo=" & HttpContext.Current.Request.QueryString("InvoiceNo") & "&IsEmail=" & HttpContext.Current.Request.QueryString("IsEmail") & "&AttachIntoSingle=" & HttpContext.Current.Request.QueryString("AttachIntoSingle") & "&UniqueKeyInvoice=" & HttpContext.Current.Request.QueryString("UniqueKeyInvoice") & "&EmailString=" & HttpContext.Current.Request.QueryString("EmailString")))
        ElseIf pLandingModule = LandingModule.BulkInvoice Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=BULKINVOICE&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=BULKINVOICE"
            End If
            lLandingPage = lLandingPage & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode("&InvoiceNos=" & HttpContext.Current.Request.QueryString("InvoiceNos")))
        ElseIf pLandingModule = LandingModule.CustomInvoice Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMINVOICE&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMINVOICE"
            End If
        ElseIf pLandingModule = LandingModule.CustomReport Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMREPORT&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMREPORT"
            End If
        End If

        lLandingPage = lLandingPage & "&ReportCenterConfigInfo=" & lConfigurationInfo

        Return lLandingPage
    End Function
    Public Function gf_GetReportCenterAppURL() As String
        Dim lReportCenterAppURL As String = String.Empty

        If HttpContext.Current.Session("Mode") = "HOST" Then
            Dim lCurrentRequest As HttpRequest

            lCurrentRequest = System.Web.HttpContext.Current.Request

            Dim lAppVirturalPath = System.Web.HttpRuntime.AppDomainAppVirtualPath

            If String.IsNullOrWhiteSpace(lAppVirturalPath) OrElse lAppVirturalPath = "/" Then
                lAppVirturalPath = ""
            End If

            'Host URL: http://<server name>
            'Apps URL: http://<server name>/<sub application>
            '   When AO::RC is run in the root (of a website or sub website) then lAppVirtualPath is an empty string
            '   When AO::RC is run in a virutal directory (of a website or sub website) then lAppVirtualPath is "/AO::RC"
            '   You can host a website within a website. Those sub-websites have virtual directories. 
            '   That is what lAppVirtualPath is coming back as here, a Virtual Directory of a Sub Website
            Dim lAppURL As String = String.Format("{0}://{1}{2}", lCurrentRequest.Url.Scheme, lCurrentRequest.Url.Authority, lAppVirturalPath) ' e.g. http://localhost/Framework4x HOST MODE
            lReportCenterAppURL = lAppURL & "/ReportCenter/Default.aspx"
        Else
            Try
                Dim lCurrentRequest As HttpRequest

                lCurrentRequest = System.Web.HttpContext.Current.Request

                Dim lAppVirturalPath = System.Web.HttpRuntime.AppDomainAppVirtualPath

                If String.IsNullOrWhiteSpace(lAppVirturalPath) OrElse lAppVirturalPath = "/" Then
                    lAppVirturalPath = ""
                End If

                'Analytics URL: http://<server name>/<company DB>
                'Apps URL: http://<server name>/<company DB>/<sub application>
                '   When AO::RC is run in the root (of a website or sub website) then lAppVirtualPath is an empty string
                '   When AO::RC is run in a virutal directory (of a website or sub website) then lAppVirtualPath is "/AO::RC"
                '   You can host a website within a website. Those sub-websites have virtual directories. 
                '   That is what lAppVirtualPath is coming back as here, a Virtual Directory of a Sub Website
                Dim lAppURL As String = String.Format("{0}://{1}{2}", lCurrentRequest.Url.Scheme, lCurrentRequest.Url.Authority, lAppVirturalPath) ' e.g. http://localhost/<company DB>
                lReportCenterAppURL = lAppURL & "/ReportCenter/Default.aspx"
            Catch ex As Exception

            End Try

            HttpContext.Current.Session("ReportCenterURL") = gf_GetSettings("", "REPORTCENTER_URL", lReportCenterAppURL, "String")

            If HttpContext.Current.Session("ReportCenterURL") = "" Then
                Dim lSettingURL As String = Nothing
                lSettingURL = ff_GetSettings("APPSETTINGS", "ReportCenterAppURL", HttpContext.Current.Session("gs_SettingPath"))
                If lSettingURL.Trim <> "" Then
                    lReportCenterAppURL = lSettingURL
                Else
                    Dim lCurrentRequest As HttpRequest

                    lCurrentRequest = System.Web.HttpContext.Current.Request

                    Dim lAppVirturalPath = System.Web.HttpRuntime.AppDomainAppVirtualPath

                    If String.IsNullOrWhiteSpace(lAppVirturalPath) OrElse lAppVirturalPath = "/" Then
                        lAppVirturalPath = ""
                    End If

                    'Analytics URL: http://<server name>/<company DB>
                    'Apps URL: http://<server name>/<company DB>/<sub application>
                    '   When AO::RC is run in the root (of a website or sub website) then lAppVirtualPath is an empty string
                    '   When AO::RC is run in a virutal directory (of a website or sub website) then lAppVirtualPath is "/AO::RC"
                    '   You can host a website within a website. Those sub-websites have virtual directories. 
                    '   That is what lAppVirtualPath is coming back as here, a Virtual Directory of a Sub Website
                    Dim lAppURL As String = String.Format("{0}://{1}{2}", lCurrentRequest.Url.Scheme, lCurrentRequest.Url.Authority, lAppVirturalPath) ' e.g. http://localhost/<company DB>
                    lReportCenterAppURL = lAppURL & "/ReportCenter/Default.aspx"
                End If
            Else
                lReportCenterAppURL = HttpContext.Current.Session("ReportCenterURL")
            End If
        End If

        Return lReportCenterAppURL
    End Function
End Module

Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Specialized
Imports System.IO
Imports System.Globalization
Imports System.Text
Imports System.Configuration
Imports BQTimeLock2015Netx64

Imports System.Resources

''' <summary>
''' Page-level helpers for the web pages. They push culture values into session and client script,
''' fill dropdowns and style grids, and build session-expiry markup. They also set file and folder
''' access rules, work out report date ranges, number draft invoices, keep the host database
''' connection in session and find the caller's IP address. Most members read or write
''' HttpContext.Current, so they need a running request that has session state.
''' </summary>
Public Module mdlGlobalProcs
#Region "Page Level Procedures"

    ''' <summary>
    ''' Returns the QueryString from the webpage
    ''' </summary>
    ''' <returns>Returns the current QueryString on the webpage</returns>
    ''' <remarks></remarks>
    Public Function gf_GetHostQueryString() As String
        Dim lstrPageQueryString As String = String.Empty
        ' The result stays empty when the request carries no query-string entries.
        If (HttpContext.Current.Request.QueryString IsNot Nothing) AndAlso (HttpContext.Current.Request.QueryString.Count > 0) Then
            ' Parsing the raw query text and turning the collection back into a string gives it
            ' again as URL-encoded name=value pairs joined by "&".
            Dim inValue As NameValueCollection = HttpUtility.ParseQueryString(HttpContext.Current.Request.QueryString.ToString)
            lstrPageQueryString = inValue.ToString
        End If
        Return lstrPageQueryString
    End Function

    ''' <summary>
    ''' Stores in session the current culture's region name, currency symbol and separators, and the
    ''' format strings built from them, so later pages in the session can format amounts and dates.
    ''' </summary>
    Public Sub gp_SetCultureSessions()
        'Intialize the session.
        HttpContext.Current.Session("cultureSetting") = RegionInfo.CurrentRegion.DisplayName.ToString().ToUpper()

        'To check the currency separator and the currency symbol to be assigned for the session.
        HttpContext.Current.Session("currencyDecimalSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString()
        HttpContext.Current.Session("CurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol.ToString()
        HttpContext.Current.Session("CurrencyGroupSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString()
        'To initialize the number and currency format.
        HttpContext.Current.Session("CurrencyFormat") = ""
        ' Reset here and rebuilt just below. The pattern is "0", then the currency decimal
        ' separator, then one "0" for each currency decimal digit of the culture.
        HttpContext.Current.Session("NumberFormat") = ""

        'If a language other than English (i.e. : Spanish) is the the current window as culture setting  , then the reagion information shows as English.
        'the below code gives the number format as per the current culture by accounting the currency's, number of decimal separator

        HttpContext.Current.Session("NumberFormat") = "0" & HttpContext.Current.Session("currencyDecimalSeparator")
        ' For example, a culture with "." and 2 currency decimal digits gives "0.00", and with "$"
        ' as symbol the currency format becomes "$0.00". A culture with 0 decimal digits runs no
        ' pass, so the result is "0" followed only by the separator.
        For index As Short = 0 To CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits - 1
            HttpContext.Current.Session("NumberFormat") &= "0"
        Next
        'currency format
        HttpContext.Current.Session("CurrencyFormat") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & HttpContext.Current.Session("NumberFormat")

        ' The short date and short time patterns are joined by one space, for example "M/d/yyyy
        ' h:mm tt" under en-US.
        HttpContext.Current.Session("ShortDateTimePattern") = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
    End Sub


    ''' <summary>
    ''' Initializes the localized values for date, time and numbers.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub gs_InitializeGlobilization()
        ' Copies the current culture's separators, currency symbol and short date pattern into
        ' module-level values. gp_AddGlobalClientVar calls this first and then writes those values
        ' into the page script.
        gs_DateSeparator = DateTimeFormatInfo.CurrentInfo.DateSeparator
        gs_TimeSeparator = DateTimeFormatInfo.CurrentInfo.TimeSeparator
        gs_DecimalSeperator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ' The currency separators, not the plain number separators, are what feed decChar and
        ' decGroupSep in the client script.
        gs_decChar = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        gs_decGroupSep = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator
        gs_decCurrSym = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        gs_dateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    ''' <summary>
    ''' Register the javascript methods require formatting the code on client side.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub gp_AddGlobalClientVar(ByVal objPage As Page)
        'Initialize the local values for date, time and culture (from Culture.aspx.vb)
        gs_InitializeGlobilization()

        ' The script declares four global JavaScript variables: decimal separator, group
        ' separator, currency symbol and date format. It is registered under one type and key, so
        ' a second call on the same page adds no second block.
        Dim sbScript As StringBuilder = New StringBuilder
        'Starting of the tag.
        sbScript.Append("<script type='text/javascript'> " & vbCrLf)

        sbScript.AppendFormat("var decChar = '{0}';" & vbCrLf, gs_decChar)
        sbScript.AppendFormat("var decGroupSep = '{0}';" & vbCrLf, gs_decGroupSep)
        sbScript.AppendFormat("var decCurrSym = '{0}';" & vbCrLf, gs_decCurrSym)
        ' The date pattern is lower-cased and a four-digit year is cut to two, so "M/d/yyyy"
        ' reaches the browser as "m/d/yy".
        sbScript.AppendFormat("var currentDateFormat = '{0}';" & vbCrLf, gs_dateFormat.ToLower.Replace("yyyy", "yy"))
        'End of the ending tag of the script.
        sbScript.Append("</script>" & vbCrLf)
        'Register the global variable for the decimal separator.
        objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType(), "gf_ConvertNumToUSDecimal", sbScript.ToString())
    End Sub

    ''' <summary>
    ''' Displays the exception in the javascript alert dialog based on the parameter 
    ''' </summary>
    ''' <param name="ex">slash(\) separated description of the error.</param>
    ''' <remarks></remarks>
    Public Sub gp_ExceptionHandler(ByVal ex As Exception)
        ' Nothing is written unless the session flag DisplayExceptions is True. A missing flag
        ' compares as False, so the exception is then dropped here without output.
        If HttpContext.Current.Session("DisplayExceptions") = True Then
            Dim stringTarget As String = ex.Message.ToString() + vbCr + ex.TargetSite.ToString()
            ' Single quotes are stripped because the text goes inside a single-quoted JavaScript
            ' string passed to alert.
            stringTarget = stringTarget.Replace("'", "")
            Dim stacktrace As String
            Dim splitString() As String
            stacktrace = ex.StackTrace.ToString()
            ' Only the text after the last backslash of the stack trace is kept, so a frame that
            ' carries a source path is cut to its file name onward. A trace with no backslash is
            ' kept whole.
            splitString = stacktrace.Split("\")
            ' The two characters "\n" sit inside the JavaScript string, so the browser shows them
            ' as a line break in the alert.
            stringTarget += "\n " + splitString(splitString.Length - 1)
            ' The script is written straight into the response, so it lands wherever the page
            ' output currently stands.
            HttpContext.Current.Response.Write("<script language=javascript> alert('" + stringTarget + "'); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Add the values to the DropDownLists for Month, Date, an Year, separately on the webpage load.
    ''' </summary>
    ''' <param name="pMonthDD"></param>
    ''' <param name="pDayDD"></param>
    ''' <param name="pYearDD"></param>
    ''' <remarks></remarks>
    Public Sub gp_FillDateDropdowns(ByVal pMonthDD As System.Web.UI.WebControls.DropDownList, ByVal pDayDD As System.Web.UI.WebControls.DropDownList, ByVal pYearDD As System.Web.UI.WebControls.DropDownList, Optional ByVal pDateRequired As Boolean = False)

        Dim mIndex As Integer
        Dim dIndex As Integer
        Dim yIndex As Integer

        'Initializing date format of the system
        Dim formatProvider As DateTimeFormatInfo = New DateTimeFormatInfo()
        Dim ldItem As ListItem = Nothing

        ' Items are added to whatever the lists already hold, so each list should be empty on
        ' entry or the values repeat.
        For mIndex = 1 To 12
            ldItem = New ListItem
            ldItem.Text = mIndex
            ldItem.Value = mIndex
            pMonthDD.Items.Add(ldItem)
        Next
        ' When a date is optional, a placeholder item ("MM", "DD" or "YYYY") is added after the
        ' numeric values of each list, so a caller can select it to show no date.
        If (pDateRequired = False) Then
            pMonthDD.Items.Add("MM")
        End If

        pMonthDD.DataBind()
        ldItem = Nothing

        ' Every month gets days 1 to 31. The lists do not check a day against the chosen month, so
        ' a pair such as month 2 and day 31 can be picked.
        For dIndex = 1 To 31
            ldItem = New ListItem
            ldItem.Text = dIndex
            ldItem.Value = dIndex
            pDayDD.Items.Add(ldItem)
        Next
        If (pDateRequired = False) Then
            pDayDD.Items.Add("DD")
        End If

        pDayDD.DataBind()
        ldItem = Nothing

        ' Years run from 1970 to 2020 inclusive: 51 items in ascending order.
        For yIndex = 1970 To 2020
            ldItem = New ListItem
            ldItem.Text = yIndex
            ldItem.Value = yIndex
            pYearDD.Items.Add(ldItem)
        Next
        If (pDateRequired = False) Then
            pYearDD.Items.Add("YYYY")
        End If
        pYearDD.DataBind()
        ldItem = Nothing
    End Sub

    ''' <summary>
    ''' Spans the datagrid column to format the last row.
    ''' </summary>
    ''' <param name="pDatagrid"></param>
    ''' <remarks>Datagrid id should be passed in.</remarks>
    Public Sub gp_SpanDataGridFooter(ByRef pDatagrid As System.Web.UI.WebControls.DataGrid)
        Dim DataGridTable As System.Web.UI.WebControls.Table = Nothing
        ' A rendered DataGrid keeps its rows in one child Table, which is its first control. The
        ' grid must already be bound, or this lookup finds no control.
        DataGridTable = pDatagrid.Controls(0)
        ' The last rendered row is taken as the footer, and its first cell spans as many columns
        ' as row 1 has (row 0 is the header). At least two rows must therefore exist.
        Dim objTR As System.Web.UI.WebControls.TableRow = DataGridTable.Rows(DataGridTable.Rows.Count - 1)
        objTR.Cells(0).Attributes.Add("colspan", DataGridTable.Rows(1).Cells.Count.ToString)

        If Not DataGridTable Is Nothing Then
            DataGridTable.Dispose()
            DataGridTable = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Set the style values for the datagrid on the webpage.
    ''' </summary>
    ''' <param name="objGrid">object to the datagrid to be formated.</param>
    ''' <remarks></remarks>
    Public Sub gp_SetCSSGrid(ByRef objGrid As System.Web.UI.WebControls.DataGrid)
        ' Each part of the grid is mapped to a stylesheet class with the BQDataGrid prefix.
        ' Renaming any class here means renaming the matching CSS rule.
        objGrid.CssClass = "BQDataGrid"
        objGrid.HeaderStyle.CssClass = "BQDataGridHeader"
        objGrid.FooterStyle.CssClass = "BQDataGridFooter"
        objGrid.ItemStyle.CssClass = "BQDataGridItem"
        objGrid.AlternatingItemStyle.CssClass = "BQDataGridAlternateItem"
        objGrid.SelectedItemStyle.CssClass = "BQDataGridSelectedItem"
        objGrid.PagerStyle.CssClass = "BQDataGridPager"
    End Sub

    ''' <summary>
    ''' Populate the Dropdown lists with time values on 24 hours day basis  per 15min intervals.
    ''' </summary>
    ''' <param name="pddStartTime">Reference of Start time Dropdown list.</param>
    ''' <param name="pddEndTime"> Reference of End time Dropdown list.</param>
    ''' <param name="pAddTime">Value to be selected in the DropDown.</param>
    ''' <remarks></remarks>
    Public Sub gp_PopulateValueListWithTimes(ByVal pddStartTime As System.Web.UI.WebControls.DropDownList, _
                                             ByVal pddEndTime As System.Web.UI.WebControls.DropDownList, _
                                             Optional ByVal pAddTime() As String = Nothing)
        ' Any failure while building or binding the lists is caught and ignored.
        Try
            Dim idx24 As Integer
            Dim idx1 As Integer
            Dim idx2 As Integer
            Dim dt As New DataTable
            Dim ds As New DataSet
            Dim aRow As DataRow
            Dim foundRows() As DataRow   'Can hold multiple rows from dtaSet
            Dim foundRow As DataRow     ' Hold one row

            idx1 = 0
            aRow = dt.NewRow
            ' One text column, "Time", holds every slot, written as hh:mm followed by AM or PM.
            dt.Columns.Add("Time")

            ' Pass 0 builds the AM half and pass 1 the PM half. Within each pass the 12 o'clock
            ' hour comes first, so the list reads 12:00 AM, 12:15 AM … 11:45 AM, 12:00 PM … 11:45
            ' PM: 96 slots in all (2 halves × 12 hours × 4 quarters).
            For idx2 = 0 To 1
                For idx24 = 12 To 12
                    ' Minutes step through 0, 15, 30 and 45. Format with "00" pads both parts, so
                    ' hour 1 and minute 0 read "01:00 AM".
                    For idx1 = 0 To 59 Step 15
                        Select Case idx2
                            Case 0
                                aRow(0) = Trim(Format(idx24, "00") & ":" & Format(idx1, "00") & " AM")
                            Case 1
                                aRow(0) = Trim(Format(idx24, "00") & ":" & Format(idx1, "00") & " PM")
                        End Select
                        dt.Rows.Add(aRow)
                        ' A fresh row is made after each Add because a DataRow can belong to its
                        ' table only once.
                        aRow = dt.NewRow
                    Next idx1
                Next idx24
                For idx24 = 1 To 11
                    For idx1 = 0 To 59 Step 15
                        Select Case idx2
                            Case 0
                                aRow(0) = Trim(Format(idx24, "00") & ":" & Format(idx1, "00") & " AM")
                            Case 1
                                aRow(0) = Trim(Format(idx24, "00") & ":" & Format(idx1, "00") & " PM")
                        End Select
                        dt.Rows.Add(aRow)
                        aRow = dt.NewRow
                    Next idx1
                Next idx24
            Next idx2
            ds.Tables.Add(dt)
            pddStartTime.DataSource = dt
            ' The end list gets its own copy of the table, made before any insert. A row added for
            ' one list therefore never shows in the other.
            pddEndTime.DataSource = dt.Copy
            ' pAddTime(0) is the start time to offer, matched on its exact text. If it is not one
            ' of the quarter-hour slots (say "09:10 AM"), it is inserted as the first item, so an
            ' off-grid stored time can still be shown.
            If Not pAddTime Is Nothing Then
                foundRows = dt.Select("Time = '" & pAddTime(0) & "'")
                If foundRows Is Nothing OrElse foundRows.Count = 0 Then
                    foundRow = dt.NewRow
                    foundRow(0) = pAddTime(0)
                    CType(pddStartTime.DataSource, DataTable).Rows.InsertAt(foundRow, 0)
                End If
            End If
            pddStartTime.DataBind()
            ' pAddTime(1) is handled the same way for the end list, so a given array needs at
            ' least two entries.
            If Not pAddTime Is Nothing Then
                foundRows = dt.Select("Time = '" & pAddTime(1) & "'")
                If foundRows Is Nothing OrElse foundRows.Count = 0 Then
                    foundRow = CType(pddEndTime.DataSource, DataTable).NewRow
                    foundRow(0) = pAddTime(1)
                    CType(pddEndTime.DataSource, DataTable).Rows.InsertAt(foundRow, 0)
                End If
            End If
            pddEndTime.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Generates the session expired message with the url to the default page
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub gp_DisplaySessionTimeOutMessage()
        ' The hosted branch is taken only when HostMode is present and non-empty. CBool then needs
        ' text such as "True" or "False" and throws on anything else.
        If ConfigurationManager.AppSettings("HostMode") IsNot Nothing AndAlso ConfigurationManager.AppSettings("HostMode") <> "" Then

            If CBool(ConfigurationManager.AppSettings("HostMode")) Then


                Dim lstrHostSubscriptionModeURL As String
                Dim lstrRedirectURL As String

                Try

                    ' A missing HostAppURL makes ToString fail on Nothing, and the catch falls
                    ' back to ../../Default.aspx.
                    lstrHostSubscriptionModeURL = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString

                Catch ex As Exception
                    lstrHostSubscriptionModeURL = "../../Default.aspx"
                End Try
                ' This message points to its icon one folder up (../imagescss), for pages in a
                ' subfolder. The Root variant below uses imagescss, for pages at the site root.
                ' Both links send the frame two levels up to the host URL.
                mdlGlobalDeclarations.gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'>" &
                 "<center>Your login session has expired.<br/>Please log in again " &
                 "<a href='javascript: parent.parent.window.location.href=""" & lstrHostSubscriptionModeURL & """'>here.</a></center></div>"

                mdlGlobalDeclarations.gs_SessionExpireMessageRoot = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'>" &
                 "<center>Your login session has expired.<br/>Please log in again " &
                 "<a href='javascript: parent.parent.window.location.href=""" & lstrHostSubscriptionModeURL & """'>here.</a></center></div>"

            Else
                ' Outside host mode the link sends the frame two levels up to ../Default.aspx.
                mdlGlobalDeclarations.gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'>" &
                "<center>Your login session has expired.<br>Please log in again " &
                "<a href='javascript: parent.parent.location.href=""../Default.aspx""'>here.</a></center></div>"

                ' Here the Root variant is a script rather than a message, so a root page
                ' redirects its grandparent frame at once instead of showing text.
                mdlGlobalDeclarations.gs_SessionExpireMessageRoot = "<script language='javascript'> { parent.parent.location.href='../Default.aspx'}</script>"

                ' The timeout flag is set only outside host mode; the hosted branch leaves it as
                ' it was.
                mdlGlobalDeclarations.gb_SessionTimeOutFlag = True
            End If

        Else
            ' A missing or empty HostMode setting takes the same path as HostMode set to False.
            mdlGlobalDeclarations.gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'>" &
                "<center>Your login session has expired.<br>Please log in again " &
                "<a href='javascript: parent.parent.location.href=""../Default.aspx""'>here.</a></center></div>"

            mdlGlobalDeclarations.gs_SessionExpireMessageRoot = "<script language='javascript'> { parent.parent.location.href='../Default.aspx'}</script>"

            mdlGlobalDeclarations.gb_SessionTimeOutFlag = True
        End If
    End Sub

#End Region


#Region "FILE PERMISSION Procedures"

    ''' <summary>
    ''' This procedure will assign FULL_CONTROL permission to NETWORK SERVICE for the file need to be accessed.
    ''' </summary>
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)

        'To apply permission to NETWORK SERVICE name.
        Try
            ' Each account gets FullControl in its own Try block, so a failure for one account,
            ' such as one that does not exist on this machine, does not stop the others. Every
            ' block reads the file's rules afresh before adding its own.
            Dim fileSec As System.Security.AccessControl.FileSecurity
            Dim NetworkServiceRule As System.Security.AccessControl.FileSystemAccessRule
            fileSec = File.GetAccessControl(pstrFilePathAndName)

            NetworkServiceRule = New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", _
            System.Security.AccessControl.FileSystemRights.FullControl, _
            System.Security.AccessControl.AccessControlType.Allow)

            ' AddAccessRule merges the allow rule into the rules just read. Nothing changes on
            ' disk until SetAccessControl writes the whole set back.
            fileSec.AddAccessRule(NetworkServiceRule)

            File.SetAccessControl(pstrFilePathAndName, fileSec)
        Catch ex As Exception

        End Try

        'To apply permission to ASPNET name.
        Try
            Dim fileSec As System.Security.AccessControl.FileSecurity
            Dim AspNetRule As System.Security.AccessControl.FileSystemAccessRule
            fileSec = File.GetAccessControl(pstrFilePathAndName)


            ' Machine-local accounts are named as machine name, backslash, account, using the
            ' current machine name. NETWORK SERVICE above is a well-known account and is given
            ' without a prefix.
            AspNetRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\ASPNET", _
            System.Security.AccessControl.FileSystemRights.FullControl, _
            System.Security.AccessControl.AccessControlType.Allow)

            fileSec.AddAccessRule(AspNetRule)

            File.SetAccessControl(pstrFilePathAndName, fileSec)
        Catch ex As Exception

        End Try
        'To apply permission to IUSR name.
        Try
            Dim fileSec As System.Security.AccessControl.FileSecurity
            Dim AspNetRule As System.Security.AccessControl.FileSystemAccessRule
            fileSec = File.GetAccessControl(pstrFilePathAndName)


            AspNetRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\IUSR", _
            System.Security.AccessControl.FileSystemRights.FullControl, _
            System.Security.AccessControl.AccessControlType.Allow)

            fileSec.AddAccessRule(AspNetRule)

            File.SetAccessControl(pstrFilePathAndName, fileSec)
        Catch ex As Exception

        End Try

        'To apply permission to IIS_IUSRS name.
        Try
            Dim fileSec As System.Security.AccessControl.FileSecurity
            Dim AspNetRule As System.Security.AccessControl.FileSystemAccessRule
            fileSec = File.GetAccessControl(pstrFilePathAndName)


            AspNetRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\IIS_IUSRS", _
            System.Security.AccessControl.FileSystemRights.FullControl, _
            System.Security.AccessControl.AccessControlType.Allow)

            fileSec.AddAccessRule(AspNetRule)

            File.SetAccessControl(pstrFilePathAndName, fileSec)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This procedure will assign FULL_CONTROL permission to NETWORK SERVICE and ASPNET for the directory passed
    ''' </summary>
    ''' <param name="pdInfo">object of DirectoryInfo</param>
    ''' <remarks></remarks>
    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As DirectoryInfo)
        ' Unlike the file version, the security object is read once and reused. Each later block
        ' adds to the same set, and each SetAccessControl writes every rule added so far.
        Dim directorySec As System.Security.AccessControl.DirectorySecurity

        'To apply permission to ASPNET name.
        Try
            ' If reading the rules fails, directorySec stays Nothing. Every later block then fails
            ' on it and is caught, so no rule is written.
            directorySec = pdInfo.GetAccessControl()
            ' Each account gets two rules. One has no inheritance and covers the folder itself.
            ' The other is InheritOnly with container and object inheritance, so it reaches
            ' subfolders and files but not the folder.
            directorySec.AddAccessRule( _
                New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\ASPNET", _
                    System.Security.AccessControl.FileSystemRights.FullControl, _
                    System.Security.AccessControl.AccessControlType.Allow))
            directorySec.AddAccessRule( _
                        New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString & "\ASPNET", _
                            System.Security.AccessControl.FileSystemRights.FullControl, _
                            System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.InheritOnly, _
                            System.Security.AccessControl.AccessControlType.Allow))


            pdInfo.SetAccessControl(directorySec)
        Catch ex As Exception

        End Try

        'To apply permission to NETWORK SERVICE name.
        Try
            directorySec.AddAccessRule( _
                New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", _
                    System.Security.AccessControl.FileSystemRights.FullControl, _
                    System.Security.AccessControl.AccessControlType.Allow))
            directorySec.AddAccessRule( _
                        New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", _
                            System.Security.AccessControl.FileSystemRights.FullControl, _
                            System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.InheritOnly, _
                            System.Security.AccessControl.AccessControlType.Allow))


            pdInfo.SetAccessControl(directorySec)
        Catch ex As Exception

        End Try


        Try
            ' IUSR and IIS_IUSRS are given here without the machine prefix that the file version
            ' uses.
            directorySec.AddAccessRule( _
                New System.Security.AccessControl.FileSystemAccessRule("IUSR", _
                    System.Security.AccessControl.FileSystemRights.FullControl, _
                    System.Security.AccessControl.AccessControlType.Allow))
            directorySec.AddAccessRule( _
                        New System.Security.AccessControl.FileSystemAccessRule("IUSR", _
                            System.Security.AccessControl.FileSystemRights.FullControl, _
                            System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.InheritOnly, _
                            System.Security.AccessControl.AccessControlType.Allow))


            pdInfo.SetAccessControl(directorySec)
        Catch ex As Exception

        End Try

        Try
            directorySec.AddAccessRule( _
                New System.Security.AccessControl.FileSystemAccessRule("IIS_IUSRS", _
                    System.Security.AccessControl.FileSystemRights.FullControl, _
                    System.Security.AccessControl.AccessControlType.Allow))
            directorySec.AddAccessRule( _
                        New System.Security.AccessControl.FileSystemAccessRule("IIS_IUSRS", _
                            System.Security.AccessControl.FileSystemRights.FullControl, _
                            System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.InheritOnly, _
                            System.Security.AccessControl.AccessControlType.Allow))


            pdInfo.SetAccessControl(directorySec)
        Catch ex As Exception

        End Try


    End Sub

#End Region


#Region "Select Static Date Functionality"

    ''' <summary>
    ''' Returns the date value on the basis of the selected report frequency.
    ''' </summary>
    ''' <param name="Ps_Freq">Display or List name according to selection in drop down list selection in VB form</param>
    ''' <param name="ld_StaticStartDate"></param>
    ''' <param name="ld_StaticEndDate"></param>
    ''' <remarks></remarks>
    Public Sub gp_selStaticDate(ByVal Ps_Freq As String, ByRef ld_StaticStartDate As DateTime, ByRef ld_StaticEndDate As DateTime)


        ' Both dates come back through the ByRef arguments, and the frequency text is matched
        ' trimmed and upper-cased. Several cases pass a date through FormatDateTime with ShortDate
        ' and back, which drops the time part by converting through the current culture's short
        ' date text.
        Dim lYear As String
        '========================================================
        'DayOfWeek Calculator
        '1=Sun
        '2=Mon
        '3=Tue
        '4=Wed
        '5=Thur
        '6=Fri
        '7=Sat
        Dim DayOfWeek As Integer
        ' Quarter holds the month's place inside its calendar quarter, from 1 to 3. It is used to
        ' step back to the quarter's first month.
        Dim Quarter As Short

        If Ps_Freq = "" Then
            Ps_Freq = "Today's Date"
        End If

        '--------------------------------------------------------------------------------------
        Select Case Trim(UCase(Ps_Freq))
            Case "THIS WEEK TO DATE"
                ' Weekday counts Sunday as 1, so the start moves back DayOfWeek - 1 days. On a
                ' Wednesday (4) it goes back 3 days, to Sunday.
                DayOfWeek = Weekday(Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -DayOfWeek + 1, ld_StaticEndDate), DateFormat.ShortDate)

                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "THIS MONTH TO DATE"

                ' Stepping back Day - 1 days lands on the first of the month; the 17th goes back
                ' 16 days, to the 1st.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "THIS QUARTER TO DATE"
                ' Months 4 to 12 use Mod 3 and months 1 to 3 use their own number; a 0 (months 6,
                ' 9 and 12) becomes 3. May gives 2, so the start steps back one month to April and
                ' then to April 1. February also gives 2 and lands on January 1.
                If Today.Month > 3 Then
                    Quarter = Today.Month Mod 3
                Else
                    Quarter = Today.Month

                End If
                If Quarter = 0 Then
                    Quarter = 3

                End If

                ld_StaticStartDate = DateAdd(DateInterval.Month, -Quarter + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)

                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "THIS YEAR TO DATE"
                ' Going back DayOfYear - 1 days lands on January 1.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)

                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "THIS YEAR"
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ' Twelve months after January 1, less one day, gives December 31 of the same year.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "THIS FISCAL YEAR TO DATE"

                ' The fiscal-year start comes from the session value gs_CoFYBeginDate. It must
                ' hold text that CDate can read in the current culture.
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))

                ld_StaticEndDate = CDate(Now.ToShortDateString)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "THIS FISCAL YEAR"
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "LAST WEEK"
                ' The end is the Saturday before this week. Going back DayOfWeek days from a
                ' Wednesday (4) reaches Saturday, and six days before that is the Sunday that
                ' opens the range.
                DayOfWeek = Weekday(Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)
                ld_StaticEndDate = FormatDateTime(DateAdd(DateInterval.Day, -DayOfWeek, Today), DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -6, ld_StaticEndDate), DateFormat.ShortDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "LAST MONTH"
                ' Take the first of this month, go one month back, then add a month and subtract a
                ' day. From March 10 this gives February 1 to the last day of February.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate) 'Date is always 1 for the first of the month
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "LAST QUARTER"
                ' Going three months back lands inside the previous quarter, and the same place
                ' rule as above finds that quarter's first month. From August 15: May 15, place 2,
                ' so April 1, and the end is a quarter later less a day, June 30. From February 10
                ' the step crosses into the previous year and gives October 1 to December 31.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -3, Today)

                If ld_StaticStartDate.Month > 3 Then
                    Quarter = ld_StaticStartDate.Month Mod 3
                Else
                    Quarter = ld_StaticStartDate.Month

                End If
                If Quarter = 0 Then
                    Quarter = 3
                End If

                ld_StaticStartDate = DateAdd(DateInterval.Month, -Quarter + 1, ld_StaticStartDate)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -ld_StaticStartDate.Day + 1, ld_StaticStartDate)

                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Quarter, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "LAST YEAR"
                ' Only the year of the date one year back is kept. The range is built from "1/1/"
                ' and "December 31 " text, converted in the current culture.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, Today) 'let's get last year

                lYear = ld_StaticStartDate.Year
                ld_StaticStartDate = "1/1/" & lYear
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = "December 31 " & lYear
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
                ' '-----------------------------------------------------------------------------------------------------------------------------------
            Case "TODAY DATE"
                ld_StaticStartDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "AS OF"

                ' AS OF starts at the session value gd_FromDate and ends today. The other AS OF
                ' cases keep this start and only move the end earlier.
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))

                ld_StaticEndDate = Today()
            Case "AS OF LAST MONTH"
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ld_StaticEndDate = DateAdd(DateInterval.Month, -1, Today)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -Today.Day + 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate) 'Date is always 1 for the first of the month
            Case "AS OF LAST YEAR"
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ' The end is December 31 of the previous year, built as text and converted in the
                ' current culture.
                ld_StaticEndDate = DateAdd(DateInterval.Year, -1, Today) 'let's get last year
                lYear = ld_StaticEndDate.Year
                ld_StaticEndDate = "December 31 " & lYear
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
            Case "LAST FISCAL YEAR" 'company fiscal year
                Dim ldCoFYBeginDate As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ' The range is the twelve months that start one year before the session fiscal
                ' start and end the day before that start. A July 1 start gives July 1 of the year
                ' before through June 30.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, ldCoFYBeginDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST FISCAL QUARTER" 'company fiscal Quarter
                Dim ldCoFYBeginDate As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = ldCoFYBeginDate
                ' DateDiff by month counts the month boundaries crossed from the fiscal start to
                ' today; a July 1 start and today November 20 give 4. Each band of three values
                ' picks one quarter. Under 3, including a negative count, gives the quarter just
                ' before the fiscal start, and 4 falls in 3 to 5, giving July 1 to September 30. A
                ' count of 12 or more matches no band: the start stays at the fiscal start and the
                ' end keeps whatever the caller passed in.
                Dim lnDateDiff As Integer = DateDiff(DateInterval.Month, ldCoFYBeginDate, Today())
                'Need to check if first quarter
                If lnDateDiff < 3 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, -3, ldCoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ldCoFYBeginDate)
                ElseIf lnDateDiff >= 3 AndAlso lnDateDiff < 6 Then
                    ld_StaticStartDate = ldCoFYBeginDate
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ldCoFYBeginDate))
                ElseIf lnDateDiff >= 6 AndAlso lnDateDiff < 9 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ldCoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ldCoFYBeginDate))
                ElseIf lnDateDiff >= 9 AndAlso lnDateDiff < 12 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ldCoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ldCoFYBeginDate))
                End If
            Case "THIS FISCAL QUARTER" 'company fiscal Quarter
                Dim ldCoFYBeginDate As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = ldCoFYBeginDate
                ' This uses the same month count as the case above, but each band returns the
                ' quarter that holds today. Four months after a July 1 start gives October 1 to
                ' December 31.
                Dim lnDateDiff As Integer = DateDiff(DateInterval.Month, ldCoFYBeginDate, Today())
                'Need to check if first quarter
                If lnDateDiff < 3 Then
                    ld_StaticStartDate = ldCoFYBeginDate
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ldCoFYBeginDate))
                ElseIf lnDateDiff >= 3 AndAlso lnDateDiff < 6 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ldCoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ldCoFYBeginDate))
                ElseIf lnDateDiff >= 6 AndAlso lnDateDiff < 9 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ldCoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ldCoFYBeginDate))
                ElseIf lnDateDiff >= 9 AndAlso lnDateDiff < 12 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 9, ldCoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, ldCoFYBeginDate))
                End If
            Case "LAST 12 MONTH"

                ' The range runs exactly one year back from today to today, for example March 10
                ' of last year to March 10 of this year.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, Today) 'let's get last year
                ld_StaticEndDate = Today
            Case "CUSTOM"
                ' CUSTOM sets both dates to today.
                ld_StaticStartDate = Today
                ld_StaticEndDate = Today
            Case Else
                ld_StaticStartDate = AOCulture.gf_ConvertToSystemDate("01/01/" & (Today.Year - 10))
                ' The end, December 31 ten years ahead, is parsed in the fixed en-GB dd/MM/yyyy
                ' form, so it does not depend on the current culture.
                DateTime.TryParseExact("31/12/" & (Today.Year + 10), "dd/MM/yyyy", CultureInfo.GetCultureInfo("en-GB"), DateTimeStyles.None, ld_StaticEndDate)
        End Select
    End Sub

#End Region

#Region "File Functionality"

    ''' <summary>
    ''' Read the content of the file and Returns the content.
    ''' </summary>
    ''' <param name="pFilePath">absolute path with filename to be read.</param>
    ''' <returns>Content of htmlTemplate file.</returns>
    ''' <remarks></remarks>
    Public Function gf_ReadTextStreams(ByVal pFilePath As String) As String
        ' The file is opened before the Try, so a missing or locked file throws to the caller. A
        ' failure while reading is caught, and the function then returns Nothing.
        Dim lFileStream As New System.IO.FileStream(pFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim lReadStream As New System.IO.StreamReader(lFileStream)
        Try
            ' The fresh stream is rewound to its start, then ReadToEnd returns the whole file as
            ' one string; Finally closes the reader and the file stream.
            lReadStream.BaseStream.Seek(0, SeekOrigin.Begin)
            Return (lReadStream.ReadToEnd())
        Catch ex As Exception

        Finally
            lReadStream.Close()
            lFileStream.Close()
        End Try
    End Function


#End Region

#Region "Auto Increment"
    ''' <summary>
    ''' Increments the field to display Invoice number particular to each invoice
    ''' </summary>
    ''' <param name="Session"></param>
    ''' <param name="moduleName">Optional parameter , used to mention module name eg. DRAFT</param>
    ''' <returns>A autoincremented number of invoice</returns>
    ''' <remarks>Handles the invoice number increment and checks whether the draft invoice number already exists.</remarks>
    Public Function gf_AutoIncrement(ByVal Session As System.Web.SessionState.HttpSessionState, Optional ByVal moduleName As String = "DRAFT") As String
        ' Any failing statement is skipped, and execution carries on with the next one.
        On Error Resume Next
        ' Only the DRAFT module is handled. Any other name leaves the result unassigned, so the
        ' function returns Nothing.
        If moduleName = "DRAFT" Then
            Dim tempInvoiceNumber As String = "1000"
            Dim ldrValue As String
            Dim lstrQuery As String
            ' The last draft number handed out is read from the LASTDRAFTINVNUM setting through
            ' gf_GetSettings, which reopens the session connection first if it is closed.
            tempInvoiceNumber = gf_GetSettings("", "LASTDRAFTINVNUM", "", "String")
            ' An empty setting counts as 1000, so the first number offered is 1001.
            If (tempInvoiceNumber = "") Then
                tempInvoiceNumber = "1000"
            End If
            tempInvoiceNumber = CStr(CInt(tempInvoiceNumber) + 1)

            ' The loop steps up until no invoice carries the candidate in its angle-bracketed
            ' draft form. With the setting at 1004 and an invoice numbered <1005> already present,
            ' 1005 is skipped and 1006 is returned and stored.
            While (1)
                lstrQuery = "SELECT Count(invoice_number) FROM invoice WHERE invoice_number = '<" & tempInvoiceNumber & ">';"
                ldrValue = gf_ExecuteQueryScalar(lstrQuery, CType(Session("cnGlobal"), SqlClient.SqlConnection))
                If (ldrValue <> "" And ldrValue <> "0") Then
                    tempInvoiceNumber = CType(tempInvoiceNumber, Integer) + 1
                Else
                    Exit While
                End If
            End While
            ' The chosen number is saved before it is returned, so the next call starts after it
            ' even if this draft is never saved as an invoice.
            gf_WriteSettings("", "LASTDRAFTINVNUM", tempInvoiceNumber)
            gf_AutoIncrement = tempInvoiceNumber
        Else

        End If

    End Function
#End Region

#Region "Connection"
    ''' <summary>
    ''' Open and close the connection to database depending on the boolean value
    ''' passed as the parameter boolean that determines whether to open or
    ''' close connection true then open false then close
    ''' </summary>
    ''' <param name="Flag"></param>
    ''' <remarks>Open and close the connection to database depending on the boolean valuepassed as the parameter boolean that determines whether to open orclose connection true then open false then close</remarks>
    Public Sub gp_cnGlobalHost(Optional ByVal Flag As Boolean = True)
        ' True builds the host connection strings from four appSettings and makes sure session
        ' holds a host connection. False only closes that connection if it is open, and leaves the
        ' object in session.
        If Flag = True Then

            ' Each of the four settings must exist, since ToString on a missing value throws
            ' before any connection is made.
            HttpContext.Current.Session("gs_HostServerName") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostServerName").ToString
            HttpContext.Current.Session("gs_HostInitialCatalog") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostInitialCatalog").ToString
            HttpContext.Current.Session("gs_HostsaUID") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostsaUID").ToString
            HttpContext.Current.Session("gs_HostsaPWD") = System.Web.Configuration.WebConfigurationManager.AppSettings("HostsaPWD").ToString
            HttpContext.Current.Session("gs_HostConnectString") = "Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & _
                                                        ";User ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";Password=" & HttpContext.Current.Session("gs_HostsaPWD")
            ' The password-less string is used for the comparison below and in the error text, so
            ' the error text shown here carries no password.
            HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & _
                                                        ";User ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";"

            If (Not HttpContext.Current.Session("cnGlobalHost") Is Nothing) Then
                ' An existing connection is kept only when its ConnectionString reads the same as
                ' the password-less form. Otherwise a new connection built from the full string
                ' replaces it. New connections are stored unopened, so callers must open them
                ' before use.
                If CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection).ConnectionString = HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") Then
                    If CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection).State = ConnectionState.Closed Then
                    End If
                Else
                    Dim cnTemp As New SqlClient.SqlConnection(CType(HttpContext.Current.Session("gs_HostConnectString"), String))
                    Try
                        HttpContext.Current.Session("cnGlobalHost") = cnTemp
                    Catch ex As Exception
                        ' On failure, the page gets an HTML error from gf_BuildHTMLErrMsg with the
                        ' product name from session and the exception details, and the response
                        ' ends there.
                        Dim ls_Warning As String
                        Dim ls_Instruction As String
                        ls_Warning = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_Warning += "Database Connection String : " & HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") & "<BR>"
                        ls_Warning += "Error Message:-  " + ex.Message + "<BR>"
                        ls_Warning += "Error Stack Trace :-  " + ex.StackTrace + "<BR>"
                        ls_Warning += "Error Source :-  " + ex.Source + "<BR><BR><BR>"
                        ls_Instruction = "Please contact BillQuick online administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Warning, ls_Instruction, ""))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' With no connection in session yet, one is created and stored unopened in the
                ' same way.
                Dim cnTemp As New SqlClient.SqlConnection(CType(HttpContext.Current.Session("gs_HostConnectString"), String))
                Try
                    HttpContext.Current.Session("cnGlobalHost") = cnTemp
                Catch ex As Exception
                    Dim ls_Warning As String
                    Dim ls_Instruction As String
                    ls_Warning = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    ls_Warning += "Database Connection String : " & HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") & "<BR>"
                    ls_Warning += "Error Message:-  " + ex.Message + "<BR>"
                    ls_Warning += "Error Stack Trace :-  " + ex.StackTrace + "<BR>"
                    ls_Warning += "Error Source :-  " + ex.Source + "<BR><BR><BR>"
                    ls_Instruction = "Please contact BillQuick online administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Warning, ls_Instruction, ""))
                    HttpContext.Current.Response.End()
                End Try
            End If

        Else
            If Not (HttpContext.Current.Session("cnGlobalHost")) Is Nothing Then
                ' Closing leaves the connection object in session, so a later call with True can
                ' keep and reuse it.
                If CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection).Close()
                End If
            End If
        End If
    End Sub
#End Region


#Region "Build Session Expire Message"

    ''' <summary>
    ''' Resolves the redirect URLs used for the hosted-mode session expiry message.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub gp_Build_HostMode_SessionExpireMessage(Optional ByVal pCustomRedirectURL As String = "")
        'Expire Message is display when user attempt to click anything while
        'timeout period , to avoid this expire msg Function is created for 
        'Timelock timeout and AO Session expire.

        Dim lstrHostSubscriptionModeURL As String = "" 'Default.aspx
        Dim lstrRedirectURL As String = "" 'Default.aspx

        If pCustomRedirectURL = "" Then
            Try
                lstrHostSubscriptionModeURL = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString
            Catch ex As Exception
                lstrHostSubscriptionModeURL = "../../defaulthost.aspx"
            End Try
            lstrRedirectURL = "defaulthost.aspx"
        Else
            lstrHostSubscriptionModeURL = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
            lstrRedirectURL = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
        End If
    End Sub
    Private Sub gp_Build_WebSuite_SessionExpireMessage(Optional ByVal pCustomRedirectLocation As String = "")
        Dim lstrRedirect_CheckOnSessionEnd As String = "" '"../default.aspx"
        Dim lstrRedirect_WhenSessionTerminatesAndMainPageEnds As String = "" '"default.aspx"
        If pCustomRedirectLocation = "" Then
            lstrRedirect_CheckOnSessionEnd = "../default.aspx"
            lstrRedirect_WhenSessionTerminatesAndMainPageEnds = "default.aspx"
        Else
            lstrRedirect_CheckOnSessionEnd = pCustomRedirectLocation
            lstrRedirect_WhenSessionTerminatesAndMainPageEnds = pCustomRedirectLocation
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Works out the caller's address in this order: the forwarded-for header, then the direct
    ''' remote address, then this server's own address when the result so far is loopback, empty or
    ''' IPv6. Any unexpected failure returns an empty string.
    ''' </summary>
    Public Function gf_GetClientIPAddress() As String
        Try
            Dim LsHostName As String = ""
            Dim strUser_Host_Address As String = ""

            Try
                'Lets we try to get Host details using "HostName"
                Dim objDNS As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                LsHostName = objDNS.HostName.ToUpper()
            Catch ex As Exception

            End Try

            'If we got invalid Host name then we try to get using IPAddress of client
            strUser_Host_Address = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            ' With a proxy chain in X-Forwarded-For, the last comma-separated entry is taken: the
            ' one added by the proxy nearest this server.
            If Not String.IsNullOrEmpty(strUser_Host_Address) Then
                Dim arrProxyAddress As String() = strUser_Host_Address.Split(",")
                strUser_Host_Address = arrProxyAddress(arrProxyAddress.Length - 1)
            Else
                strUser_Host_Address = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If

            ' An address that is loopback, empty or contains ":" (IPv6) is replaced by the first
            ' address of this server's own host entry. If that is IPv6 too, the first address from
            ' Dns.Resolve is used instead.
            If strUser_Host_Address = "127.0.0.1" OrElse String.IsNullOrEmpty(strUser_Host_Address) OrElse strUser_Host_Address.Contains(":") Then
                'Lets derive ip address from LocalHostDetails
                Try
                    ' Getting the local machine Name
                    Dim LocalHostName As String = System.Net.Dns.GetHostName()
                    ' Getting the local ip address collection
                    Dim strIPAddresses As [String] = System.Net.Dns.GetHostAddresses(LocalHostName).GetValue(0).ToString()
                    strUser_Host_Address = strIPAddresses
                    Dim HostDetailsUsingName As System.Net.IPHostEntry = System.Net.Dns.Resolve(LocalHostName)
                    Dim ipAddress As System.Net.IPAddress = System.Net.IPAddress.Parse(strIPAddresses)
                    If ipAddress.AddressFamily.ToString() = System.Net.Sockets.ProtocolFamily.InterNetworkV6.ToString() Then
                        strUser_Host_Address = HostDetailsUsingName.AddressList(0).ToString()
                    End If
                Catch ex As Exception

                End Try
            End If
            ' Because an empty host name is filled from the address here, the check below returns
            ' empty only when no address was found.
            If String.IsNullOrEmpty(LsHostName) Then
                LsHostName = strUser_Host_Address
            End If

            If String.IsNullOrEmpty(LsHostName) OrElse String.IsNullOrEmpty(strUser_Host_Address) Then
                Return String.Empty
            Else
                Return strUser_Host_Address
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


End Module

Imports ArchiOffice
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState


Namespace Global.ElriTec
''' <summary>
''' Serves AJAX calls from a contact page, each picked by the "operation" query-string value, and
''' answers with plain text or hand-built JSON. Every operation reads its inputs from the posted
''' form or the session and uses the SqlConnection kept in session under "cnGlobal" for queries
''' built as strings, with values passed through SqlEncode. The active/inactive and billing-checkbox
''' operations share one method, which branches on the ls_FunctionName field set by ProcessRequest
''' just before the call. Failures are caught inside each operation and answered with an empty
''' string, or "false" for the checkbox saves.
''' </summary>
Public Class ContactAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Holds which of the two checkbox operations saveContactActiveInactive should perform. Only
    ''' those two branches set it, and IsReusable returning False gives each request a fresh
    ''' handler, so the value never carries across requests.
    ''' </summary>
    Dim ls_FunctionName As String

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' The operation name is upper-cased before comparing, so "saveNewContactName" and
        ' "SAVENEWCONTACTNAME" both match. An unknown name falls through every branch and writes
        ' nothing.
        If (context.Request.QueryString("operation").ToUpper = "SAVECONTACTACTIVEINACTIVE") Then
            ls_FunctionName = "saveContactActiveInactive"
            saveContactActiveInactive(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "SAVECONTACTBILLINGCHECKBOX") Then
            ls_FunctionName = "saveContactBillingCheckbox"
            ' Calls the same method as the branch above; the different ls_FunctionName makes it
            ' take the billing/directory/mailing/sync path instead of the active path.
            saveContactActiveInactive(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "SAVENEWCONTACTNAME") Then
            ls_FunctionName = "SaveNewContactName"
            SaveNewContactName(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "RENAMEADDRESSTAB") Then
            RenameAddressTab(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "SWAPADDRESSTABS") Then
            SwapAddressTabs(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "CHECKFORDEFAULTTABNAMES") Then
            CheckForDefaultTabNames(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "CANDELETETAB") Then
            CanDeleteTab(context)
        ElseIf (context.Request.QueryString("operation").ToUpper = "GETNEWCOMMUNICATIONTYPE") Then
            GetNewCommunicationType(context)
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal, e.g. O'Neil
    ''' becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlEncode(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

    ''' <summary>
    ''' Looks up the posted communication type and returns its image URL and system type id as
    ''' {"URL":"...","System_ID":"..."}. Any failure, including no row for the id in the session's
    ''' cached "CommunicationDD" table, writes nothing.
    ''' </summary>
    Protected Sub GetNewCommunicationType(ByVal context As HttpContext)
        Try
            Dim ls_ContactId As String = context.Session("ContactId")
            Dim ls_CommId As String = context.Request.Form("Communication_type")


            Dim item_Image As String = gf_ExecuteQueryScalar("Select item_image FROM pref_communication_types where communication_type_id='" & SqlEncode(ls_CommId) & "'", DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The stored item_image is stripped of "&nbsp;" and treated as 0 when empty, then used
            ' as a value of the Image_Type_Vale enum. The member's name becomes the file name,
            ' with each "__" turned into ".", so a member named a__gif gives "../images/a.gif".
            Dim URL As String = "../images/" + [Enum].GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(If(item_Image.Replace("&nbsp;", "") & "" = "", 0, item_Image))).Replace("__", ".")
            ' Reads system_type_id from the session's cached DataTable rather than the database;
            ' Select(...)(0) needs at least one matching row.
            Dim systemTypeId As String = CType(HttpContext.Current.Session("CommunicationDD"), DataTable).Select("communication_type_id ='" & SqlEncode(ls_CommId) & "'")(0)("system_type_id").ToString()
            Dim ls_JSON As String = ""
            ls_JSON = "{""URL"":""" & URL & """" & "," & """System_ID"":""" & systemTypeId & """}"
            context.Response.Write(ls_JSON)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets the tab name of one address and then reads it back, so the client receives the value as
    ''' the database stores it rather than an echo of its input.
    ''' </summary>
    Protected Sub RenameAddressTab(ByVal context As HttpContext)
        Try
            Dim ls_sql As String = ""
            Dim ls_ContactId As String = context.Request.Form("ContactId")
            Dim ls_AddressId As String = context.Request.Form("adressid")
            Dim ls_tabname As String = context.Request.Form("tab_name")
            ls_sql = "UPDATE address SET tab_name='" & SqlEncode(ls_tabname) & "' WHERE address_id='" & SqlEncode(ls_AddressId) & "'"
            gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
            ls_sql = "Select tab_name FROM address WHERE address_id='" & SqlEncode(ls_AddressId) & "'"
            context.Response.Write(gf_ExecuteQueryScalar(ls_sql, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection)))

        Catch ex As Exception
            context.Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Renumbers a contact's address tabs in the order the client sends and returns their names in
    ''' the new order.
    ''' </summary>
    Protected Sub SwapAddressTabs(ByVal context As HttpContext)
        Try
            Dim ls_Query As String = ""
            Dim ls_Tabs As String = context.Request.Form("Tabs")
            ' "Tabs" holds name/id pairs joined by '#', e.g. "Home#A1#Work#B2". The loop steps by
            ' 2 and uses only the second element of each pair.
            Dim arrTabs() As String = ls_Tabs.Split(CChar("#"))
            Dim ls_ContactId As String = context.Request.Form("ContactId")
            Dim counter As Integer = 1
            Dim ls_SwappedTabs As String = ""
            For i As Integer = 0 To arrTabs.Length - 1 Step 2
                ' With the example above, address A1 gets tab_number 1 and B2 gets 2. An odd
                ' number of elements makes arrTabs(i + 1) run past the end, and the catch writes
                ' an empty response.
                ls_Query = "UPDATE address SET tab_number='" & counter.ToString() & "' WHERE contact_id='" & SqlEncode(ls_ContactId) & "' AND address_id='" & SqlEncode(arrTabs(i + 1).Trim()) & "'"
                gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Query)
                counter += 1
            Next
            ' Rereads the tab names sorted by the new numbers; blank names are skipped and the
            ' rest joined by '#', so rows "Home", "", "Work" yield "Home#Work".
            ls_Query = "Select tab_name FROM address WHERE contact_id='" & SqlEncode(ls_ContactId) & "' ORDER BY tab_number"
            Dim dtContactTabs As DataTable = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Query)
            For Each dRow As DataRow In dtContactTabs.Rows
                If (dRow("tab_name").ToString().Trim() <> "") Then
                    If ls_SwappedTabs = "" Then
                        ls_SwappedTabs = dRow("tab_name")
                    Else
                        ls_SwappedTabs = ls_SwappedTabs & "#" & dRow("tab_name")
                    End If
                End If
            Next
            context.Response.Write(ls_SwappedTabs.Trim())
        Catch ex As Exception
            context.Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the tab names that are still unused, as {"valuesLeft":"false"} or
    ''' {"valuesLeft":"true","0":"Home","1":"Work",...}.
    ''' </summary>
    Protected Sub CheckForDefaultTabNames(ByVal context As HttpContext)
        Try
            Dim ls_Sql As String = ""
            Dim ls_ContactId As String = context.Request.Form("ContactId")
            Dim ls_JSON As String = ""
            Dim Default_adress_Tabs_DT As DataTable

            ' The condition is False only when ContactId was not posted at all (Nothing). An empty
            ' string still takes the first branch.
            If (If(ls_ContactId Is Nothing AndAlso ls_ContactId & "" = "", 0, 1)) Then
                ' Contact case: value-list descriptions for this client that none of this
                ' contact's address tabs use yet. The CASE maps empty descriptions to 'undefined'
                ' and 'undefined' tab names to '' so the two sides compare alike.
                ls_Sql = "SELECT DISTINCT  Case WHEN convert(varchar(100),[value_lists_values].description)='' THEN 'undefined' ELSE convert(varchar(100),[value_lists_values].description) END  AS tab_name"
                ls_Sql = ls_Sql & " from  [value_lists_values] where vl_id=19 AND "
                ls_Sql = ls_Sql & "convert(varchar(100),[value_lists_values].description ) NOT IN "
                ls_Sql = ls_Sql & "(SELECT Case WHEN convert(varchar(100),tab_name)='undefined' THEN '' Else convert(varchar(100),tab_name)  END  from address"
                ls_Sql = ls_Sql & " where contact_id = '" & SqlEncode(ls_ContactId) &
                "') and ol_client_id = " & CInt(HttpContext.Current.Session("gs_ol_client")) & " AND description <> '';"
            Else
                ' No-contact case: preferred tab names that no address row uses at all.
                ls_Sql = "SELECT DISTINCT  convert(varchar(100),[pref_address_tab].description) AS tab_name"
                ls_Sql = ls_Sql & " from  [pref_address_tab] WHERE convert(varchar(100),[pref_address_tab].description ) NOT IN (SELECT convert(varchar(100),tab_name) from address) "
            End If

            Default_adress_Tabs_DT = gf_GetDataTable(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Sql, 0, DataRowType.Anyrows, CInt(HttpContext.Current.Session("MaximumRecords")), True)
            context.Response.ContentType = "application/json"

            If Default_adress_Tabs_DT.Rows.Count <= 0 Then
                ls_JSON = "{""valuesLeft"":""false""}"
            Else
                ls_JSON = "{""valuesLeft"":""true"""
                For i As Integer = 0 To Default_adress_Tabs_DT.Rows.Count - 1

                    ' Keys are the row positions as strings, so the client reads the names by
                    ' index next to the valuesLeft flag.
                    ls_JSON = ls_JSON & "," & """" & i.ToString & """" & ":" & """" & Default_adress_Tabs_DT.Rows(i)("tab_name").ToString & """"

                Next

                ls_JSON = ls_JSON & "}"
            End If


            context.Response.Write(ls_JSON)
        Catch ex As Exception
            context.Response.Write("")
        End Try

    End Sub

    ''' <summary>
    ''' Answers {"canDelete":"yes"} or {"canDelete":"no"} for one address tab. A tab whose
    ''' billing_flag is not "1" can always be deleted.
    ''' </summary>
    Protected Sub CanDeleteTab(ByVal context As HttpContext)

        Try
            Dim ls_Sql As String = ""
            Dim ls_ContactId As String = context.Request.Form("ContactId")
            Dim ls_AddressId As String = context.Request.Form("AddressId")
            Dim ls_JSON As String = ""
            Dim ls_BillingFlag As String = ""
            Dim ls_invoice_count As String = ""

            If (If(ls_ContactId Is Nothing AndAlso ls_ContactId & "" = "", 0, 1)) Then
                ls_Sql = "Select billing_flag from address where contact_id='" & SqlEncode(ls_ContactId) & "' and address_id='" & SqlEncode(ls_AddressId.ToString()) & "'"
            End If
            ls_BillingFlag = gf_ExecuteQueryScalar(ls_Sql, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If ls_BillingFlag <> "1" Then
                ls_JSON = "{""canDelete"":""yes""}"
                context.Response.Write(ls_JSON)
                Exit Sub
            Else
                ls_Sql = "SELECT COUNT(contact_id) FROM invoice WHERE contact_id='" & SqlEncode(ls_ContactId) & "'"
                ls_invoice_count = gf_ExecuteQueryScalar(ls_Sql, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                If ls_invoice_count <> "" Then
                    ' True only when the invoice count is numeric and zero; any invoices make the
                    ' answer "no".
                    If (If(Not IsNumeric(ls_invoice_count) OrElse CInt(ls_invoice_count) <> 0, 0, 1)) Then
                        ' The transaction count is checked next, so a billing tab can be deleted
                        ' only when the contact has neither invoices nor transactions, e.g. 0 and
                        ' 0 gives "yes", 0 and 3 gives "no".
                        ls_Sql = "SELECT COUNT(contact_id) FROM transaction_table WHERE contact_id='" & SqlEncode(ls_ContactId) & "'"
                        ls_invoice_count = gf_ExecuteQueryScalar(ls_Sql, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If CInt(ls_invoice_count) = 0 Then
                            ls_JSON = "{""canDelete"":""yes""}"
                            context.Response.Write(ls_JSON)
                            Exit Sub
                        End If
                    End If
                End If

            End If
            ls_JSON = "{""canDelete"":""no""}"
            context.Response.Write(ls_JSON)
        Catch ex As Exception
            context.Response.Write("")
        End Try

    End Sub

    ''' <summary>
    ''' Saves or just loads a contact's first, middle and last name and returns them as
    ''' "first|middle|last".
    ''' </summary>
    Protected Sub SaveNewContactName(ByVal context As HttpContext)
        Try
            Dim ls_ContactId As String
            Dim ls_Sql As String = ""
            Dim ls_FirstName As String
            Dim ls_LastName As String
            Dim ls_MiddleName As String
            Dim ls_Clc_Name As String
            Dim bolIsSave As Boolean
            ls_ContactId = context.Request.Form("hiddenContactId")
            ls_FirstName = context.Request.Form("CFN")
            ls_MiddleName = context.Request.Form("CMI")
            ls_LastName = context.Request.Form("CLN")
            ' IsSave is converted implicitly from the posted text, e.g. "true"; text that doesn't
            ' convert throws and the catch writes an empty response.
            bolIsSave = context.Request.Form("IsSave")
            ls_Clc_Name = context.Request.Form("Clc_Name")
            If bolIsSave = True Then
                ' Besides the three parts and the display name, contact_name is rebuilt as "First
                ' Middle Last" with single spaces. The N'' literals keep Unicode characters.
                ls_Sql = "UPDATE Contact SET first_name = N'" & SqlEncode(ls_FirstName) & "',middle_initial = N'" & SqlEncode(ls_MiddleName) & "',last_name = N'" & SqlEncode(ls_LastName) & "', clc_contact_name_display = N'" & SqlEncode(ls_Clc_Name) & "',contact_name = N'" & SqlEncode(ls_FirstName) & " " & SqlEncode(ls_MiddleName) & " " & SqlEncode(ls_LastName) & "' WHERE contact_id='" & SqlEncode(ls_ContactId) & "'"
                gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Sql)

                ' Keeps the linked user account's name in step with the contact, built from first
                ' and last name only.
                ls_Sql = "UPDATE user_table SET clc_user_name = N'" & SqlEncode(ls_FirstName) & "' + ' ' + N'" & SqlEncode(ls_LastName) & "' WHERE contact_id='" & SqlEncode(ls_ContactId) & "'"
                gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Sql)
            End If

            ls_Sql = "select ISNULL(first_name,'') + '|' + ISNULL(middle_initial,'') + '|' + ISNULL(last_name,'') as Name from Contact WHERE contact_id='" & SqlEncode(ls_ContactId) & "'"
            ' Load requests get a "FillDialog|" prefix so the client can tell them from save
            ' replies, e.g. "FillDialog|Ann||Lee" for a contact without a middle initial.
            If bolIsSave = False Then
                context.Response.Write("FillDialog|" & gf_ExecuteQueryScalar(ls_Sql, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection)))
            Else
                context.Response.Write(gf_ExecuteQueryScalar(ls_Sql, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection)))
            End If

        Catch ex As Exception
            context.Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Handles both checkbox operations and answers "true", or "false" when anything throws, such
    ''' as an unparsable contact id.
    ''' </summary>
    Protected Sub saveContactActiveInactive(ByVal context As HttpContext)
        Try
            context.Response.ContentType = "text/plain"
            Dim ls_ContactId As String = context.Request.Form("hiddenContactId")
            Dim objContactdetails As New Contact(Guid.Parse(ls_ContactId))
            Dim objContactAddressInfo As New ContactAddressdetails
            objContactdetails.contact_id = Guid.Parse(ls_ContactId)
            objContactAddressInfo.contact_id = Guid.Parse(ls_ContactId)
            ' Only the third character of "selectedtab" is taken as the tab number, e.g. "tb3"
            ' gives 3. A non-digit there makes CInt throw.
            Dim ls_selectedtab As String = Microsoft.VisualBasic.Mid(context.Request.Form("selectedtab"), 3, 1)
            If Not ls_selectedtab = "" Then
                objContactAddressInfo.tab_number = CInt(ls_selectedtab)
            End If
            Dim ls_Query As String = ""
            If ls_FunctionName = "saveContactActiveInactive" Then
                ' Activating links the contact to the session's user and client in user_contact;
                ' deactivating removes that link. The contact's own flag is saved by the Update
                ' call further down.
                If CBool(context.Request.Form("clc_flag_active")) Then
                    objContactdetails.clc_flag_active = 1
                    ls_Query = "INSERT INTO user_contact (user_contact_id,contact_id, user_id,ol_client_id) VALUES (NEWID(), '" & SqlEncode(ls_ContactId) & "', '" & HttpContext.Current.Session("gs_user_id") & "', '" & HttpContext.Current.Session("gs_ol_client") & "')"
                    gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Query)
                Else
                    objContactdetails.clc_flag_active = 0
                    ls_Query = "DELETE FROM user_contact WHERE contact_id = '" & SqlEncode(ls_ContactId) & "' AND user_id = '" & HttpContext.Current.Session("gs_user_id") & "'" &
               "AND ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
                    gf_ExecuteQuery(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_Query)
                End If
            End If

            If ls_FunctionName = "saveContactBillingCheckbox" Then
                Dim sObjId As String = context.Request.Form("ObjId")
                If sObjId = "chkBilling" Then
                    ' Counts the contact's invoices joined with transactions. Only when the count
                    ' is zero does the contact's billing colour change, yellow when checked and
                    ' white when unchecked. The address billing_flag follows the checkbox either
                    ' way.
                    ls_Query = "SELECT COUNT(I.contact_id) FROM invoice I LEFT JOIN transaction_table T ON I.contact_id=T.contact_id WHERE I.contact_id='" & SqlEncode(ls_ContactId) & "'"
                    ls_Query = gf_ExecuteQueryScalar(ls_Query, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If CBool(context.Request.Form("objFlag")) = True Then
                        If CInt(ls_Query) = 0 Then
                            objContactdetails.clc_flag_billing = "yellow"
                        End If
                        objContactAddressInfo.billing_flag = 1
                        objContactdetails.Update()
                    Else
                        If CInt(ls_Query) = 0 Then
                            objContactdetails.clc_flag_billing = "white"
                        End If
                        objContactAddressInfo.billing_flag = 0
                        objContactdetails.Update()
                    End If

                ElseIf sObjId = "chkDirectory" Then
                    If CBool(context.Request.Form("objFlag")) = True Then
                        objContactAddressInfo.directory_flag = 1
                        objContactdetails.Update()
                    Else
                        objContactAddressInfo.directory_flag = 0
                        objContactdetails.Update()
                    End If

                ElseIf sObjId = "chkMailing" Then
                    If CBool(context.Request.Form("objFlag")) = True Then
                        objContactAddressInfo.mailing_flag = 1
                        objContactdetails.Update()
                    Else
                        objContactAddressInfo.mailing_flag = 0
                        objContactdetails.Update()
                    End If


                ElseIf sObjId = "chkSync" Then
                    If CBool(context.Request.Form("objFlag")) = True Then
                        objContactAddressInfo.sync_flag = 1
                        objContactdetails.Update()
                    Else
                        objContactAddressInfo.sync_flag = 0
                        objContactdetails.Update()
                    End If
                End If
            End If
            ' Saves the contact for every path, including the active/inactive one, which does not
            ' call Update earlier.
            objContactdetails.Update()
            ' Address-level flags are written only when a tab was selected. Each write uses the
            ' flag value set above for the same ObjId, so an ObjId outside the four checkbox names
            ' writes no address flag.
            If Not ls_selectedtab = "" Then
                Dim strObjId As String = context.Request.Form("ObjId")
                If strObjId = "chkBilling" Then
                    objContactAddressInfo.Update_AddressBillingFlag(objContactAddressInfo.contact_id, objContactAddressInfo.tab_number, objContactAddressInfo.billing_flag)
                Else
                    If strObjId = "chkDirectory" Then
                        objContactAddressInfo.Update_AddressDirectoryFlag(objContactAddressInfo.contact_id, objContactAddressInfo.tab_number, objContactAddressInfo.directory_flag)
                    Else
                        If strObjId = "chkMailing" Then
                            objContactAddressInfo.Update_AddressMailingFlag(objContactAddressInfo.contact_id, objContactAddressInfo.tab_number, objContactAddressInfo.mailing_flag)
                        Else
                            If strObjId = "chkSync" Then
                                objContactAddressInfo.Update_AddressSyncFlag(objContactAddressInfo.contact_id, objContactAddressInfo.tab_number, objContactAddressInfo.sync_flag)
                            End If
                        End If
                    End If
                End If
            End If
            context.Response.Write("true")
        Catch ex As Exception
            context.Response.Write("false")
        End Try


    End Sub

    ''' <summary>
    ''' False makes ASP.NET create a new handler per request, which keeps ls_FunctionName private to
    ''' each request.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
End Namespace

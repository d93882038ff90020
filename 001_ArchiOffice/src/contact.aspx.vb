Imports System.Data
Imports System.Data.SqlClient
Partial Class ContactEdit
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared scratch table: fp_AfterRecordDelete and fp_GetTabs each overwrite it with their own
    ''' query result, so its contents are only valid right after the call that filled it.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Class-level row variable that fp_GetTabs uses as its loop variable. It keeps pointing at the
    ''' last row after the loop ends.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' fp_GetAddressDetails replaces this with a new SQLNative on every call, so no state carries
    ''' over between loads.
    ''' </summary>
    Dim sqlnative As SQLNative
    ''' <summary>
    ''' fp_saveaddressfields fills this and fp_GetSavedAddressField writes it back into txt_zip. It
    ''' only holds a value between those two calls.
    ''' </summary>
    Dim fs_zip As String

    ''' <summary>
    ''' fp_GetTabs fills this with '#'-joined name/id pairs, e.g. tabs Home (id A) and Work (id B)
    ''' give "Home#A#Work#B". It stays empty when no contact is loaded, because only that query
    ''' returns address_id.
    ''' </summary>
    Protected WithEvents hdnTabAddressIds As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds the '#'-joined tab names after each is trimmed and cut to 15 characters, e.g.
    ''' "Home#Work".
    ''' </summary>
    Protected WithEvents hdnTabName As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds the number of rows returned by the tab query in fp_GetTabs. That count includes rows
    ''' whose name was blank and therefore skipped.
    ''' </summary>
    Protected WithEvents hdnTabCount As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Only the third character of this value is read, as a single digit. For example, a value
    ''' whose third character is "3" selects tab 3. Tab numbers above 9 cannot be expressed this
    ''' way.
    ''' </summary>
    Protected WithEvents hdnSelectedTab As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Like the two flags below, this mirrors its checkbox as the text "True" or "False".
    ''' fp_GetAddressDetails sets it when an address row is loaded.
    ''' </summary>
    Protected WithEvents Hidden_flag_billing As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_flag_mailing As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hidden_flag_directory As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Lists tab names this contact has not used yet. fp_GetTabs shows it only when at least one
    ''' such name exists.
    ''' </summary>
    Protected WithEvents ddtabs As Global.System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' fp_GetTabs shows this free-text box instead of ddtabs when no unused tab name remains.
    ''' </summary>
    Protected WithEvents txtTabname As Global.System.Web.UI.HtmlControls.HtmlInputText

    ''' <summary>
    ''' Renumbers the contact's remaining address tabs as 1..n, keeping their current order, so a
    ''' deleted tab leaves no gap. For example, tabs 1, 3, 4 become 1, 2, 3. Each update runs on its
    ''' own, so if one fails, the earlier ones stay applied and the error goes to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_AfterRecordDelete()

        Try

            ' For Changing tab number after deleting a tab
            ls_SQL = "SELECT contact_id,tab_number,address_id FROM address where contact_id= '" & ViewState("ContactId").ToString() & "'  ORDER BY tab_number"
            dt = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
            ' The loop index plus one becomes the new tab number. Because the query orders by
            ' tab_number, the relative order of the tabs is kept.
            For intTabNumber = 0 To dt.Rows.Count - 1
                Dim ls_UpadateTabnumverQuery As String = "Update address Set tab_number = @tab_number where address_id = @address_id"
                Dim cmdUpdateTabnumber As New SqlCommand
                cmdUpdateTabnumber = New SqlCommand(ls_UpadateTabnumverQuery, Session("cnGlobal"))
                cmdUpdateTabnumber.Parameters.AddWithValue("@tab_number", intTabNumber + 1)
                ' Item(2) is address_id only because of the column order in the SELECT above;
                ' reordering those columns would update the wrong key.
                cmdUpdateTabnumber.Parameters.AddWithValue("@address_id", dt.Rows(intTabNumber).Item(2).ToString())
                cmdUpdateTabnumber.ExecuteNonQuery()
            Next
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a template document to the path in hdndocPath and replaces merge fields in the copy
    ''' with this contact's data. The template path is hdndocPath with "copy" removed. LABEL and
    ''' ENVELOPE are handled the same way; any other pType leaves lFileInfo unset, and the resulting
    ''' exception is caught by the inner Catch and shown through Alert.
    ''' </summary>
    Private Sub fp_PrintEnvelopesAndLabels(pType As String)
        If ViewState("ContactId") IsNot Nothing Then
            Dim lFileInfo As IO.FileInfo
            Dim lFileInfoDest As IO.FileInfo
            Dim ls_DestFileName As String
            ' Document root; both the template and the copy must resolve inside it before any file
            ' is touched.
            Dim ls_DocPath As String = Document.get_DocumentPath("", 1)
            ls_DestFileName = ""
            Try
                Select Case pType.ToUpper
                    Case "LABEL"
                        ' Every occurrence of "copy" is removed, case-sensitively. For example,
                        ' "...\Labelcopy.docx" is read from "...\Label.docx".
                        lFileInfo = New IO.FileInfo(hdndocPath.Value.Replace("copy", ""))
                        ls_DestFileName = hdndocPath.Value
                    Case "ENVELOPE"
                        lFileInfo = New IO.FileInfo(hdndocPath.Value.Replace("copy", ""))
                        ls_DestFileName = hdndocPath.Value
                End Select
                Try
                    ' The template must exist, and both paths must lie under the document root.
                    ' Otherwise nothing is copied, but the communication grid below is still
                    ' refreshed.
                    If lFileInfo.Exists AndAlso fp_IsInsideFolder(lFileInfo.FullName, ls_DocPath) AndAlso fp_IsInsideFolder(ls_DestFileName, ls_DocPath) Then
                        gp_ApplyFolderFilePermission(ls_DestFileName)
                        lFileInfoDest = New IO.FileInfo(ls_DestFileName)
                        ' CopyTo without an overwrite argument throws if the destination exists,
                        ' so any older copy is deleted first.
                        If lFileInfoDest.Exists Then
                            lFileInfoDest.Delete()
                        End If
                        lFileInfo.CopyTo(ls_DestFileName)
                        ' The attributes can only be set after CopyTo has created the file.
                        ' lFileInfoDest was built from the same path before the copy.
                        lFileInfoDest.Attributes = IO.FileAttributes.Hidden Or IO.FileAttributes.Directory
                        Dim objProect As New project_doc_mergefield
                        objProect.pContactID = ViewState("ContactId").ToString
                        ' Takes the tab digit from the third character of hdnSelectedTab. A
                        ' non-digit there makes CInt throw, and the message is shown through
                        ' Alert.
                        objProect.pTabIndex = CStr(CInt(hdnSelectedTab.Value.Substring(2, 1)))
                        ' Merge fields are replaced in the copy, so the template itself stays
                        ' unchanged for the next print.
                        objProect.gf_ReplaceMergeFields(ls_DestFileName)
                    End If
                Catch ex As Exception
                    Alert.Show(ex.Message)
                End Try
                ' Runs even when the inner block failed, because the inner Catch swallows the
                ' error.
                fp_FillContactCommunication()
            Catch ioex As IO.IOException
                Alert.Show(ioex.Message)
            Finally
                lFileInfo = Nothing
                lFileInfoDest = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Normalizes both paths to full form, then checks that the path starts with the base plus a
    ''' trailing separator. That separator keeps "C:\Docs" from matching "C:\Docs2\a.doc". An empty
    ''' base means the current directory, and the comparison ignores case.
    ''' </summary>
    Private Function fp_IsInsideFolder(ByVal pPath As String, ByVal pBase As String) As Boolean
        Dim ls_Base As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(pBase), ".", pBase))
        If Not ls_Base.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then ls_Base &= IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(pPath).StartsWith(ls_Base, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Builds the tab hidden fields and the unused-name dropdown. With a contact, it reads up to
    ''' six named address rows for this contact and client, in tab_number order. Without one, it
    ''' reads up to six default names from value list 19. It finishes by registering script that
    ''' shows or hides the invoice and transaction panels.
    ''' </summary>
    Private Sub fp_GetTabs()

        If ViewState("ContactId") IsNot Nothing AndAlso ViewState("ContactId") & "" <> "" Then

            ls_SQL = "SELECT top(6) address_id,convert(nvarchar(100),tab_name) AS name,tab_number  from address where contact_id = '" & ViewState("ContactId").ToString() & "' and tab_name IS NOT NULL AND tab_name <>'' AND ol_client_id = " & CInt(Session("gs_ol_client")) & "  ORDER BY tab_number;"

            dt = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
        Else

            ' Here tab_number is the rank by description while rows come back in sort_order, so
            ' the numbers need not follow row order. There is also no address_id column.
            ls_SQL = "SELECT top(6) rank() OVER (ORDER BY description) AS tab_number, convert(nvarchar(100),[value_lists_values].description) AS name FROM  [value_lists_values] WHERE vl_id=19 AND addflag=1 AND description IS NOT NULL AND description <>'' ORDER BY sort_order;"

            dt = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
        End If

        hdnTabAddressIds.Value = String.Empty
        hdnTabName.Value = String.Empty

        ' Rows with a blank name are left out of both hidden fields but still counted in
        ' hdnTabCount.
        For Each dr In dt.Rows
            If dr("name").ToString.Trim() <> "" Then
                ' The truncated name is written back into the table row, so later reads of
                ' dr("name") in this loop see at most 15 characters.
                dr("name") = Left(dr("name").ToString.Trim(), 15)
                If hdnTabName.Value = "" Then
                    hdnTabName.Value = dr("name")

                Else
                    hdnTabName.Value = hdnTabName.Value & "#" & dr("name")
                End If

                ' Only the contact query returns address_id, so this branch never runs for a new
                ' contact.
                If dr.Table.Columns.Contains("address_id") Then

                    If hdnTabAddressIds.Value = "" Then
                        hdnTabAddressIds.Value = dr("name") & "#" & dr("address_id").ToString
                    Else
                        hdnTabAddressIds.Value = hdnTabAddressIds.Value & "#" & dr("name") & "#" & dr("address_id").ToString
                    End If

                End If
            End If

            ' This is set inside the loop, so when the query returns no rows, hdnTabCount and
            ' Session("tabcount") keep their earlier value.
            hdnTabCount.Value = dt.Rows.Count

        Next

        Session("tabcount") = hdnTabCount.Value

        ''''''For Tab names Dropdown ''''''''''''''''
        If ViewState("ContactId") IsNot Nothing AndAlso ViewState("ContactId") & "" <> "" Then
            ls_SQL = "SELECT DISTINCT  convert(varchar(100),[value_lists_values].description) AS tab_name"
            ls_SQL = ls_SQL & " from  [value_lists_values] where vl_id=19 AND "
            ls_SQL = ls_SQL & "convert(varchar(100),[value_lists_values].description ) NOT IN "
            ls_SQL = ls_SQL & "(SELECT convert(varchar(100),tab_name) from address"
            ls_SQL = ls_SQL & " where tab_name IS NOT NULL AND contact_id = '" & ViewState("ContactId").ToString() & "') and ol_client_id = " & CInt(Session("gs_ol_client")) & " AND description <> ''"
        Else
            ls_SQL = "SELECT DISTINCT  convert(varchar(100),[pref_address_tab].description) AS tab_name"
            ls_SQL = ls_SQL & " from  [pref_address_tab] WHERE convert(varchar(100),[pref_address_tab].description ) NOT IN (SELECT convert(varchar(100),tab_name) from address where tab_name IS NOT NULL AND contact_id = '" & Guid.Empty.ToString() & "') "
        End If
        ' The table is kept in ViewState so the dropdown source survives postbacks.
        ViewState("Tabnames") = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
        If TryCast(ViewState("Tabnames"), DataTable).Rows.Count <= 0 Then
            txtTabname.Style.Add("display", "block")
            ddtabs.Style.Add("display", "none")
        Else
            ddtabs.DataSource = DirectCast(ViewState("Tabnames"), DataTable)
            ddtabs.DataTextField = "tab_name"
            ddtabs.DataValueField = "tab_name"
            ddtabs.DataBind()

            txtTabname.Style.Add("display", "none")
            ddtabs.Style.Add("display", "block")
        End If

        ' Both branches use the key "ShowHidePanels", so only one of the two scripts is registered
        ' per page for that key.
        If fp_IsClient() Then
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "ShowHidePanels", "ShowInvoiceAndTransactionTabs(true)", True)
        Else
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "ShowHidePanels", "ShowInvoiceAndTransactionTabs(false)", True)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when at least one of the contact's addresses has billing_flag = 1. It returns
    ''' False when no contact is set, and also on any error, such as a failed query or a result CInt
    ''' cannot convert.
    ''' </summary>
    Public Function fp_IsClient() As Boolean
        Try
            If ViewState("ContactId") IsNot Nothing AndAlso ViewState("ContactId").ToString <> "" Then
                Dim resutlt As String = mdlData.gf_ExecuteQueryScalar("select COUNT(isnull(billing_flag,0)) from address where contact_id='" & ViewState("ContactId").ToString() & "' and billing_flag=1", Session("cnGlobal"))
                If CInt(resutlt) > 0 Then Return True
                Return False
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads one address tab into the form. The tab number is the third character of pTabnumber,
    ''' IsDelete forces tab 1, and a tab of 0 is treated as 1. The text fields are cleared first, so
    ''' a tab with no row shows empty text boxes.
    ''' </summary>
    Private Sub fp_GetAddressDetails(ByVal pTabnumber As String, Optional ByVal IsDelete As Boolean = False)
        Dim ls_Project_Address_Query As String
        Dim li_Tab_Number As Integer

        sqlnative = New SQLNative

        fp_ClearAddressFields()

        If IsDelete = True Then
            li_Tab_Number = 1
        Else
            li_Tab_Number = CInt(pTabnumber.Substring(2, 1))
        End If

        If li_Tab_Number = 0 Then
            li_Tab_Number = 1
        End If
        ' Once this is set, later calls such as fp_FillContactCommunication and fp_IsClient see a
        ' non-Nothing ContactId.
        If ViewState("ContactId") Is Nothing Then ViewState("ContactId") = Guid.Empty

        ls_Project_Address_Query = String.Empty

        ls_Project_Address_Query = "SELECT * FROM address WHERE contact_id = '" & ViewState("ContactId").ToString() & "' AND tab_number=" & li_Tab_Number

        data_set = sqlnative.ExecuteSqlDataSet(ls_Project_Address_Query)

        ' When no row matches, the fields stay cleared. ViewState("address_id") and the checkboxes
        ' keep their previous values, because only this branch sets them.
        If data_set.Tables(0).Rows.Count > 0 Then

            ' fp_FillContactCommunication reads this address id to choose which communications to
            ' show.
            ViewState("address_id") = Convert.ToString(data_set.Tables(0).Rows(0).Item("address_id"))
            hdnCurrentAddressID.Value = ViewState("address_id")

            txt_companies.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("company_name"))

            txt_salutation.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("salutation"))
            txt_firstname.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("first_name"))
            txt_middleintial.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("middle_initial"))
            txt_lastname.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("last_name"))

            txt_address1.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("address1"))
            txt_address2.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("address2"))
            ' Only the two address lines are trimmed; the other fields keep any surrounding spaces
            ' from the database.
            txt_address1.Text = txt_address1.Text.Trim()
            txt_address2.Text = txt_address2.Text.Trim()
            txt_city.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("city"))
            txt_state.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("state"))
            txt_country.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("country"))
            txt_zip.Text = Convert.ToString(data_set.Tables(0).Rows(0).Item("zip"))

            ' A flag counts as set only when its text is exactly "1". Any other text, including
            ' the empty string produced from DBNull, clears the checkbox.
            If Convert.ToString(data_set.Tables(0).Rows(0).Item("billing_flag")) = "1" Then

                chkBilling.Checked = True
                ' Assigning a Boolean to the hidden field stores the text "True" or "False".
                Hidden_flag_billing.Value = True
            Else

                chkBilling.Checked = False
                Hidden_flag_billing.Value = False
            End If

            If Convert.ToString(data_set.Tables(0).Rows(0).Item("directory_flag")) = "1" Then

                chkDirectory.Checked = True
                Hidden_flag_directory.Value = True
            Else

                chkDirectory.Checked = False
                Hidden_flag_directory.Value = False
            End If

            If Convert.ToString(data_set.Tables(0).Rows(0).Item("mailing_flag")) = "1" Then

                chkMailing.Checked = True
                Hidden_flag_mailing.Value = True
            Else

                chkMailing.Checked = False
                Hidden_flag_mailing.Value = False
            End If

            If Convert.ToString(data_set.Tables(0).Rows(0).Item("sync_flag")) = "1" Then

                chkSync.Checked = True
                Hidden_flag_sync.Value = True
            Else

                chkSync.Checked = False
                Hidden_flag_sync.Value = False
            End If

            ' hdnIsClient is recomputed with a separate billing query, not from the flag of the
            ' tab just loaded.
            If fp_IsClient() Then
                hdnIsClient.Value = True
            Else
                hdnIsClient.Value = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Caches the communication types in ViewState and Session, then binds two grids. The
    ''' communication grid shows saved entries when both a contact and an address id are known, and
    ''' otherwise the default types. The checkbox grid shows the contact's saved choices, or
    ''' unselected value-list-20 entries.
    ''' </summary>
    Private Sub fp_FillContactCommunication()

        ls_SQL = "Select  description,communication_type_id,item_image, system_type_id FROM pref_communication_types ORDER BY sort_order"
        ViewState("CommunicationDD") = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
        Session("CommunicationDD") = ViewState("CommunicationDD")

        ' The fallback query returns the same column names with zero or empty ids, so the grid
        ' binds the same way for a new address.
        If Not ViewState("ContactId") Is Nothing And Not ViewState("address_id") Is Nothing Then
            ls_SQL = "Select *,'' as descriptionformat from communications LEFT JOIN pref_communication_types ON communications.communication_type_id=pref_communication_types.communication_type_id WHERE communications.contact_id= '" & ViewState("ContactId").ToString() & "' AND communications.address_id='" & ViewState("address_id").ToString() & "'  Order By Communications.sort_order;"
        Else
            ls_SQL = "Select communication_type_id,0 as communication_id,description,'' AS extension,item_image, system_type_id,'' as descriptionformat ,sort_order from pref_communication_types WHERE addflag=1 ORDER BY sort_order"

        End If

        gridContactCommunication.DataSource = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
        ' The bound table is kept in ViewState for postbacks and passed to ShowNoResultFound when
        ' the grid is empty.
        ViewState("CommunicationDetails") = gridContactCommunication.DataSource
        gridContactCommunication.DataBind()

        ' With no rows, the grid gets a placeholder message instead of staying blank.
        If gridContactCommunication.Rows.Count <= 0 Then
            Dim obj As New Contact
            obj.ShowNoResultFound(DirectCast(ViewState("CommunicationDetails"), DataTable), gridContactCommunication, "No Contact details!")
        End If

        If Not ViewState("ContactId") Is Nothing Then

            ls_SQL = "Select contact_check_box_id,contact_checkbox.vl_values_id,description,isnull(is_selected,0)as is_selected FROM contact_checkbox INNER JOIN value_lists_values ON contact_checkbox.vl_values_id=value_lists_values.vl_values_id WHERE contact_checkbox.contact_id='" & ViewState("ContactId").ToString() & "' and description is not null and description <>'' ORDER BY description ASC"
            gridContactCheckBoxes.DataSource = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
            gridContactCheckBoxes.DataBind()

        Else

            ' For a new contact, every value-list-20 entry is offered with an empty id and
            ' is_selected = 0.
            ls_SQL = "SELECT '' as contact_check_box_id,vl_values_id,sort_order,description,0 AS is_selected FROM value_lists_values  WHERE vl_id= 20 and description is not null and description <>'' ORDER BY description ASC "

            gridContactCheckBoxes.DataSource = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
            gridContactCheckBoxes.DataBind()

        End If

    End Sub


    ''' <summary>
    ''' Copies the address text boxes into the fs_ fields. Any exception is swallowed, so a failure
    ''' leaves the earlier saved values in place.
    ''' </summary>
    Private Sub fp_saveaddressfields()
        Try
            fs_companies = txt_companies.Text
            fs_salutation = txt_salutation.Text
            fs_firstname = txt_firstname.Text
            fs_middlename = txt_middleintial.Text
            fs_lastname = txt_lastname.Text
            fs_address1 = txt_address1.Text
            fs_address2 = txt_address2.Text
            fs_city = txt_city.Text
            fs_state = txt_state.Text
            fs_country = txt_country.Text
            fs_zip = txt_zip.Text

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the values saved by fp_saveaddressfields back into the text boxes. It must run after
    ''' that save, or it writes whatever the fs_ fields hold.
    ''' </summary>
    Private Sub fp_GetSavedAddressField()
        Try
            txt_companies.Text = fs_companies
            txt_salutation.Text = fs_salutation
            txt_firstname.Text = fs_firstname
            txt_middleintial.Text = fs_middlename
            txt_lastname.Text = fs_lastname
            txt_address1.Text = fs_address1
            txt_address2.Text = fs_address2
            txt_city.Text = fs_city
            txt_state.Text = fs_state
            txt_country.Text = fs_country
            txt_zip.Text = fs_zip
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Clears only the text boxes. The checkboxes, hidden flags and ViewState("address_id") keep
    ''' their values.
    ''' </summary>
    Private Sub fp_ClearAddressFields()
        txt_companies.Text = ""
        txt_salutation.Text = ""
        txt_firstname.Text = ""
        txt_middleintial.Text = ""
        txt_lastname.Text = ""
        txt_address1.Text = ""
        txt_address2.Text = ""
        txt_city.Text = ""
        txt_state.Text = ""
        txt_country.Text = ""
        txt_zip.Text = ""
    End Sub
End Class

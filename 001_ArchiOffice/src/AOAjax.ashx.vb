Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Applies one batch of records from an external sync application to the database for the
    ''' session's user and client, then returns a result string. pType picks the branch: contacts,
    ''' events or emails, matched ignoring case. pSyncApp decides which sync-id column is written
    ''' and matched. pMoreEmailInfo can override sender and sent date for emails. The result is
    ''' "False" when the batch holds no records, the attachment list built in the email branch, or
    ''' Nothing in every other case, including an exception logged before anything was assigned.
    ''' </summary>
    Private Function fp_FinalizeSync(ByRef pType As String, ByRef pFinalMERFile As String, ByRef pSyncApp As String, Optional ByRef pMoreEmailInfo As String = "") As String
        ' Starts as Nothing and stays so unless an early exit sets "False" or the email branch
        ' appends attachment entries; concatenating onto Nothing in VB starts from an empty
        ' string.
        Dim _ReturnValue As String
        Try
            ' Records are separated by "|^|". A doubled separator is collapsed first, so an empty
            ' record between two separators disappears. Separators then become "^" and all double
            ' quotes are stripped before splitting. Example: hdr|^|r1|^||^|r2 becomes
            ' hdr|^|r1|^|r2, then hdr^r1^r2, giving three elements. A "^" inside a record's own
            ' text also splits there.
            Dim _C() As String = pFinalMERFile.Replace("|^||^|", "|^|").Replace("|^|", "^").Replace("""", "").Split("^"c)
            ' Element 0 is never applied as a record, because every branch loop starts at index 1.
            ' A batch holding only that element, or that element plus one empty string, has
            ' nothing to apply and returns the text "False".
            If _C.Length = 1 OrElse (_C.Length = 2 AndAlso _C(1) = "") Then
                _ReturnValue = CStr(False)
                ' Exit Try jumps past the Catch straight to the Return, so nothing is logged for
                ' an empty batch.
                Exit Try
            End If
            'Put the records into array list
            Dim _MERList As New ArrayList()
            ' Copies every element, including the leading one, so the list is indexed the same way
            ' as the split array and the branch loops must start from 1.
            For _A As Integer = 0 To _C.Length - 1
                _MERList.Add(_C(_A))
            Next
            ' Fields inside one record are separated by the three-character token "|<|". Splitting
            ' with a String array and StringSplitOptions.None keeps empty fields, so field
            ' positions stay fixed. Example: "id|<||<|x" yields "id", "", "x".
            Dim _Delim() As String = New String(0) {}
            _Delim(0) = "|<|"
            Dim _MERItem() As String
            Dim _Sync_OK As Boolean = False
            If _MERList.Count = 0 Then
                _ReturnValue = CStr(False)
                Exit Try
            End If
            ' Selects the external-id column for all three branches: sync_id_entourage when
            ' pSyncApp equals the tested name ignoring case, otherwise sync_id_apple. In the email
            ' branch, True also bypasses the deleted-items check.
            If pSyncApp.ToUpper = "ENTOURAGE" Then _Sync_OK = True
            ' pType is upper-cased, so any capitalisation of the three names reaches its branch.
            ' Any other value matches no case, and the function returns Nothing.
            Select Case pType.ToUpper
                Case "CONTACTS"
                    Dim _ContactTypes As DataTable, _ContactChkTypes As DataTable
                    Dim _C_FOLDER As String
                    ' Gets the folder (tab) name for new addresses: the first description in value
                    ' list 19 with addflag=1 for the session's client. Appending "" turns a null
                    ' scalar into an empty string.
                    _C_FOLDER = mdlData.gf_ExecuteQueryScalar("Select TOP 1 Description  from value_lists_values  WHERE vl_id=19  AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND addflag=1;", DirectCast(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                    ' Maps each system_type_id to this client's communication_type_id. The code
                    ' below picks rows with DataTable.Select, and indexing (0) raises when a
                    ' needed system type has no row, which ends the whole batch through the outer
                    ' handler.
                    _ContactTypes = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT communication_type_id,system_type_id FROM pref_communication_types WHERE ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                    ' Loads the entries of value list 20 for this client; each new contact gets
                    ' one checkbox row per entry, carrying that entry's id and sort order.
                    _ContactChkTypes = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT vl_values_id,sort_order FROM value_lists_values  WHERE vl_id=20  AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND addflag=1;")
                    For _A As Integer = 1 To _MERList.Count - 1
                        ' Fields used by this branch: 0 is the local contact id or "0", and 1 is
                        ' the external sync id. 9 is company, 10 contact name, 11 salutation, 12
                        ' first name, 13 last name, 14 middle initial and 15 job title. 16-20 are
                        ' street, city, state, zip and country, 21 comments and 22 contact type.
                        ' 23-31 are communication values, and 32-34 are extra values paired with
                        ' 25-27. A record with fewer fields raises at the first missing index.
                        _MERItem = _MERList(_A).ToString.Split(_Delim, StringSplitOptions.None)
                        ' With no local id, the external id is searched in both sync columns, so a
                        ' contact already mapped from either application is found. A quote inside
                        ' the id is doubled for the SQL literal.
                        If _MERItem(0) = "0" OrElse _MERItem(0).Trim = "" Then
                            _MERItem(0) = mdlData.gf_ExecuteQueryScalar("SELECT Contact_ID  FROM user_sync_contact  WHERE sync_id_apple='" & _MERItem(1).Replace("'", "''") & "' OR sync_id_entourage='" & _MERItem(1).Replace("'", "''") & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        End If
                        'This If is for New Contact
                        If _MERItem(0) = "0" OrElse _MERItem(0).Trim = "" Then
                            Dim _Contact As New Contact
                            Dim _Address As New ContactAddressdetails
                            ' The id is generated in code so the same value can be written into
                            ' the address, the communications, the sync mapping and the user link
                            ' below.
                            Dim _ContactID As Guid = Guid.NewGuid
                            _Contact.contact_id = _ContactID
                            _Contact.clc_flag_billing = "white"
                            ' Both audit user ids come from the session user id; a session without
                            ' a parseable Guid raises here and ends the batch.
                            _Contact.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Contact.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Contact.create_date = Date.Now
                            _Contact.modify_date = Date.Now
                            _Contact.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                            ' Left keeps at most the given number of characters and returns
                            ' shorter text unchanged. Example: a 120-character name keeps its
                            ' first 100 characters, and "Ann" stays "Ann".
                            _Contact.contact_name = Left(_MERItem(10), 100)
                            _Contact.salutation = Left(_MERItem(11), 50)
                            _Contact.first_name = Left(_MERItem(12), 50)
                            _Contact.last_name = Left(_MERItem(13), 50)
                            _Contact.middle_initial = Left(_MERItem(14), 6)
                            _Contact.company_name = Left(_MERItem(9), 50)
                            ' The display name is built from the same truncated first name, last
                            ' name and middle initial, with the two middle arguments left empty.
                            _Contact.clc_contact_name_display = ff_FormatContactName(Left(_MERItem(12), 50), Left(_MERItem(13), 50), "", "", Left(_MERItem(14), 6))
                            _Contact.job_title = Left(_MERItem(15), 50)
                            _Contact.contact_type = Left(_MERItem(22), 50)
                            _Contact.misc_comments = Left(_MERItem(21), 3000)
                            ' The contact row is written before its address because the address
                            ' carries _ContactID as its owner.
                            _Contact.Create()
                            Dim _AddressID As Guid = Guid.NewGuid
                            _Address.address_id = _AddressID
                            _Address.contact_id = _ContactID
                            ' The address takes the salutation from field 11 as received, while
                            ' the contact row above stores at most 50 characters of it.
                            _Address.salutation = _MERItem(11)
                            _Address.first_name = Left(_MERItem(12), 50)
                            _Address.last_name = Left(_MERItem(13), 50)
                            _Address.middle_initial = Left(_MERItem(14), 6)
                            _Address.company_name = Left(_MERItem(9), 50)
                            _Address.address1 = Left(_MERItem(16), 55)
                            _Address.city = Left(_MERItem(17), 30)
                            _Address.state = Left(_MERItem(18), 50)
                            _Address.zip = Left(_MERItem(19), 15)
                            _Address.country = Left(_MERItem(20), 50)
                            ' New addresses go on tab 1 under the folder name read above.
                            ' sync_flag=1 marks this as the address the update branch later finds
                            ' for the contact.
                            _Address.tab_name = _C_FOLDER
                            _Address.tab_number = 1
                            _Address.sync_flag = 1
                            _Address.directory_flag = 1
                            _Address.mailing_flag = 1
                            _Address.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                            _Address.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Address.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Address.create_date = Date.Now
                            _Address.modify_date = Date.Now
                            _Address.InsertAddressDetails()

                            ' _C_Order threads the sort order through every communication saved
                            ' for this address. Each call receives the current value and returns
                            ' the one passed to the next call, so all groups below share one
                            ' sequence starting at 1.
                            Dim _C_Order As Integer = 1
                            ' System type 1 takes up to three values from fields 25-27, each
                            ' paired with field 32, 33 or 34. Blank fields are skipped, so no
                            ' empty row is stored.
                            Dim _C_Type As Guid = CType(_ContactTypes.Select("system_type_id=1")(0).Item("communication_type_id"), Guid)
                            If _MERItem(25).Trim <> "" Then
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(25), 1, _AddressID, _ContactID, _C_Order, _MERItem(32))
                            End If
                            If _MERItem(26).Trim <> "" Then
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(26), 1, _AddressID, _ContactID, _C_Order, _MERItem(33))
                            End If
                            If _MERItem(27).Trim <> "" Then
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(27), 1, _AddressID, _ContactID, _C_Order, _MERItem(34))
                            End If

                            ' System type 4 takes up to three values from fields 28-30, again only
                            ' non-blank ones and with no extra value.
                            _C_Type = CType(_ContactTypes.Select("system_type_id=4")(0).Item("communication_type_id"), Guid)
                            If _MERItem(28).Trim <> "" Then
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(28), 4, _AddressID, _ContactID, _C_Order, "")
                            End If
                            If _MERItem(29).Trim <> "" Then
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(29), 4, _AddressID, _ContactID, _C_Order, "")
                            End If
                            If _MERItem(30).Trim <> "" Then
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(30), 4, _AddressID, _ContactID, _C_Order, "")
                            End If

                            ' The lookups for system types 6, 2 and 3 sit inside the non-blank
                            ' checks. A client lacking one of those types fails only when the
                            ' record actually carries that value.
                            If _MERItem(31).Trim <> "" Then
                                _C_Type = CType(_ContactTypes.Select("system_type_id=6")(0).Item("communication_type_id"), Guid)
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(31), 6, _AddressID, _ContactID, _C_Order, "")
                            End If
                            If _MERItem(23).Trim <> "" Then
                                _C_Type = CType(_ContactTypes.Select("system_type_id=2")(0).Item("communication_type_id"), Guid)
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(23), 2, _AddressID, _ContactID, _C_Order, "")
                            End If
                            If _MERItem(24).Trim <> "" Then
                                _C_Type = CType(_ContactTypes.Select("system_type_id=3")(0).Item("communication_type_id"), Guid)
                                _C_Order = ff_Save_Commuication(_C_Type, _MERItem(24), 3, _AddressID, _ContactID, _C_Order, "")
                            End If

                            ' Records the mapping from the external id in field 1 to the new
                            ' contact, in the column chosen by _Sync_OK. flag_for_search=1 keeps
                            ' the mapping active, since the update branch skips contacts whose
                            ' flag reads "0".
                            Dim _Sql_Sync_Str As String
                            If _Sync_OK Then
                                _Sql_Sync_Str = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_entourage],[flag_for_search]  ) "
                            Else
                                _Sql_Sync_Str = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_apple],[flag_for_search]  ) "
                            End If
                            _Sql_Sync_Str = _Sql_Sync_Str & "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "','" & _ContactID.ToString & "'," & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ","
                            _Sql_Sync_Str = _Sql_Sync_Str & "'" & _MERItem(1).Replace("'", "''") & "',1 );"
                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _Sql_Sync_Str)

                            ' Links the new contact to the session user in user_Contact, a row
                            ' separate from the sync mapping.
                            _Sql_Sync_Str = "Insert INTO user_Contact ([user_contact_id],[user_id] ,[contact_id] ,[ol_client_id]) "
                            _Sql_Sync_Str = _Sql_Sync_Str & "Values('" & Guid.NewGuid.ToString & "' ,'" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "','" & _ContactID.ToString & "', " & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ");"
                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _Sql_Sync_Str)

                            ' The same Contact object is reused for every checkbox row, with a
                            ' fresh contact_check_box_id on each pass so the rows get distinct
                            ' keys. No rows are written when value list 20 is empty.
                            If _ContactChkTypes IsNot Nothing AndAlso _ContactChkTypes.Rows.Count <> 0 Then
                                For _Chk As Integer = 0 To _ContactChkTypes.Rows.Count - 1
                                    _Contact.contact_check_box_id = Guid.NewGuid
                                    _Contact.vl_values_id = CType(_ContactChkTypes.Rows(_Chk).Item("vl_values_id"), Guid)
                                    _Contact.is_visible = 1
                                    _Contact.sort_order = CInt(_ContactChkTypes.Rows(_Chk).Item("sort_order"))
                                    _Contact.InsertCheckBoxDtails()
                                Next
                            End If
                        Else
                            ' Existing-contact path. A mapping whose flag_for_search reads "0" is
                            ' paused, and the whole record is skipped without touching the
                            ' contact, address or communications.
                            Dim _Sync_Status As String = ""
                            _Sync_Status = mdlData.gf_ExecuteQueryScalar("SELECT flag_for_search  FROM user_sync_contact  WHERE sync_id_apple='" & _MERItem(1).Replace("'", "''") & "' OR sync_id_entourage='" & _MERItem(1).Replace("'", "''") & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                            If _Sync_Status = "0" Then
                                Continue For
                            End If
                            ' Only the audit fields of the contact change before Update. Names,
                            ' company and address values from the record go to the synced address
                            ' below, not to the contact row.
                            Dim _Contact As New Contact(Guid.Parse(_MERItem(0)))
                            _Contact.contact_id = Guid.Parse(_MERItem(0))
                            _Contact.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Contact.modify_date = Date.Now
                            _Contact.Update()

                            ' Finds the contact's address with sync_flag=1 for this client. If
                            ' none exists, the scalar cannot be parsed as a Guid and the batch
                            ' stops in the outer handler.
                            Dim _Address_ID As Guid = Guid.Parse(mdlData.gf_ExecuteQueryScalar("SELECT address_id From Address WHERE ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND Contact_ID='" & Guid.Parse(_MERItem(0)).ToString & "'  AND sync_flag=1;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)))
                            Dim _Address As New ContactAddressdetails(_Address_ID)
                            _Address.address_id = _Address_ID

                            ' Each address field is overwritten only when the incoming value is
                            ' non-blank, so an empty field keeps the stored value. Example: a
                            ' blank city leaves the old city in place, while "Leeds" replaces it.
                            If _MERItem(11).Trim <> "" Then
                                _Address.salutation = Left(_MERItem(11), 50)
                            End If
                            If _MERItem(12).Trim <> "" Then
                                _Address.first_name = Left(_MERItem(12), 50)
                            End If
                            If _MERItem(13).Trim <> "" Then
                                _Address.last_name = Left(_MERItem(13), 50)
                            End If
                            If _MERItem(14).Trim <> "" Then
                                _Address.middle_initial = Left(_MERItem(14), 6)
                            End If
                            If _MERItem(9).Trim <> "" Then
                                _Address.company_name = Left(_MERItem(9), 50)
                            End If
                            If _MERItem(16).Trim <> "" Then
                                _Address.address1 = Left(_MERItem(16), 55)
                            End If
                            If _MERItem(17).Trim <> "" Then
                                _Address.city = Left(_MERItem(17), 30)
                            End If
                            If _MERItem(18).Trim <> "" Then
                                _Address.state = Left(_MERItem(18), 50)
                            End If
                            If _MERItem(19).Trim <> "" Then
                                _Address.zip = Left(_MERItem(19), 15)
                            End If
                            If _MERItem(20).Trim <> "" Then
                                _Address.country = Left(_MERItem(20), 50)
                            End If
                            _Address.modify_date = Date.Now
                            _Address.UpdateAddressDetails()
                            ' Loads the existing type-1 communications of this address, used below
                            ' to decide for each of the three incoming slots whether to update a
                            ' row or save a new one.
                            Dim _C_Table As DataTable = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND address_id='" & _Address_ID.ToString & "' AND system_type_id=1;")
                            ' New rows are appended after the highest sort order on the address.
                            ' Example: a maximum of 4 makes the next value 5. With no rows the
                            ' scalar is empty, Val("") is 0, and numbering starts at 1.
                            Dim _C_Order As Integer = CInt(Val(mdlData.gf_ExecuteQueryScalar("SELECT MAX(Sort_Order)  FROM communications WHERE  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND address_id='" & _Address_ID.ToString & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") + 1)
                            Dim _C_ID As Guid = CType(_ContactTypes.Select("system_type_id=1")(0).Item("communication_type_id"), Guid)
                            ' Slot n updates the nth row, in the order the query returned them,
                            ' when that row exists, and saves a new row otherwise. Example: with
                            ' one stored row, slot 0 updates it and slots 1 and 2 are saved as
                            ' new. Unlike the create path, blank incoming values are still passed
                            ' on.
                            For _B As Integer = 0 To 2
                                If _B = 0 Then
                                    If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 1 Then
                                        ' The update calls pass fields 32, 33 and 34 alongside
                                        ' slots 25, 26 and 27; the save calls in this loop pass an
                                        ' empty extra value.
                                        _C_Order = ff_Update_Commuication(_C_ID, _MERItem(25), 1, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(0).Item("communication_id"), Guid), _MERItem(32))
                                    Else
                                        _C_Order = ff_Save_Commuication(_C_ID, _MERItem(25), 1, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                                    End If
                                ElseIf _B = 1 Then
                                    If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 2 Then
                                        _C_Order = ff_Update_Commuication(_C_ID, _MERItem(26), 1, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(1).Item("communication_id"), Guid), _MERItem(33))
                                    Else
                                        _C_Order = ff_Save_Commuication(_C_ID, _MERItem(26), 1, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                                    End If
                                ElseIf _B = 2 Then
                                    If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 3 Then
                                        _C_Order = ff_Update_Commuication(_C_ID, _MERItem(27), 1, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(2).Item("communication_id"), Guid), _MERItem(34))
                                    Else
                                        _C_Order = ff_Save_Commuication(_C_ID, _MERItem(27), 1, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                                    End If
                                Else
                                    Continue For
                                End If
                            Next
                            If _C_Table IsNot Nothing Then _C_Table.Clear()

                            ' The same slot matching is repeated for system type 4 with fields
                            ' 28-30, passing no extra value in either call.
                            _C_Table = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND address_id='" & _Address_ID.ToString & "' AND system_type_id=4;")
                            _C_ID = CType(_ContactTypes.Select("system_type_id=4")(0).Item("communication_type_id"), Guid)
                            For _B As Integer = 0 To 2
                                If _B = 0 Then
                                    If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 1 Then
                                        _C_Order = ff_Update_Commuication(_C_ID, _MERItem(28), 4, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(0).Item("communication_id"), Guid), "")
                                    Else
                                        _C_Order = ff_Save_Commuication(_C_ID, _MERItem(28), 4, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                                    End If
                                ElseIf _B = 1 Then
                                    If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 2 Then
                                        _C_Order = ff_Update_Commuication(_C_ID, _MERItem(29), 4, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(1).Item("communication_id"), Guid), "")
                                    Else
                                        _C_Order = ff_Save_Commuication(_C_ID, _MERItem(29), 4, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                                    End If
                                ElseIf _B = 2 Then
                                    If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 3 Then
                                        _C_Order = ff_Update_Commuication(_C_ID, _MERItem(30), 4, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(2).Item("communication_id"), Guid), "")
                                    Else
                                        _C_Order = ff_Save_Commuication(_C_ID, _MERItem(30), 4, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                                    End If
                                Else
                                    Continue For
                                End If
                            Next
                            If _C_Table IsNot Nothing Then _C_Table.Clear()

                            ' System types 6, 2 and 3 hold one value each, from fields 31, 23 and
                            ' 24. The first stored row is updated if present; otherwise one new
                            ' row is saved, still drawing from the shared _C_Order.
                            _C_Table = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND address_id='" & _Address_ID.ToString & "' AND system_type_id=6;")
                            _C_ID = CType(_ContactTypes.Select("system_type_id=6")(0).Item("communication_type_id"), Guid)
                            If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 1 Then
                                _C_Order = ff_Update_Commuication(_C_ID, _MERItem(31), 6, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(0).Item("communication_id"), Guid), "")
                            Else
                                _C_Order = ff_Save_Commuication(_C_ID, _MERItem(31), 6, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                            End If
                            If _C_Table IsNot Nothing Then _C_Table.Clear()

                            _C_Table = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND address_id='" & _Address_ID.ToString & "' AND system_type_id=2;")
                            _C_ID = CType(_ContactTypes.Select("system_type_id=2")(0).Item("communication_type_id"), Guid)
                            If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 1 Then
                                _C_Order = ff_Update_Commuication(_C_ID, _MERItem(23), 2, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(0).Item("communication_id"), Guid), "")
                            Else
                                _C_Order = ff_Save_Commuication(_C_ID, _MERItem(23), 2, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                            End If
                            If _C_Table IsNot Nothing Then _C_Table.Clear()

                            _C_Table = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT *  FROM communications WHERE  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND address_id='" & _Address_ID.ToString & "' AND system_type_id=3;")
                            _C_ID = CType(_ContactTypes.Select("system_type_id=3")(0).Item("communication_type_id"), Guid)
                            If _C_Table IsNot Nothing AndAlso _C_Table.Rows.Count >= 1 Then
                                _C_Order = ff_Update_Commuication(_C_ID, _MERItem(24), 3, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, CType(_C_Table.Rows(0).Item("communication_id"), Guid), "")
                            Else
                                _C_Order = ff_Save_Commuication(_C_ID, _MERItem(24), 3, _Address_ID, Guid.Parse(_MERItem(0)), _C_Order, "")
                            End If

                            ' Upserts the sync mapping by contact id. With no user_sync_Contact
                            ' row, a new one is inserted with flag_for_search=1. Otherwise only
                            ' the chosen sync column is overwritten with field 1, leaving the
                            ' other application's column intact.
                            Dim _SqlSyncStr As String = "SELECT TOP 1 user_sync_contact_id  FROM user_sync_Contact WHERE Contact_ID='" & Guid.Parse(_MERItem(0)).ToString & "'"
                            Dim _USC_ID As String = mdlData.gf_ExecuteQueryScalar(_SqlSyncStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                            If _USC_ID.Trim = "" Then
                                If _Sync_OK Then
                                    _SqlSyncStr = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_entourage],[flag_for_search]  ) "
                                Else
                                    _SqlSyncStr = "Insert INTO user_sync_Contact ([user_sync_contact_id] ,[user_id]  ,[contact_id] ,[ol_client_id] ,[sync_id_apple],[flag_for_search]  ) "
                                End If
                                _SqlSyncStr = _SqlSyncStr & "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "','" & Guid.Parse(_MERItem(0)).ToString & "'," & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ","
                                _SqlSyncStr = _SqlSyncStr & "'" & _MERItem(1).Replace("'", "''") & "',1);"
                            Else
                                If _Sync_OK Then
                                    _SqlSyncStr = "Update user_sync_Contact SET [sync_id_entourage]='" & _MERItem(1).Replace("'", "''") & "' "
                                    _SqlSyncStr = _SqlSyncStr & " WHERE [user_sync_contact_id] ='" & _USC_ID & "'"
                                Else
                                    _SqlSyncStr = "Update user_sync_Contact SET [sync_id_apple]='" & _MERItem(1).Replace("'", "''") & "' "
                                    _SqlSyncStr = _SqlSyncStr & " WHERE [user_sync_contact_id] ='" & _USC_ID & "'"
                                End If
                            End If
                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlSyncStr)
                        End If
                    Next
                ' _E_Project and _Contact_ID are declared outside the record loop. A value set
                ' while handling one event stays for the next record unless that record sets it
                ' again, and the attachment links below read both.
                Case "EVENTS"
                    Dim _E_Project As String = ""
                    Dim _Contact_ID As String = ""
                    For _A As Integer = 1 To _MERList.Count - 1
                        ' The event and its document objects are created fresh for every record,
                        ' so field values set while saving one event are not carried into the
                        ' next.
                        Dim _Event As New clsEvents
                        Dim _Event_Attendee As New clsEvent_Attendees
                        Dim _Event_Doc As New Document
                        Dim _Event_Doc_Pro As New document_project
                        Dim _Event_Doc_Cont As New document_contact
                        Dim _EventDoc_Detail As New event_document
                        ' Fields used by this branch: 0 is the local integer event id or "0", and
                        ' 1 is the external id. 5, 6 and 7 are the attachment folder, descriptions
                        ' and file names. 9 is the title with an optional project prefix, 10
                        ' start, 11 end and 13 description. 14 is the all-day flag and 15 the
                        ' attendee addresses.
                        _MERItem = _MERList(_A).ToString.Split(_Delim, StringSplitOptions.None)
                        If _MERItem(0) = "0" OrElse _MERItem(0).Trim = "" Then
                            ' A missing local id is resolved through user_sync_event by either
                            ' sync column, as in the contact branch.
                            _MERItem(0) = mdlData.gf_ExecuteQueryScalar("SELECT Event_ID  FROM user_sync_event  WHERE sync_id_apple='" & _MERItem(1).Replace("'", "''") & "' OR sync_id_entourage='" & _MERItem(1).Replace("'", "''") & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        End If

                        'Condition for new Event
                        If _MERItem(0) = "0" OrElse _MERItem(0).Trim = "" Then
                            Dim _Event_Proj_ID As String

                            'Fill up all the values and save record
                            _Event.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Event.create_date = Date.Now
                            _Event.modify_date = Date.Now
                            _Event.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                            ' A title containing ":" is read as "[number]:title". The part before
                            ' the first "]", with "[" removed, is looked up as a Project_Number,
                            ' and the title becomes the piece after the first colon. Example:
                            ' "[P-12]:Site visit" gives number "P-12" and title "Site visit";
                            ' "[P-12]:A:B" keeps only "A".
                            Dim _ret_Str As String = _MERItem(9)
                            If _ret_Str.Contains(":") = True Then
                                _Event_Proj_ID = _ret_Str.Split("]"c)(0).Replace("[", "")
                                ' An unmatched project number leaves _E_Project empty, so
                                ' ProjectID is not set and no project links are made for this
                                ' record.
                                _E_Project = mdlData.gf_ExecuteQueryScalar("SELECT Project_ID From Project WHERE Project_Number='" & _Event_Proj_ID.Trim.Replace("'", "''") & "'  AND  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")), CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                If _E_Project.Trim <> "" Then
                                    _Event.ProjectID = Guid.Parse(_E_Project)
                                End If
                                _ret_Str = _ret_Str.Split(":"c)(1)
                            End If
                            _Event.Event_Title = Left(_ret_Str, 100)
                            ' The text is checked through ConvertToUSDateFormat and IsDate, then
                            ' parsed exactly with the pattern GetDateFormatter chooses for it,
                            ' under en-US. The start fills EventDate and StartDate, and its time
                            ' of day is stored as text. An unparseable value clears all three.
                            If IsDate(ConvertToUSDateFormat(_MERItem(10))) = True Then
                                _Event.EventDate = DateTime.ParseExact(_MERItem(10), GetDateFormatter(_MERItem(10)), New System.Globalization.CultureInfo("en-US"))
                                _Event.StartDate = _Event.EventDate
                                _Event.EventStartTime = DateTime.Parse(CStr(_Event.StartDate)).TimeOfDay.ToString
                            Else
                                _Event.EventDate = Nothing
                                _Event.StartDate = Nothing
                                _Event.EventStartTime = Nothing
                            End If
                            ' The end date is handled the same way, filling EndDate and the end
                            ' time as text, or clearing both.
                            If IsDate(ConvertToUSDateFormat(_MERItem(11))) = True Then
                                _Event.EndDate = DateTime.ParseExact(_MERItem(11), GetDateFormatter(_MERItem(11)), New System.Globalization.CultureInfo("en-US"))
                                _Event.EventEndTime = DateTime.Parse(CStr(_Event.EndDate)).TimeOfDay.ToString
                            Else
                                _Event.EndDate = Nothing
                                _Event.EventEndTime = Nothing
                            End If
                            Dim _Duration As Double
                            ' DateDiff by hour counts whole elapsed hours with the fraction
                            ' dropped. Example: 09:00 to 10:45 gives 1. If either date is invalid
                            ' the duration is 0, and the same value fills both duration and
                            ' EventHrs.
                            If IsDate(ConvertToUSDateFormat(_MERItem(10))) = True AndAlso IsDate(ConvertToUSDateFormat(_MERItem(11))) = True Then
                                _Duration = DateDiff(DateInterval.Hour, DateTime.Parse(CStr(_Event.StartDate)), DateTime.Parse(CStr(_Event.EndDate)))
                            Else
                                _Duration = 0
                            End If
                            _Event.duration = _Duration
                            _Event.EventHrs = _Duration
                            _Event.EventDescription = Left(_MERItem(13), 1000)
                            ' Only the exact text "1" marks an all-day event; any other value,
                            ' "true" included, gives False.
                            If _MERItem(14) = "1" Then
                                _Event.EventAllDay = True
                            Else
                                _Event.EventAllDay = False
                            End If
                            ' Every new event gets this fixed type id and the type name
                            ' "Appointment". The existing-event path instead keeps the type
                            ' already stored on the row.
                            _Event.Event_Type_ID = Guid.Parse("{00000003-0000-0000-0000-000000000000}")
                            _Event.EventType = "Appointment"

                            ' The Guid is assigned before saving so the integer event_id of the
                            ' saved row can be read back by it. Val of an empty result gives 0.
                            _Event.GUIDevent_id = Guid.NewGuid
                            _Event.SaveRecord("", "")
                            Dim _Event_ID As Int32 = CInt(Val(mdlData.gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & _Event.GUIDevent_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""))
                            If _MERItem(15).Trim <> "" Then
                                _MERItem(15) = _MERItem(15).Replace(" ", "").Replace(">", "").Replace("<", "")
                                Dim _ContactList() As String
                                If _MERItem(15).Contains(",") Then
                                    _ContactList = _MERItem(15).Split(","c)
                                Else
                                    _ContactList = _MERItem(15).Split(";"c)
                                End If
                                For a As Integer = 0 To _ContactList.Length - 1
                                    ' Each address is matched against this client's communication
                                    ' descriptions. The first contact found becomes the attendee,
                                    ' and an address with no match is skipped.
                                    Dim _SqlQuery As String = "SELECT Top 1 C.Contact_ID,C.User_ID,C.Contact_Name  FROM Contact C INNER JOIN Address A ON C.Contact_ID=A.Contact_ID INNER JOIN Communications CO ON A.address_id=CO.address_ID "
                                    _SqlQuery &= "WHERE co.ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND co.description='" & _ContactList(a).Replace("'", "''") & "';"
                                    Dim _DT As DataTable = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlQuery)
                                    If _DT Is Nothing OrElse _DT.Rows.Count = 0 Then Continue For
                                    ' Updated on every match, so after the loop _Contact_ID holds
                                    ' the last matched contact, which the attachment code links
                                    ' documents to.
                                    _Contact_ID = _DT.Rows(0).Item("Contact_id").ToString
                                    ' A contact tied to a user is added by user_id with "Team";
                                    ' any other contact is added by contact_id with an empty
                                    ' argument. In both cases the count query keeps the same
                                    ' person from being added twice to this event, and one
                                    ' attendee object is refilled for each address.
                                    If _DT.Rows(0).Item("user_id") IsNot DBNull.Value Then
                                        _SqlQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE user_id='" & _DT.Rows(0).Item("user_id").ToString & "'  AND Event_id=" & _Event_ID & ";"
                                        If Val(mdlData.gf_ExecuteQueryScalar(_SqlQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Attendee.Event_id_Attendee = _Event_ID
                                            _Event_Attendee.user_id_Attendee = _DT.Rows(0).Item("user_id").ToString
                                            _Event_Attendee.clc_user_name_Attendee = CStr(_DT.Rows(0).Item("Contact_Name"))
                                            _Event_Attendee.ol_client_id_Attendee = CStr(CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                                            _Event_Attendee.Insert_AssignProjectContactstoAsAttendee("Team")
                                        End If
                                    Else
                                        _SqlQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE Contact_ID='" & _DT.Rows(0).Item("Contact_id") & "'  AND Event_id=" & _Event_ID & ";"
                                        If Val(mdlData.gf_ExecuteQueryScalar(_SqlQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Attendee.Event_id_Attendee = _Event_ID
                                            _Event_Attendee.contact_id_Attendee = CStr(_DT.Rows(0).Item("Contact_id"))
                                            _Event_Attendee.clc_user_name_Attendee = CStr(_DT.Rows(0).Item("Contact_Name"))
                                            _Event_Attendee.ol_client_id_Attendee = CStr(CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                                            _Event_Attendee.Insert_AssignProjectContactstoAsAttendee("")
                                        End If
                                    End If
                                Next
                            End If

                            Dim _C_FILE_NAME As String = Left(_MERItem(7), 500)
                            Dim _C_FILE_DES As String = Left(_MERItem(6), 500)
                            Dim _C_FOLDER As String = Left(_MERItem(5), 500)
                            If _C_FOLDER.Trim = "" Then
                                _C_FOLDER = mdlData.gf_ExecuteQueryScalar("SELECT sync_folder  FROM user_sync_options  WHERE user_ID='" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "/Applescript/Attachments_Event/"
                            End If

                            ' Attachments arrive as comma-separated names in field 7 and
                            ' comma-separated descriptions in field 6, paired by position.
                            ' Example: "a.pdf,b.doc" with "Plan,Notes". Fewer descriptions than
                            ' names raises at the missing index and ends the batch.
                            If _C_FILE_NAME.Trim <> "" Then
                                Dim _C_File_List() As String = _C_FILE_NAME.Split(","c)
                                Dim _C_Des_List() As String = _C_FILE_DES.Split(","c)
                                ' Relative folder stored as doc_path on documents created for this
                                ' event, e.g. "Event Attachments/EventID_57/" for event 57.
                                Dim _C_File_Path As String = "Event Attachments/EventID_" & _Event_ID.ToString & "/"
                                Dim _StoragePath As String = ""
                                _StoragePath = mdlData.gf_ExecuteQueryScalar("SELECT doc_link_path_win  FROM preferences  WHERE  ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""

                                'NOW GET FINAL LOCATION OF ATTACHMENT
                                Dim _C_New_File_Path As String
                                Dim _C_Store_File_Path As String
                                Dim _MailFileName As String
                                Dim _Proj_Fol_name As String

                                If _E_Project.Trim <> "" Then
                                    Dim _projstr As String = ""
                                    Dim _ActualProjectFolderPath As String
                                    _projstr = ""
                                    If _projstr.Trim <> "" Then
                                        _C_New_File_Path = _projstr & "/" & _C_File_Path
                                    Else
                                        _ActualProjectFolderPath = mdlData.gf_ExecuteQueryScalar("SELECT Project_folder_path  FROM Project  WHERE project_id='" & _E_Project & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                        _ActualProjectFolderPath = mdlData.gf_ExecuteQueryScalar("SELECT folder  FROM Project  WHERE project_id='" & _E_Project & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                        _C_Store_File_Path = _ActualProjectFolderPath & "/" & _Proj_Fol_name & _C_File_Path
                                        Dim _ProjectFolderName As String = mdlData.gf_ExecuteQueryScalar("SELECT project_folder_prefix  FROM preferences  WHERE  ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                        _C_New_File_Path = "Project Docs/" & _ProjectFolderName & _Event_Proj_ID & "/" & _C_File_Path
                                    End If
                                Else
                                    If _Contact_ID <> "" Then
                                        _C_Store_File_Path = _StoragePath & "/Storage/Contact Docs/C" & _Contact_ID & "/" & _C_File_Path
                                        _C_New_File_Path = "Contact Docs/C" & _Contact_ID & _C_File_Path
                                    Else
                                        _C_Store_File_Path = _StoragePath & "/" & _C_File_Path
                                        _C_New_File_Path = _C_File_Path
                                    End If
                                End If

                                _C_New_File_Path = ""
                                _C_Store_File_Path = ""

                                Dim _File_Structure As String = _C_New_File_Path

                                For FNo As Integer = 0 To _C_File_List.Length - 1
                                    _C_FILE_DES = _C_Des_List(FNo)
                                    _C_FILE_NAME = _C_File_List(FNo)
                                    _MailFileName = _C_FILE_NAME
                                    Dim _File_SQLStr As String
                                    Dim _GUID As String
                                    ' An existing document is reused when one with the same file
                                    ' name is already tied to this event through event_document;
                                    ' otherwise a new document record is built.
                                    _File_SQLStr = "SELECT TOP 1 D.document_id FROM document D " & vbTab & "LEFT JOIN event_document ED ON D.document_id = ED.document_id "
                                    _File_SQLStr &= "LEFT JOIN email_attachment EA ON D.document_id = EA.document_id " & vbTab & "WHERE D.file_name ='" & _MailFileName.Replace("'", "''") & "' AND ED.Event_ID=" & _Event_ID & ";"
                                    _GUID = mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                                    Dim _DOC_GUID As Guid
                                    If _GUID.Trim = "" Then
                                        _DOC_GUID = Guid.NewGuid
                                        _Event_Doc.document_id = _DOC_GUID
                                        _Event_Doc.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                        _Event_Doc.create_date = Date.Now
                                        _Event_Doc.modify_date = Date.Now
                                        _Event_Doc.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                                        _Event_Doc.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                                        _Event_Doc.description = _C_FILE_DES
                                        _Event_Doc.doc_path = _C_File_Path
                                        _Event_Doc.document_status = "active"

                                        _Event_Doc.file_name = _MailFileName
                                        _Event_Doc.file_storage_structure = _File_Structure
                                        _Event_Doc.record_type = "Document"
                                        _Event_Doc.document_date = Date.Now
                                        _Event_Doc.use_v9filepath = 1

                                        _Event_Doc.title = _MailFileName
                                        ' The extension is the second dot-separated piece of the
                                        ' name: "plan.pdf" gives "pdf", and "a.b.pdf" gives "b". A
                                        ' name without a dot gets the document type resolved for
                                        ' "Folder".
                                        If (_MailFileName.Split("."c).Length > 1) Then
                                            _Event_Doc.clc_file_ext = _MailFileName.Split("."c)(1)
                                            _Event_Doc.clc_file_type_id = Guid.Parse(pref_document_type.gf_GetDocType(_MailFileName.Split("."c)(1), False))
                                        Else
                                            _Event_Doc.clc_file_type_id = Guid.Parse(pref_document_type.gf_GetDocType("Folder", True))
                                        End If
                                        _Event_Doc.Insert_document()
                                    Else
                                        _DOC_GUID = Guid.Parse(_GUID)
                                    End If

                                    ' The document is linked to the event's project when one is
                                    ' known, guarded by a count query so an existing link is not
                                    ' inserted again.
                                    If _E_Project.Trim <> "" Then
                                        _File_SQLStr = "SELECT COUNT(DP.document_project_id) FROM document_project DP WHERE " & vbTab & "DP.document_id = '" & _GUID & "' "
                                        _File_SQLStr &= " AND " & vbTab & "DP.project_id = '" & _E_Project & "' AND DP.ol_client_id = " & CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                        If Val(mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Doc_Pro.document_project_id = Guid.NewGuid
                                            _Event_Doc_Pro.document_id = _DOC_GUID
                                            _Event_Doc_Pro.project_id = Guid.Parse(_E_Project)
                                            _Event_Doc_Pro.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                            _Event_Doc_Pro.Insert_document_project()
                                        End If
                                    End If

                                    ' The document is also linked to the last matched attendee
                                    ' contact, marked as its default contact. As noted above, this
                                    ' contact may come from an earlier record.
                                    If _Contact_ID <> "" Then
                                        _File_SQLStr = "SELECT COUNT (DC.document_contact_id) FROM document_contact DC "
                                        _File_SQLStr &= " WHERE " & vbTab & "DC.document_id = '" & _GUID & "' AND " & vbTab & "DC.contact_id ='" & _Contact_ID & "' AND " & vbTab & "DC.ol_client_id =" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                        If Val(mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Doc_Cont.document_contact_id = Guid.NewGuid
                                            _Event_Doc_Cont.contact_id = Guid.Parse(_Contact_ID)
                                            _Event_Doc_Cont.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                            _Event_Doc_Cont.document_id = _DOC_GUID
                                            _Event_Doc_Cont.is_default_contact = 1
                                            _Event_Doc_Cont.Insert_document_contact()
                                        End If
                                    End If

                                    ' Finally the document is tied to the event itself, again only
                                    ' when the count query finds no existing row.
                                    _File_SQLStr = "SELECT COUNT(ED.event_document_id) FROM event_document ED "
                                    _File_SQLStr &= "WHERE ED.event_id = '" & _Event_ID & "' AND ED.document_id = '" & _GUID & "'"
                                    If Val(mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                        _EventDoc_Detail.event_document_id = Guid.NewGuid
                                        _EventDoc_Detail.document_id = _DOC_GUID
                                        _EventDoc_Detail.event_id = _Event_ID
                                        ' The client id is narrowed to Short for this row; a
                                        ' client id above 32767 overflows and ends the batch.
                                        _EventDoc_Detail.ol_client_id = CShort(CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                                        _EventDoc_Detail.Insert_event_document()
                                    End If
                                Next
                            End If
                            'End of Attchment code

                            Dim _Sql_Sync_Str As String
                            ' New events get their sync mapping inserted directly, with
                            ' flag_for_search=1 so later updates of this event are not skipped.
                            If _Sync_OK Then
                                _Sql_Sync_Str = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_entourage],[flag_for_search] ) "
                            Else
                                _Sql_Sync_Str = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_apple],[flag_for_search] ) "
                            End If
                            _Sql_Sync_Str = _Sql_Sync_Str & "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "',"
                            _Sql_Sync_Str = _Sql_Sync_Str & _Event_ID & "," & CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                            _Sql_Sync_Str = _Sql_Sync_Str & ",'" & _MERItem(1).Replace("'", "''") & "',1);"

                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _Sql_Sync_Str)
                        Else
                            'This Is For Old Events
                            Dim _Sync_Status As String = ""
                            ' Existing-event path. A mapping with flag_for_search "0" skips the
                            ' record entirely.
                            _Sync_Status = mdlData.gf_ExecuteQueryScalar("SELECT flag_for_search  FROM user_sync_event  WHERE sync_id_apple='" & _MERItem(1).Replace("'", "''") & "' OR sync_id_entourage='" & _MERItem(1).Replace("'", "''") & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                            If _Sync_Status = "0" Then
                                Continue For
                            End If
                            Dim _ProjName As String = ""
                            ' Field 0 must hold the integer event id here; non-numeric text raises
                            ' in CInt and ends the batch.
                            _Event.Event_id = CInt(_MERItem(0))
                            _Event.modify_date = Date.Now
                            _Event.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                            Dim _ret_Str As String = _MERItem(9)
                            ' With a "[number]:title" prefix the project is looked up again, and
                            ' if it is not found the event's project name and number are set
                            ' empty. Without a prefix, the event keeps the Project_ID already
                            ' stored on it, which also feeds the attachment links below.
                            If _ret_Str.Contains(":") = True Then
                                _ProjName = _ret_Str.Split("]"c)(0).Replace("[", "")
                                _E_Project = mdlData.gf_ExecuteQueryScalar("SELECT Project_ID From Project WHERE Project_Number='" & _ProjName.Trim.Replace("'", "''") & "'  AND  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")), CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                If _E_Project.Trim <> "" Then
                                    _Event.ProjectID = Guid.Parse(_E_Project)
                                Else
                                    _Event.ProjectName = ""
                                    _Event.ProjectNumber = ""
                                End If
                                _ret_Str = _ret_Str.Split(":"c)(1)
                            Else
                                _E_Project = mdlData.gf_ExecuteQueryScalar("SELECT Project_ID From Event WHERE Event_ID='" & _Event.Event_id & "'  AND  ol_Client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")), CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                If _E_Project.Trim <> "" Then
                                    _Event.ProjectID = Guid.Parse(_E_Project)
                                End If
                            End If
                            _Event.Event_Title = Left(_ret_Str, 100)
                            If IsDate(ConvertToUSDateFormat(_MERItem(10))) = True Then
                                _Event.EventDate = DateTime.ParseExact(_MERItem(10), GetDateFormatter(_MERItem(10)), New System.Globalization.CultureInfo("en-US"))
                                _Event.StartDate = _Event.EventDate
                                _Event.EventStartTime = DateTime.Parse(CStr(_Event.StartDate)).TimeOfDay.ToString
                            Else
                                _Event.EventDate = Nothing
                                _Event.StartDate = Nothing
                                _Event.EventStartTime = Nothing
                            End If
                            If IsDate(ConvertToUSDateFormat(_MERItem(11))) = True Then
                                _Event.EndDate = DateTime.ParseExact(_MERItem(11), GetDateFormatter(_MERItem(11)), New System.Globalization.CultureInfo("en-US"))
                                _Event.EventEndTime = DateTime.Parse(CStr(_Event.EndDate)).TimeOfDay.ToString
                            Else
                                _Event.EndDate = Nothing
                                _Event.EventEndTime = Nothing
                            End If
                            Dim _Duration As Double
                            If IsDate(ConvertToUSDateFormat(_MERItem(10))) = True AndAlso IsDate(ConvertToUSDateFormat(_MERItem(11))) = True Then
                                _Duration = DateDiff(DateInterval.Hour, DateTime.Parse(CStr(_Event.StartDate)), DateTime.Parse(CStr(_Event.EndDate)))
                            Else
                                _Duration = 0
                            End If
                            _Event.duration = _Duration
                            _Event.EventHrs = _Duration
                            _Event.EventDescription = Left(_MERItem(13), 1000)
                            If _MERItem(14) = "1" Then
                                _Event.EventAllDay = True
                            Else
                                _Event.EventAllDay = False
                            End If
                            ' The event type is read back from the stored row, so an update keeps
                            ' it. A missing row leaves nothing parseable and raises.
                            _Event.Event_Type_ID = Guid.Parse(mdlData.gf_ExecuteQueryScalar("SELECT Event_Type_ID FROM Event WHERE Event_ID=" & _Event.Event_id & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)))
                            ' Unlike the create path, which passes an empty string, SaveRecord
                            ' receives the existing event id here.
                            _Event.SaveRecord(CInt(_MERItem(0)), "")

                            ' Attendees are matched as for new events but against the existing
                            ' event id, so people already attending are not added again.
                            Dim _EventID As Int32 = CInt(_MERItem(0))
                            If _MERItem(15).Trim <> "" Then
                                _MERItem(15) = _MERItem(15).Replace(" ", "").Replace(">", "").Replace("<", "")
                                Dim _ContactList() As String
                                If _MERItem(15).Contains(",") Then
                                    _ContactList = _MERItem(15).Split(","c)
                                Else
                                    _ContactList = _MERItem(15).Split(";"c)
                                End If
                                For a As Integer = 0 To _ContactList.Length - 1
                                    Dim _SqlQuery As String = "SELECT Top 1 C.Contact_ID,C.User_ID,C.Contact_Name  FROM Contact C INNER JOIN Address A ON C.Contact_ID=A.Contact_ID INNER JOIN Communications CO ON A.address_id=CO.address_ID "
                                    _SqlQuery &= "WHERE co.ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND co.description='" & _ContactList(a).Replace("'", "''") & "';"
                                    Dim _DT As DataTable = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlQuery)
                                    If _DT Is Nothing OrElse _DT.Rows.Count = 0 Then Continue For
                                    _Contact_ID = _DT.Rows(0).Item("Contact_id").ToString
                                    If _DT.Rows(0).Item("user_id") IsNot DBNull.Value Then
                                        _SqlQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE user_id='" & _DT.Rows(0).Item("user_id").ToString & "'  AND Event_id=" & _EventID & ";"
                                        If Val(mdlData.gf_ExecuteQueryScalar(_SqlQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Attendee.Event_id_Attendee = _EventID
                                            _Event_Attendee.user_id_Attendee = _DT.Rows(0).Item("user_id").ToString
                                            _Event_Attendee.clc_user_name_Attendee = CStr(_DT.Rows(0).Item("Contact_Name"))
                                            _Event_Attendee.ol_client_id_Attendee = CStr(CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                                            _Event_Attendee.Insert_AssignProjectContactstoAsAttendee("Team")
                                        End If
                                    Else
                                        _SqlQuery = "SELECT COUNT(Event_Attendee_ID)  FROM Event_Attendee WHERE Contact_ID='" & _DT.Rows(0).Item("Contact_id") & "'  AND Event_id=" & _EventID & ";"
                                        If Val(mdlData.gf_ExecuteQueryScalar(_SqlQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Attendee.Event_id_Attendee = _EventID
                                            _Event_Attendee.contact_id_Attendee = _DT.Rows(0).Item("Contact_id").ToString
                                            _Event_Attendee.clc_user_name_Attendee = CStr(_DT.Rows(0).Item("Contact_Name"))
                                            _Event_Attendee.ol_client_id_Attendee = CStr(CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                                            _Event_Attendee.Insert_AssignProjectContactstoAsAttendee("")
                                        End If
                                    End If
                                Next
                            End If

                            Dim _C_FILE_NAME As String = Left(_MERItem(7), 500)
                            Dim _C_FILE_DES As String = Left(_MERItem(6), 500)
                            Dim _C_FOLDER As String = Left(_MERItem(5), 500)
                            If _C_FOLDER.Trim = "" Then
                                _C_FOLDER = mdlData.gf_ExecuteQueryScalar("SELECT sync_folder  FROM user_sync_options  WHERE user_ID='" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "/Applescript/Attachments_Event/"
                            End If

                            'This is for Adding Attachment
                            If _C_FILE_NAME.Trim <> "" Then
                                Dim _C_File_List() As String = _C_FILE_NAME.Split(","c)
                                Dim _C_Des_List() As String = _C_FILE_DES.Split(","c)
                                Dim _C_File_Path As String = "Event Attachments/EventID_" & _EventID.ToString & "/"
                                Dim _StoragePath As String = ""
                                _StoragePath = mdlData.gf_ExecuteQueryScalar("SELECT doc_link_path_win  FROM preferences  WHERE  ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""

                                'NOW GET FINAL LOCATION OF ATTACHMENT
                                Dim _C_New_File_Path As String
                                Dim _C_Store_File_Path As String
                                Dim _MailFileName As String
                                Dim _Proj_Fol_name As String

                                If _E_Project.Trim <> "" Then
                                    Dim _projstr As String = ""
                                    Dim _ActualProjectFolderPath As String
                                    _projstr = ""
                                    If _projstr.Trim <> "" Then
                                        _C_New_File_Path = _projstr & "/" & _C_File_Path
                                    Else
                                        _ActualProjectFolderPath = mdlData.gf_ExecuteQueryScalar("SELECT Project_folder_path  FROM Project  WHERE project_id='" & _E_Project & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                        _ActualProjectFolderPath = mdlData.gf_ExecuteQueryScalar("SELECT folder  FROM Project  WHERE project_id='" & _E_Project & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                        _C_Store_File_Path = _ActualProjectFolderPath & "/" & _Proj_Fol_name & _C_File_Path
                                        Dim _ProjectFolderName As String = mdlData.gf_ExecuteQueryScalar("SELECT project_folder_prefix  FROM preferences  WHERE  ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                                        _C_New_File_Path = "Project Docs/" & _ProjectFolderName & _ProjName & "/" & _C_File_Path
                                    End If
                                Else
                                    If _Contact_ID <> "" Then
                                        _C_Store_File_Path = _StoragePath & "/Storage/Contact Docs/C" & _Contact_ID & "/" & _C_File_Path
                                        _C_New_File_Path = "Contact Docs/C" & _Contact_ID & _C_File_Path
                                    Else
                                        _C_Store_File_Path = _StoragePath & "/" & _C_File_Path
                                        _C_New_File_Path = _C_File_Path
                                    End If
                                End If

                                _C_New_File_Path = ""
                                _C_Store_File_Path = ""

                                Dim _File_Structure As String = _C_New_File_Path

                                For FNo As Integer = 0 To _C_File_List.Length - 1
                                    _C_FILE_DES = _C_Des_List(FNo)
                                    _C_FILE_NAME = _C_File_List(FNo)
                                    _MailFileName = _C_FILE_NAME
                                    Dim _File_SQLStr As String
                                    Dim _GUID As String
                                    _File_SQLStr = "SELECT TOP 1 D.document_id FROM document D " & vbTab & "LEFT JOIN event_document ED ON D.document_id = ED.document_id "
                                    _File_SQLStr &= "LEFT JOIN email_attachment EA ON D.document_id = EA.document_id " & vbTab & "WHERE D.file_name ='" & _MailFileName.Replace("'", "''") & "' AND ED.Event_ID=" & _EventID & ";"
                                    _GUID = mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                                    Dim _DOC_GUID As Guid
                                    If _GUID.Trim = "" Then
                                        _DOC_GUID = Guid.NewGuid
                                        _Event_Doc.document_id = _DOC_GUID
                                        _Event_Doc.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                        _Event_Doc.create_date = Date.Now
                                        _Event_Doc.modify_date = Date.Now
                                        _Event_Doc.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                                        _Event_Doc.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                                        _Event_Doc.description = _C_FILE_DES
                                        _Event_Doc.doc_path = _C_File_Path
                                        _Event_Doc.document_status = "active"

                                        _Event_Doc.file_name = _MailFileName
                                        _Event_Doc.file_storage_structure = _File_Structure
                                        _Event_Doc.record_type = "Document"
                                        _Event_Doc.document_date = Date.Now
                                        _Event_Doc.use_v9filepath = 1

                                        _Event_Doc.title = _MailFileName

                                        If (_MailFileName.Split("."c).Length > 1) Then
                                            _Event_Doc.clc_file_ext = _MailFileName.Split("."c)(1)
                                        End If
                                        _Event_Doc.Insert_document()
                                    Else
                                        _DOC_GUID = Guid.Parse(_GUID)
                                    End If

                                    If _E_Project.Trim <> "" Then
                                        _File_SQLStr = "SELECT COUNT(DP.document_project_id) FROM document_project DP WHERE " & vbTab & "DP.document_id = '" & _GUID & "' "
                                        _File_SQLStr &= " AND " & vbTab & "DP.project_id = '" & _E_Project & "' AND DP.ol_client_id = " & CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                        If Val(mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Doc_Pro.document_project_id = Guid.NewGuid
                                            _Event_Doc_Pro.document_id = _DOC_GUID
                                            _Event_Doc_Pro.project_id = Guid.Parse(_E_Project)
                                            _Event_Doc_Pro.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                            _Event_Doc_Pro.Insert_document_project()
                                        End If
                                    End If

                                    If _Contact_ID <> "" Then
                                        _File_SQLStr = "SELECT COUNT (DC.document_contact_id) FROM document_contact DC "
                                        _File_SQLStr &= " WHERE " & vbTab & "DC.document_id = '" & _GUID & "' AND " & vbTab & "DC.contact_id ='" & _Contact_ID & "' AND " & vbTab & "DC.ol_client_id =" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                        If Val(mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                            _Event_Doc_Cont.document_contact_id = Guid.NewGuid
                                            _Event_Doc_Cont.contact_id = Guid.Parse(_Contact_ID)
                                            _Event_Doc_Cont.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                            _Event_Doc_Cont.document_id = _DOC_GUID
                                            _Event_Doc_Cont.is_default_contact = 1
                                            _Event_Doc_Cont.Insert_document_contact()
                                        End If
                                    End If

                                    _File_SQLStr = "SELECT COUNT(ED.event_document_id) FROM event_document ED "
                                    _File_SQLStr &= "WHERE ED.event_id = '" & _EventID & "' AND ED.document_id = '" & _GUID & "'"
                                    If Val(mdlData.gf_ExecuteQueryScalar(_File_SQLStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "") = 0 Then
                                        _EventDoc_Detail.event_document_id = Guid.NewGuid
                                        _EventDoc_Detail.document_id = _DOC_GUID
                                        _EventDoc_Detail.event_id = _EventID
                                        _EventDoc_Detail.ol_client_id = CShort(CInt(System.Web.HttpContext.Current.Session("gs_ol_client")))
                                        _EventDoc_Detail.Insert_event_document()
                                    End If
                                Next
                            End If
                            'End of Attchment code

                            Dim _SqlSyncStr As String = "SELECT TOP 1 user_sync_event_id  FROM user_sync_event WHERE event_ID=" & _EventID
                            Dim _USC_ID As String = mdlData.gf_ExecuteQueryScalar(_SqlSyncStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                            If _USC_ID.Trim = "" Then
                                If _Sync_OK Then
                                    _SqlSyncStr = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_entourage],[flag_for_search] ) "
                                Else
                                    _SqlSyncStr = "INSERT INTO user_sync_event ([user_sync_event_id],[user_id],[event_id],[ol_client_id],[sync_id_apple],[flag_for_search] ) "
                                End If
                                _SqlSyncStr = _SqlSyncStr & "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "',"
                                _SqlSyncStr = _SqlSyncStr & _EventID & "," & CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                _SqlSyncStr = _SqlSyncStr & ",'" & _MERItem(1).Replace("'", "''") & "',1);"
                            Else
                                If _Sync_OK Then
                                    _SqlSyncStr = "Update user_sync_event SET [sync_id_entourage]='" & _MERItem(1).Replace("'", "''") & "' "
                                    _SqlSyncStr = _SqlSyncStr & " WHERE [user_sync_event_id] ='" & _USC_ID & "'"
                                Else
                                    _SqlSyncStr = "Update user_sync_event SET [sync_id_apple]='" & _MERItem(1).Replace("'", "''") & "' "
                                    _SqlSyncStr = _SqlSyncStr & " WHERE [user_sync_event_id] ='" & _USC_ID & "'"
                                End If
                            End If
                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlSyncStr)
                        End If

                    Next
                Case "EMAILS"
                    ' Fields used by this branch: 0 is the local email id or "0", and 1 the
                    ' external id. 2 is the date and 4 the mailbox path. 5, 6 and 7 are the
                    ' attachment folder, descriptions and names. 10 is bcc, 11 text body, 12
                    ' category, 13 HTML body, 14 from, 16 subject, 17 to and 18 cc.
                    For _A As Integer = 1 To _MERList.Count - 1
                        Dim _Email As New EmailBLL()
                        _MERItem = _MERList(_A).ToString.Split(_Delim, StringSplitOptions.None)
                        ' Records with fewer than 19 fields are skipped, since field 18 is the
                        ' highest index read.
                        If _MERItem.Length < 19 Then
                            Continue For
                        End If

                        Dim _Email_Document_ID As String
                        Dim _Email_ID As String
                        Dim _display_message As Boolean = False
                        ' A numeric external id together with a local id marks a deletion. The
                        ' document id is read first because the email row holding it is deleted
                        ' afterwards. Then document details, the sync row, the email and its
                        ' attachment rows are removed, and the record needs no further handling.
                        If IsNumeric(_MERItem(1)) AndAlso _MERItem(0) <> "" Then
                            _Email_ID = _MERItem(0)
                            _Email_Document_ID = mdlData.gf_ExecuteQueryScalar("SELECT Document_ID From Email  WHERE email_id='" & _Email_ID.Replace("'", "''") & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")), CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                            Dim _Contact As New Contact
                            _Contact.DeletedocumentDetail(Guid.Parse(_Email_Document_ID))

                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "DELETE FROM user_sync_email WHERE email_id='" & _MERItem(0).Replace("'", "''") & "'")
                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "DELETE FROM email WHERE document_id='" & _Email_Document_ID & "'")
                            mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "DELETE FROM email_attachment WHERE email_id='" & _MERItem(0).Replace("'", "''") & "'")
                            Continue For
                        End If

                        ' A missing local id is resolved through user_sync_email by either sync
                        ' column.
                        If _MERItem(0) = "0" OrElse _MERItem(0).Trim = "" Then
                            _MERItem(0) = mdlData.gf_ExecuteQueryScalar("SELECT email_id  FROM user_sync_email  WHERE sync_id_apple='" & _MERItem(1).Replace("'", "''") & "' OR sync_id_entourage='" & _MERItem(1).Replace("'", "''") & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        End If

                        ' For the sync_id_apple application, an external id already listed in
                        ' sync_deleted_items is skipped, so a message removed earlier is not
                        ' imported again. CInt of the count raises if the scalar is not numeric.
                        If Not _Sync_OK Then
                            Dim _Deleted_Email As Integer = CInt(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM sync_deleted_items WHERE sync_id_apple='" & _MERItem(1).Replace("'", "''") & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)))
                            If _Deleted_Email > 0 Then
                                Continue For
                            End If
                        End If

                        ' An email already mapped is not rewritten: only its document id is
                        ' fetched, and the sync mapping below is refreshed.
                        If Not (_MERItem(0) = "0" OrElse _MERItem(0).Trim = "") Then
                            _Email_ID = _MERItem(0)
                            _Email_Document_ID = mdlData.gf_ExecuteQueryScalar("SELECT Document_ID From Email  WHERE email_id='" & _Email_ID.Replace("'", "''") & "' AND ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")), CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                            _display_message = True
                        Else
                            ' New email. The Guid is generated here so the attachment folder name
                            ' and the sync row can use it before the save.
                            Dim _Email_Obj_ID As Guid = Guid.NewGuid
                            _Email_ID = _Email_Obj_ID.ToString
                            _Email.email_id = Guid.Parse(_Email_ID)
                            ' Field 2 is parsed once under en-US with the pattern GetDateFormatter
                            ' returns, and it fills the create, modify and sent dates. Unparseable
                            ' text raises and ends the batch.
                            _Email.create_date = DateTime.ParseExact(_MERItem(2), GetDateFormatter(_MERItem(2)), New System.Globalization.CultureInfo("en-US"))
                            _Email.modify_date = DateTime.ParseExact(_MERItem(2), GetDateFormatter(_MERItem(2)), New System.Globalization.CultureInfo("en-US"))
                            _Email.email_sent_on = _Email.modify_date
                            _Email.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Email.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                            _Email.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                            ' Address lists longer than 1000 characters are cut to their first
                            ' 999. Example: a 1500-character To list keeps 999 characters.
                            If _MERItem(10).Length > 1000 Then
                                _MERItem(10) = _MERItem(10).Substring(0, 999)
                            End If
                            If _MERItem(17).Length > 1000 Then
                                _MERItem(17) = _MERItem(17).Substring(0, 999)
                            End If
                            If _MERItem(18).Length > 1000 Then
                                _MERItem(18) = _MERItem(18).Substring(0, 999)
                            End If
                            _Email.email_to = _MERItem(17)
                            _Email.email_cc = _MERItem(18)
                            _Email.email_bcc = _MERItem(10)
                            ' With no sender in field 14, the session user's own address is used.
                            ' The query returns the user id and, as Email1, the lowest-sorted
                            ' system type 4 communication on the user's directory address. Column
                            ' 1 of the first row becomes email_from. Query errors are swallowed,
                            ' leaving the sender as it was.
                            If _MERItem(14) = "" Then
                                Dim sqlConnect As String = "SELECT "
                                sqlConnect = sqlConnect + " DISTINCT(U.user_id), "
                                sqlConnect = sqlConnect + "(SELECT CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4)) as Email1 "
                                sqlConnect = sqlConnect + "FROM "
                                sqlConnect = sqlConnect + "[user_table] U "
                                sqlConnect = sqlConnect + "INNER JOIN [contact] C "
                                sqlConnect = sqlConnect + "ON U.contact_id = C.contact_id "
                                sqlConnect = sqlConnect + "INNER JOIN [address] A "
                                sqlConnect = sqlConnect + "ON C.contact_id = A.contact_id AND "
                                sqlConnect = sqlConnect + "A.directory_flag = 1 "
                                sqlConnect = sqlConnect + "INNER JOIN [communications] CO "
                                sqlConnect = sqlConnect + "ON A.address_id = CO.address_id "
                                sqlConnect = sqlConnect + "WHERE "
                                sqlConnect += "U.user_id ='" & System.Web.HttpContext.Current.Session("gs_user_id") & "'"

                                Dim _drMailboxes As New DataTable
                                Try
                                    _drMailboxes = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlConnect)


                                    If Not _drMailboxes Is Nothing AndAlso _drMailboxes.Rows.Count > 0 Then
                                        _Email.email_from = _drMailboxes.Rows(0)(1) & ""
                                    Else
                                        _Email.email_from = ""
                                    End If


                                Catch ex As Exception
                                Finally
                                    ' Disposing in Finally runs whether or not the query
                                    ' succeeded; an error from Dispose itself is ignored.
                                    Try
                                        _drMailboxes.Dispose()
                                    Catch exD As Exception
                                    End Try
                                End Try
                            Else
                                _Email.email_from = _MERItem(14)
                            End If
                            Dim _Email_Event_ID As String = ""
                            Dim _Email_Project_ID As String = ""
                            Dim _Email_Subject As String = _MERItem(16)
                            Dim bool_ProjOK As Boolean = False
                            ' A mailbox path containing "PROJECT EMAILS" in any case names a
                            ' project: the text after the last backslash, up to its last colon, is
                            ' the project number. Example: "Inbox\Project Emails\P-100:Design"
                            ' gives "P-100". A final segment without a colon raises. An unknown
                            ' number skips the email without saving it or writing a sync row.
                            If _MERItem(4).ToUpper.Contains("PROJECT EMAILS") Then
                                Dim _TMP_name As String = _MERItem(4).Substring(_MERItem(4).LastIndexOf("\") + 1)
                                Dim _Email_Sub_path As String = ""
                                Dim _Proj_Code As String = _TMP_name.Substring(0, _TMP_name.LastIndexOf(":"))
                                Dim _PID As String = mdlData.gf_ExecuteQueryScalar("SELECT Project_id FROM Project WHERE Project_Number='" & _Proj_Code.Replace("'", "''") & "'", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                                If _PID = "" Then
                                    Continue For
                                End If
                                ' A found project makes bool_ProjOK True, which later allows
                                ' attachments even when no contact matches.
                                _Email.project_id = Guid.Parse(_PID)
                                bool_ProjOK = True
                            End If
                            ' Subject is limited to 200 characters and category to 100; the text
                            ' and HTML bodies are stored as received.
                            _Email.email_subject = Left(_Email_Subject, 200)
                            _Email.email_text_body = _MERItem(11)
                            _Email.email_html_body = _MERItem(13)
                            _Email.category = Left(_MERItem(12), 100)
                            Dim _SqlString As String = ""
                            If _MERItem(17).Trim <> "" Then
                                _SqlString = "'" & _MERItem(17).Replace("'", "''").Replace(",", "','") & "'"
                            End If
                            If _MERItem(18).Trim <> "" Then
                                If _SqlString <> "" Then
                                    _SqlString = _SqlString & ",'" & _MERItem(18).Replace("'", "''").Replace(",", "','") & "'"
                                Else
                                    _SqlString = "'" & _MERItem(18).Replace("'", "''").Replace(",", "','") & "'"
                                End If
                            End If
                            If _MERItem(10).Trim <> "" Then
                                If _SqlString <> "" Then
                                    _SqlString = _SqlString & ",'" & _MERItem(10).Replace("'", "''").Replace(",", "','") & "'"
                                Else
                                    _SqlString = "'" & _MERItem(10).Replace("'", "''").Replace(",", "','") & "'"
                                End If
                            End If
                            If _MERItem(14).Trim <> "" Then
                                If _SqlString <> "" Then
                                    _SqlString = _SqlString & ",'" & _MERItem(14).Replace("'", "''").Replace(",", "','") & "'"
                                Else
                                    _SqlString = "'" & _MERItem(14).Replace("'", "''").Replace(",", "','") & "'"
                                End If
                            End If
                            Try
                                ' pMoreEmailInfo holds entries separated by "<", each
                                ' "externalId^from^sentOn". The entry whose first part equals
                                ' field 1 overrides the sender and, when it is a valid date, the
                                ' sent time. Entries with fewer than three parts are skipped, and
                                ' any error in this block is swallowed.
                                If pMoreEmailInfo <> "" Then
                                    Dim _E_Line() As String = pMoreEmailInfo.Split("<"c)
                                    For _A2 As Integer = 0 To _E_Line.Length - 1
                                        If _E_Line(_A2).Split("^"c).Length < 3 Then
                                            Continue For
                                        End If
                                        If (_E_Line(_A2).Split("^"c)(0).ToString = _MERItem(1)) Then
                                            If _E_Line(_A2).Split("^"c)(1) <> "" Then
                                                _Email.email_from = _E_Line(_A2).Split("^"c)(1)
                                            End If
                                            If _E_Line(_A2).Split("^"c)(2) <> "" AndAlso IsDate(_E_Line(_A2).Split("^"c)(2)) Then
                                                _Email.email_sent_on = CDate(_E_Line(_A2).Split("^"c)(2))
                                            End If
                                            Exit For
                                        End If
                                    Next _A2
                                    ' The resulting sender is added to the address list, so a
                                    ' sender known only from pMoreEmailInfo can still match a
                                    ' contact.
                                    If _Email.email_from <> "" Then _SqlString = _SqlString & ",'" & _Email.email_from.Replace("'", "''") & "'"
                                End If
                            Catch ex As Exception
                            End Try
                            Dim _SqlCont As String = "SELECT Distinct C.Contact_ID  FROM Contact C INNER JOIN Address A ON C.Contact_ID=A.Contact_ID INNER JOIN Communications CO ON A.address_id=CO.address_ID "
                            _SqlCont = _SqlCont & "WHERE co.ol_client_ID=" & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & " AND co.description IN (" & _SqlString.Replace(" ", "") & ");"
                            _Email.EmailContacts = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlCont)

                            'For Attchment Coding
                            Dim _A_File_Name As String = Left(_MERItem(7), 500)
                            Dim _A_File_Des As String = Left(_MERItem(6), 500)
                            Dim _A_Folder As String = Left(_MERItem(5), 500)
                            ' Attachments are recorded only when file names are present and the
                            ' email has a matched project or at least one matched contact, because
                            ' the storage folder is built from one of them.
                            If _A_File_Name.Trim <> "" AndAlso (bool_ProjOK OrElse (_Email.EmailContacts IsNot Nothing AndAlso _Email.EmailContacts.Rows.Count > 0)) Then
                                Dim _A_File_List() As String = _A_File_Name.Split(","c)
                                Dim _A_Des_List() As String = _A_File_Des.Split(","c)
                                Dim _C_File_Path As String
                                Dim _StoragePath As String
                                ' Project emails store under the project's document path; others
                                ' use the preferences storage path plus the first matched
                                ' contact's folder. Both end in EmailAttachments\EmailID_<email
                                ' id>. The absolute path then gets forward slashes, while the
                                ' relative filepath keeps backslashes.
                                If bool_ProjOK = True Then
                                    _StoragePath = Document.gf_GetProjectDocPath(_Email.project_id.ToString)
                                    _StoragePath = _StoragePath & "\EmailAttachments\EmailID_" & _Email_ID
                                    _C_File_Path = "\EmailAttachments\EmailID_" & _Email_ID
                                Else
                                    _StoragePath = mdlData.gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM Preferences", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                                    _StoragePath = _StoragePath & "\Storage\Contact Docs\C" & _Email.EmailContacts.Rows(0)(0).ToString & "\EmailAttachments\EmailID_" & _Email_ID
                                    _C_File_Path = "\EmailAttachments\EmailID_" & _Email_ID
                                End If
                                _StoragePath = _StoragePath.Replace("\", "/")
                                _C_File_Path = _C_File_Path.Replace("/", "\")

                                ' Each attachment gets the encoded name from field 7, and the
                                ' original and used names from the description in the same
                                ' position. Its entry "encodedName;storagePath;description^" is
                                ' appended to the return value.
                                For FNo As Integer = 0 To _A_File_List.Length - 1
                                    Dim Email_Attachment As New EmailAttactmentBLL
                                    _Email.Attachments.Add(Email_Attachment)

                                    Email_Attachment.email_attachment_id = Guid.NewGuid()
                                    Email_Attachment.filename_encoded = _A_File_List(FNo).Trim
                                    Email_Attachment.filename_original = _A_Des_List(FNo).Trim
                                    Email_Attachment.filename_used = _A_Des_List(FNo).Trim
                                    Email_Attachment.create_date = Date.Now
                                    Email_Attachment.created_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                                    Email_Attachment.ol_client_id = CInt(System.Web.HttpContext.Current.Session("gs_ol_client"))
                                    Email_Attachment.modify_date = Date.Now
                                    Email_Attachment.modified_by_id = Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id")))
                                    Email_Attachment.filepath = _C_File_Path
                                    _ReturnValue &= _A_File_List(FNo).Trim & ";" & _StoragePath.Trim & ";" & _A_Des_List(FNo).Trim & "^"
                                Next FNo
                                ' Only the final "^" is removed, so two files give
                                ' "f1;/p;D1^f2;/p;D2".
                                If _ReturnValue IsNot Nothing AndAlso _ReturnValue.Contains("^") Then
                                    _ReturnValue = _ReturnValue.Remove(_ReturnValue.LastIndexOf("^"))
                                End If
                            End If
                            'End Attachment Coding

                            If _MERItem(4) <> "" Then
                                _Email.email_path = _MERItem(4).Trim
                            End If
                            ' The email is saved only after sender, contacts, project, bodies and
                            ' attachments have all been set on the object.
                            _Email.gf_save()
                            _display_message = True
                        End If

                        ' Sync upsert keyed by field 0. A new row takes _Email.email_id and the
                        ' external id in the chosen column, without flag_for_search. An existing
                        ' row only has that column overwritten.
                        Dim _SqlSyncStr As String = "SELECT TOP 1 user_sync_email_id  FROM user_sync_email WHERE email_id='" & _MERItem(0).Replace("'", "''") & "'"
                        Dim _USE_ID As String = mdlData.gf_ExecuteQueryScalar(_SqlSyncStr, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""
                        If _USE_ID.Trim = "" Then
                            If _Sync_OK Then
                                _SqlSyncStr = "Insert INTO user_sync_email ([user_sync_email_id] ,[user_id]  ,[email_id] ,[ol_client_id] ,[sync_id_entourage] ) "
                            Else
                                _SqlSyncStr = "Insert INTO user_sync_email ([user_sync_email_id] ,[user_id]  ,[email_id] ,[ol_client_id] ,[sync_id_apple]  ) "
                            End If
                            _SqlSyncStr = _SqlSyncStr & "Values('" & Guid.NewGuid.ToString & "','" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "','" & _Email.email_id.ToString & "'," & CInt(System.Web.HttpContext.Current.Session("gs_ol_client")) & ","
                            _SqlSyncStr = _SqlSyncStr & "'" & _MERItem(1).Replace("'", "''") & "');"
                        Else
                            If _Sync_OK Then
                                _SqlSyncStr = "Update user_sync_email SET [sync_id_entourage]='" & _MERItem(1).Replace("'", "''") & "' "
                                _SqlSyncStr = _SqlSyncStr & " WHERE [user_sync_email_id] ='" & _USE_ID & "'"
                            Else
                                _SqlSyncStr = "Update user_sync_email SET [sync_id_apple]='" & _MERItem(1).Replace("'", "''") & "' "
                                _SqlSyncStr = _SqlSyncStr & " WHERE [user_sync_email_id] ='" & _USE_ID & "'"
                            End If
                        End If
                        mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlSyncStr)
                    Next
                    'delete orphaned emails
                    Dim _SqlDelete As String
                    ' Orphan cleanup. SQL evaluates AND before OR, so the condition matches emails
                    ' with no sync row at all, where the left join leaves user_id null. It also
                    ' matches emails with a sync row of this user whose three sync ids are all
                    ' null. Documents are deleted first, while the email join that finds them
                    ' still exists.
                    _SqlDelete = "DELETE doc FROM document doc "
                    _SqlDelete = _SqlDelete + "INNER JOIN email ON doc.document_Id=email.document_id LEFT JOIN user_sync_email ON email.email_id=user_sync_email.email_id  "
                    Dim _SqlWhere As String = "WHERE user_sync_email.user_id IS NULL OR user_sync_email.user_id='" & Guid.Parse(CStr(System.Web.HttpContext.Current.Session("gs_user_id"))).ToString & "' AND (user_sync_email.sync_id_apple IS NULL AND user_sync_email.sync_id_entourage IS NULL AND sync_id_outlook IS NULL) ;"
                    Dim _rows As Integer
                    _rows = mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlDelete + _SqlWhere)
                    ' The email, attachment and sync-row deletes reuse the same condition and run
                    ' only when at least one document was removed.
                    If _rows > 0 Then
                        _SqlDelete = "DELETE e FROM email e "
                        _SqlDelete = _SqlDelete + "LEFT JOIN user_sync_email ON e.email_id=user_sync_email.email_id  "
                        mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlDelete + _SqlWhere)

                        _SqlDelete = "DELETE ea FROM email_attachment ea "
                        _SqlDelete = _SqlDelete + "LEFT JOIN user_sync_email ON ea.email_id=user_sync_email.email_id "
                        mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlDelete + _SqlWhere)

                        _SqlDelete = "DELETE FROM user_sync_email "
                        ' The last delete applies the condition to user_sync_email itself,
                        ' removing rows with a null user_id and this user's rows whose sync ids
                        ' are all null.
                        mdlData.gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _SqlDelete + _SqlWhere)
                    End If

            End Select

        Catch ex As Exception
            ' Any exception stops the batch at the failing record and is logged under this
            ' method's name. Writes issued by earlier calls are not rolled back here, and the
            ' function returns whatever _ReturnValue held at that point.
            fp_LogSyncError(ex, "fp_FinalizeSync", "", "", "")
        End Try
        Return _ReturnValue
    End Function

End Class

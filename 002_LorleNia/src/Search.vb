Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic
''' <summary>
''' Builds SQL search queries from the input controls inside a page's "pnlmain" panel and runs them.
''' It keeps the last result in shared fields and in the page's SearchedResultSet, binds grids to
''' results, refills search inputs from session on a refined search, and turns the recorded input
''' values into caption summaries.
''' </summary>
Public Class Search

#Region "Declarations"

    ''' <summary>
    ''' Filled by lf_GetControls and never cleared there. Controls therefore build up across calls
    ''' on the same instance, and the Contains checks in lf_GetControls keep each control in it only
    ''' once.
    ''' </summary>
    Private searchcontrols As New List(Of Object)
    ''' <summary>
    ''' Shared, so it is one table for the whole application rather than per user or per request.
    ''' Each search run through either SearchResultSet overload overwrites it.
    ''' </summary>
    Public Shared SearchedDataTable As New DataTable
    ''' <summary>
    ''' Shared table name of the most recent search, set together with SearchedDataTable.
    ''' </summary>
    Public Shared currentTable As String = String.Empty
    ''' <summary>
    ''' Names of the tables already joined into JoinString. It lets lf_GetWhareClausValue and the
    ''' date branch of lf_GetControlValue add at most one INNER JOIN per table. Only the second
    ''' SearchResultSet overload resets it.
    ''' </summary>
    Public ListOfRelation As New List(Of String)
    Public Shared CurrentSession_Search As String = String.Empty
    ''' <summary>
    ''' The text that replaces the [RELATION] placeholder. It starts as the caller's join text or as
    ''' empty, and lf_GenerateRelation appends an INNER JOIN to it each time it is called.
    ''' </summary>
    Public JoinString As String
    ''' <summary>
    ''' Maps a control ID to the raw value it was searched with. Dates are stored as
    ''' "FromDate:x;ToDate:y" and the other inputs as plain text. Only the first value per ID is
    ''' kept, and gf_GetSearchControlCaption reads this format.
    ''' </summary>
    Public PageControlsWithValues As Dictionary(Of String, String) _
        = New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps the ID of a textbox that is backed by a hidden field to the visible text in that
    ''' textbox. The hidden field's own value goes into PageControlsWithValues.
    ''' </summary>
    Public PageControlsWithHiddenFields As Dictionary(Of String, String) _
                = New Dictionary(Of String, String)
    ''' <summary>
    ''' Shared flag that decides whether a search also stores its result in session under
    ''' "CurrentReportCenterSession". gf_InitilizeControlsValues sets it to False whenever the
    ''' request carries a requestFrom value, now or earlier in the session.
    ''' </summary>
    Public Shared gb_RequestFromReportCenter As Boolean = False
    Public Shared ReportCenterURL As String = "../ReportCenter/Reports.aspx"


#End Region

#Region "Search Result Set"
    'This function return datatable of search in many table
    Public Function SearchResultSet(ByRef searchform As Page, ByVal query As String, _
                                    ByVal tablename As String, ByVal joinstmt As String, _
                                    ByVal whereclaus As String, _
                                    Optional ByRef pFinalQueryString As String = "", _
                                    Optional ByVal pSearchType As String = "", _
                                    Optional ByVal pGroupby As String = "") As DataTable

        ' Builds the SQL from the caller's select prefix, the table, the caller's joins and WHERE
        ' text, and a condition for each non-hidden control in pnlmain. It then runs the query,
        ' records the result in the shared fields and the page's SearchedResultSet, and returns
        ' it. Errors are rethrown.
        Try
            ' The query prefix must end just before the table name. For example, "select * from "
            ' with "project" gives "select * from project [RELATION] [WHERE]", and both
            ' placeholders are replaced further down.
            Dim strqury As New StringBuilder(query + tablename + _
                                                  " [RELATION] [WHERE]")
            ' For EVENT the table name is not appended. Instead a derived table named Event is
            ' joined on e.event_id, so the prefix must already define an alias e. This comparison
            ' ignores case, while the Invoice and time_expense checks below do not.
            If tablename.ToUpper = "EVENT" Then
                strqury = New StringBuilder _
                (query + " INNER  JOIN (select * from event) Event on event.event_id=e.event_id  [RELATION] [WHERE]")
            End If

            ' lf_GetControls returns the instance's searchcontrols list itself, so after this
            ' assignment the local variable refers to that list. If there is no pnlmain, the list
            ' stays empty and only the caller's WHERE text is used.
            Dim searchcontrols As New List(Of Object)
            Dim mainpanel As Panel = searchform.FindControl("pnlmain")
            If Not mainpanel Is Nothing Then
                searchcontrols = lf_GetControls(mainpanel)
            End If
            ' The caller's clause is expected to start with WHERE. A trailing " And" is added so
            ' control conditions can follow, for example "WHERE a=1" becomes "WHERE a=1 And".
            If Not String.IsNullOrEmpty(whereclaus) AndAlso Not whereclaus.EndsWith(" And") Then
                whereclaus = whereclaus & " And"
            End If

            ' Invoice searches join user_table when it matches any of three user columns on
            ' project, so joinstmt must already bring in project. Because the join uses OR, an
            ' invoice can appear once for each matching user.
            If tablename = "Invoice" Then
                joinstmt = joinstmt & " Left Outer join user_table on user_table.user_id=project.originator_id " & _
                    " OR user_table.user_id=project.principle_id  OR user_table.user_id=project.project_leader_id "
            End If
            ' Must be set before the loop, because lf_GetControlValue can append more INNER JOINs
            ' to JoinString while it builds conditions.
            JoinString = joinstmt

            For Each controlObject As Object In searchcontrols

                ' Hidden fields add no condition of their own here. GetHiddenFieldValue reads
                ' their values through the textbox whose HiddenField attribute names them.
                If TypeOf controlObject Is HiddenField Then
                    Continue For
                End If

                Dim controlvalue As String = lf_GetControlValue(CType(controlObject, Control), tablename, searchcontrols)
                If Not String.IsNullOrEmpty(controlvalue) Then
                    'where 
                    If String.IsNullOrEmpty(whereclaus) Then
                        ' Starts a WHERE clause only when the caller gave none and at least one
                        ' control produced a condition. With neither, [WHERE] is replaced by an
                        ' empty string.
                        whereclaus = " WHERE "
                    End If

                    'if txprinciple id is the controlvalue here just add Name or the query
                    If tablename = "Invoice" AndAlso( _
                        controlvalue.Contains("user_table.clc_user_name")) Then
                        whereclaus = whereclaus + " " + controlvalue + " And "
                    Else
                        whereclaus = whereclaus + " " + controlvalue + " And "
                    End If

                End If
            Next

            ' IF THERE'S A GROUP BY, REMOVE THE "AND" AND ADD THE GROUP BY TO THE QUERY AS A FINAL PART
            If Not pGroupby = "" Then
                ' When pGroupby is given, it must include the GROUP BY keywords. Everything from
                ' the last "And" onward is removed, so "WHERE x like N'%a%' And " becomes "WHERE x
                ' like N'%a%' " and then gets " GROUP BY ..." appended.
                If whereclaus.EndsWith(" And ") Or whereclaus.EndsWith(" And") Then
                    whereclaus = whereclaus.Remove(whereclaus.LastIndexOf("And"))
                    whereclaus = whereclaus & " " & pGroupby
                Else
                    whereclaus = whereclaus & " " & pGroupby
                End If
            End If

            Dim finalquery As String = strqury.ToString()
            finalquery = finalquery.Replace("[RELATION]", JoinString)
            finalquery = finalquery.Replace("[WHERE]", whereclaus)
            ' EndsWith is case-sensitive, so this only reacts to a lowercase "where " at the very
            ' end of the query.
            finalquery = If(finalquery.EndsWith("where "), finalquery.Replace("where ", " "), finalquery)
            ' Removes the joiner left after the last control condition, for example "... like
            ' N'%a%' And " becomes "... like N'%a%' ".
            finalquery = If(finalquery.EndsWith("And "), finalquery.Substring(0, finalquery.Length - 4), finalquery)
            finalquery = If(finalquery.EndsWith("OR "), finalquery.Substring(0, finalquery.Length - 3), finalquery)
            ' Handles a caller clause such as "WHERE a=1 And" when no control added a condition.
            ' The last four characters, " And", are cut off, leaving "... WHERE a=1".
            finalquery = If(finalquery.Trim.EndsWith(" And"), finalquery.Trim.Substring(0, finalquery.Length - 4), finalquery)

            ' replace the charged and billable option of time expense with a complex condition
            If tablename = "time_expense" Then
                ' _Invoice_Status is not matched as a column. Its generated like-conditions are
                ' rewritten into conditions on completion_image. Only the like form matches,
                ' because an exact match would produce "= N'current'" instead.
                finalquery = finalquery.Replace("time_expense._Invoice_Status like N'%current%'", "(time_expense.completion_image like N'%slip_complete%' OR time_expense.completion_image like N'%slip_approved%')")
                finalquery = finalquery.Replace("time_expense._Invoice_Status like N'%billed%'", "time_expense.completion_image like N'%slip_billed%'")
                ' An invoice-number condition becomes a subquery on the invoice table. Its closing
                ' parenthesis is appended at the end of the whole query string, not directly after
                ' the condition.
                If finalquery.Contains("time_expense.clc_invoice_number like") Then
                    finalquery = (finalquery.Replace("time_expense.clc_invoice_number like", "time_expense.invoice_id IN( SELECT invoice_id FROM invoice WHERE invoice_number like")) + ")"
                End If
                ' Users without the view_hours_all permission in the TimeExpense module only get
                ' slips whose user_id equals the session's gs_user_id.
                If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") Then
                    finalquery += " And time_expense.user_id='" & Current.Session("gs_user_id") & "'"
                End If
            End If

            ' Returned through ByRef so the caller gets the exact SQL that is about to run.
            pFinalQueryString = finalquery


            ' The normal path runs the query, fills the page's SearchedResultSet and returns. The
            ' report-center path below does the same and also saves the result in session.
            If Not gb_RequestFromReportCenter Then
                SearchedDataTable = TypeHelper.gf_GetDataTable(finalquery)
                currentTable = tablename
                SearchedResultSet.FillSearchedResultSet(searchform, tablename, SearchedDataTable)
                Return SearchedDataTable
            End If
           
            'current session
            CurrentSession_Search = Current.Session.SessionID

            'global variable to store the value only if the search made
            SearchedDataTable = TypeHelper.gf_GetDataTable(finalquery)
            currentTable = tablename

            ' Consumers read this list by position: index 0 is the session ID, 1 is the DataTable
            ' and 2 is the table name.
            Dim infoArray As New ArrayList
            infoArray.Add(CurrentSession_Search)
            infoArray.Add(SearchedDataTable)
            infoArray.Add(tablename)

            Current.Session("CurrentReportCenterSession") = infoArray
            SearchedResultSet.FillSearchedResultSet(searchform, tablename, SearchedDataTable)
            Return SearchedDataTable
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace of the exception.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' For a TextBox with a "HiddenField" attribute, returns the value of the hidden field in
    ''' searchControls whose ID matches that attribute, ignoring case. It also records the textbox's
    ''' visible text. Any other control, a missing attribute or a hidden field that is not found all
    ''' give an empty string.
    ''' </summary>
    Public Shared Function GetHiddenFieldValue(ByVal control As Control, ByVal searchControls As List(Of Object), _
                                          ByRef PageControlsWithHiddenFields As Dictionary(Of String, String)) As String
        Dim controlType As String = control.GetType.Name
        If controlType = "TextBox" Then

            Dim hiddenfieldid As String = CType(control, TextBox).Attributes("HiddenField")
            If String.IsNullOrEmpty(hiddenfieldid) Then
                Return String.Empty
            End If
            
            If PageControlsWithHiddenFields Is Nothing = False Then
                ' Dictionary.Add throws if the same textbox ID is already present, so a given
                ' dictionary can record each textbox only once.
                PageControlsWithHiddenFields.Add(control.ID, CType(control, TextBox).Text)
            End If
            hiddenfieldid = hiddenfieldid.ToUpper
            
            ' ID is read late-bound on each element, so every entry in searchControls must expose
            ' an ID. The matched entry is then cast to HiddenField, which throws if it is some
            ' other control type.
            Dim ob As Object = searchControls.Where(Function(list) list.ID.ToUpper = hiddenfieldid) _
                  .Select(Function(list) list).FirstOrDefault()

            If Not ob Is Nothing Then
                Return CType(ob, HiddenField).Value
            Else
                Return String.Empty
            End If

        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' A simpler search: "select table.* from table", with a like or exact condition for every
    ''' control in pnlmain, hidden fields included. Joins are rebuilt from scratch on each call. An
    ''' EXTEND search that repeats the session's PreviousSearchQuery returns Nothing, and so does
    ''' any failure.
    ''' </summary>
    Public Function SearchResultSet(ByRef searchform As Page, ByVal tablename As String, _
                                    Optional ByRef pFinalQueryString As String = "", _
                                    Optional ByVal pSearchType As String = "") As DataTable
        Try
            ' For example, "contact" gives "select contact.* from contact [RELATION]  where ".
            Dim strqury As New StringBuilder("select " & tablename & ".* from " & tablename & " [RELATION]  where ")

            Dim searchcontrols As New List(Of Object)
            ' Clears the joins and joined-table names from any earlier search on this instance, so
            ' lf_GetWhareClausValue starts with no tables marked as joined.
            JoinString = String.Empty
            ListOfRelation = New List(Of String)

            Dim mainpanel As Panel = searchform.FindControl("pnlmain")
            searchcontrols.Clear()
            ' pnlmain must exist. Otherwise reading its Controls throws, and the Catch below turns
            ' that into a return value of Nothing.
            searchcontrols = lf_GetControls(mainpanel)

            ' Hidden fields are not skipped here, so each one goes through the HiddenField branch
            ' of lf_GetControlValue in addition to being read through its textbox.
            For Each controlObject As Object In searchcontrols
                Dim controlvalue As String = lf_GetControlValue(CType(controlObject, Control), tablename, searchcontrols)

                If Not String.IsNullOrEmpty(controlvalue) Then
                    strqury.Append(" " & controlvalue & " And ")

                End If
            Next

            Dim finalquery As String = strqury.ToString()
            ' With no conditions, the query ends in "where ", and that text is removed. This
            ' leaves "select contact.* from contact [RELATION]" followed by spaces.
            finalquery = If(finalquery.EndsWith("where "), finalquery.Replace("where ", " "), finalquery)
            finalquery = If(finalquery.EndsWith("And "), finalquery.Substring(0, finalquery.Length - 4), finalquery)
            ' Replaced last, because the joins are only known once every control has been turned
            ' into a condition.
            finalquery = finalquery.Replace("[RELATION]", JoinString)
            pFinalQueryString = finalquery

            If Current.Session("PreviousSearchQuery") = pFinalQueryString And pSearchType = "EXTEND" Then
                ' conditional search if the extend and check if the search query encountered
                ' the search query where the same then skip
                Return Nothing
            End If

            ' Unlike the first overload, this path does not fill the page's SearchedResultSet.
            ' Callers bind the returned table themselves.
            If Not gb_RequestFromReportCenter Then
                SearchedDataTable = TypeHelper.gf_GetDataTable(finalquery)
                currentTable = tablename
                Return SearchedDataTable
            End If

            'current session
            CurrentSession_Search = Current.Session.SessionID

            'global variable to store the value only if the search made
            SearchedDataTable = TypeHelper.gf_GetDataTable(finalquery)
            currentTable = tablename

            Dim infoArray As New ArrayList
            infoArray.Add(CurrentSession_Search)
            infoArray.Add(SearchedDataTable)
            infoArray.Add(tablename)

            Current.Session("CurrentReportCenterSession") = infoArray

            Return SearchedDataTable
        Catch ex As Exception
            ' Any error, including a failed query, is hidden from the caller and shows up only as
            ' a return value of Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Chooses how to turn a control into a SQL condition by comparing its runtime type name as a
    ''' string. The field name is the control ID with its first three characters removed, and the
    ''' "_ft"/"_fm" suffixes are handled by lf_GetWhareClausValue. Returns an empty string when the
    ''' control gives no condition or its type is not listed.
    ''' </summary>
    Public Function lf_GetControlValue(ByRef scontrol As Control, _
                                       ByVal tablename As String, _
                                       ByVal searchControls As List(Of Object)) As String
        Dim ControlId As String = String.Empty
        Dim ControlValue As String
        Dim controlType As String = scontrol.GetType.Name
        If controlType = "TextBox" Then
            Dim ControlText As TextBox = CType(scontrol, TextBox)
            ControlId = ControlText.ID

            ' These three controls search the "description" field of the table named in their
            ' tablename attribute. The original control ID is still passed on, so values and
            ' captions stay keyed by it, for example SU_txtstatus_id_ft.
            If ControlText.ID = "txtstatus_id_ft" OrElse _
                ControlText.ID = "txtsubmittal_type_ft" OrElse _
                ControlText.ID = "txtsubmittal_type_id_ft" Then

                ControlId = "txtdescription_ft"

            End If
            ' A non-empty hidden value wins over the typed text. This way a textbox can show a
            ' name while the search uses the value held in its hidden field.
            ControlValue = GetHiddenFieldValue(ControlText, searchControls, Me.PageControlsWithHiddenFields)

            If String.IsNullOrEmpty(ControlValue) Then
                ' The quotes are doubled once, in lf_GetWhareClausValue.
                ControlValue = ControlText.Text.Trim()
            End If
            ' Removes the three-character prefix, so "txtproject_name_ft" becomes
            ' "project_name_ft". Control IDs shorter than three characters throw here.
            Return lf_GetWhareClausValue(ControlId.Substring(3), ControlValue, tablename, _
                                         ControlText.Attributes("tablename"), ControlText.Attributes("MatchType"), ControlText.ID)

        ElseIf controlType = "HiddenField" Then
            Dim ControlText As HiddenField = CType(scontrol, HiddenField)
            ControlId = ControlText.ID
            ' Hidden fields have no tablename or MatchType attribute, so they always give a
            ' like-condition. For "_ft" or "_fm" IDs they also give no foreign-table prefix.
            Return lf_GetWhareClausValue(ControlId.Substring(3), ControlText.Value, tablename, _
                                         String.Empty, String.Empty, ControlText.ID)

        ElseIf controlType = "CheckBox" Then
            Dim chk As CheckBox = CType(scontrol, CheckBox)
            If chk.Checked Then
                ControlId = chk.ID.Substring(3)
                If ControlId.EndsWith("_ft") Then
                    ' The Integer 1 is converted to the String "1". Unless MatchType is "exect",
                    ' the condition becomes "like N'%1%'" on the joined field.
                    Return lf_GetWhareClausValue(ControlId, 1, tablename, _
                                        chk.Attributes("tablename"), chk.Attributes("MatchType"), chk.ID)
                Else
                    ' A checkbox that is not "_ft" gives an exact test without recording a value,
                    ' for example "chkis_active" on project gives "project.is_active = 1 ". An
                    ' unchecked box adds no condition, so nothing ever filters on 0.
                    ControlId = tablename & "." & ControlId & " = 1 "
                    Return ControlId
                End If
            Else
                Return String.Empty
            End If
        ElseIf controlType = "RadioButtonList" Then
            Dim chk As RadioButtonList = CType(scontrol, RadioButtonList)
            ' SelectedValue is empty when nothing is selected, and lf_GetWhareClausValue then
            ' returns no condition.
            Return lf_GetWhareClausValue(chk.ID.Substring(3), chk.SelectedValue, _
                                         tablename, chk.Attributes("tablename"), chk.Attributes("MatchType"), chk.ID)
        ElseIf controlType = "datetimerangeselector_ascx" Then
            Dim dateControl As DateTimeRangeSelector = CType(scontrol, DateTimeRangeSelector)
            Dim dateSubString As String = String.Empty
            ControlId = dateControl.ID.Substring(3)
            Dim setBoth As Boolean = False
            Dim EitherDateHasValue As Boolean = False
            ' "drscreate_date_ft" becomes "create_date_ft" and then "create_date", and is prefixed
            ' with the tablename attribute. setBoth records that a join to that table is needed
            ' once a date has been entered.
            If ControlId.EndsWith("ft") Then
                ControlId = ControlId.Substring(0, ControlId.Length - 3)
                If Not String.IsNullOrEmpty(dateControl.Attributes("tablename")) Then
                    ControlId = dateControl.Attributes("tablename") & "." & ControlId
                End If
                setBoth = True
            Else
                ControlId = tablename & "." & ControlId
            End If

            'Check if from date or To date is not empty.
            If dateControl.FromDate.HasValue AndAlso dateControl.ToDate.HasValue Then
                dateSubString = ControlId
                ' The range drop-down "ddlrange" must have a selected item, otherwise
                ' SelectedItem.Text throws.
                Current.Session(dateControl.ID) = "Both^" & _
                                                CType(dateControl.FindControl("ddlrange"), DropDownList).SelectedItem.Text & "^" & _
                                                dateControl.FromDate.Value.ToShortDateString() & "^" & _
                                                dateControl.ToDate.Value.ToShortDateString()
                ' ControlValue starts as Nothing, and VB string concatenation treats that as
                ' empty. The result is "FromDate:x;ToDate:y" in the short date format of the
                ' current culture, the format gf_GetSearchControlCaption splits.
                ControlValue &= "FromDate:" & dateControl.FromDate.Value.ToShortDateString()
                ControlValue &= ";ToDate:" & dateControl.ToDate.Value.ToShortDateString()
                ControlId = ControlId & " >= '" & _
                                                dateControl.FromDate.Value.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' And "

                dateSubString = dateSubString & " <= '" & _
                                                dateControl.ToDate.Value.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' "
                ControlId = ControlId & dateSubString
                EitherDateHasValue = True
            ElseIf dateControl.FromDate.HasValue Then
                ' Only a lower bound is set: the condition becomes "field >= 'yyyyMMdd'" and the
                ' session kind is "From".
                Current.Session(dateControl.ID) = "From^" & _
                                                CType(dateControl.FindControl("ddlrange"), DropDownList).SelectedItem.Text & "^" & _
                                                dateControl.FromDate.Value.ToShortDateString()
                ControlValue &= "FromDate:" & dateControl.FromDate.Value.ToShortDateString()
                ControlId = ControlId & " >= '" & _
                                                dateControl.FromDate.Value.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "'  "
                EitherDateHasValue = True
            ElseIf dateControl.ToDate.HasValue Then
                ' Only an upper bound is set: the condition becomes "field <= 'yyyyMMdd'" and the
                ' session kind is "To".
                Current.Session(dateControl.ID) = "To^" & _
                                                CType(dateControl.FindControl("ddlrange"), DropDownList).SelectedItem.Text & "^" & _
                                                dateControl.ToDate.Value.ToShortDateString()
                ControlValue &= "ToDate:" & dateControl.ToDate.Value.ToShortDateString()
                ControlId = ControlId & " <= '" & _
                                                dateControl.ToDate.Value.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "' "
                EitherDateHasValue = True
            Else
                'skip no values found
                setBoth = False
                ' No dates entered: there is no condition, nothing is recorded, and any earlier
                ' session entry for this control is left as it is.
                Return String.Empty
            End If


            ' Both sides of the join use the column "<tablename>_id". For example, tablename
            ' "contact" with the attribute "note" adds " INNER JOIN note ON contact.contact_id =
            ' note.contact_id", and ListOfRelation stops a second join to note.
            If setBoth = True AndAlso EitherDateHasValue = True Then
                Dim field1 As String = tablename & "_id"
                Dim field2 As String = tablename & "_id"
                If Not ListOfRelation.Contains(dateControl.Attributes("tablename")) Then
                    ListOfRelation.Add(dateControl.Attributes("tablename"))
                    lf_GenerateRelation(tablename & "," & field1, dateControl.Attributes("tablename") & "," & field2)
                End If
                
            End If

            If EitherDateHasValue Then
                If Not PageControlsWithValues.Keys.Contains(dateControl.ID) Then
                    PageControlsWithValues.Add(dateControl.ID, ControlValue)
                End If
            End If
            Return ControlId
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Turns a field ID and a value into one SQL condition and adds any joins it needs. "_ft" IDs
    ''' join a foreign table through "&lt;tablename&gt;_id", "_fm" IDs use the mappings listed
    ''' below, and other IDs become "tablename.field". Some fields get a custom condition. It is
    ''' declared without As, so it returns Object, which callers use as a String.
    ''' </summary>
    Public Function lf_GetWhareClausValue(ByVal fildid As String, ByVal fldvalue As String, _
                                          ByVal tablename As String, ByVal forigntable As String, ByVal matchtype As String, _
                                          ByVal controlid As String)
        Dim finalControlId As String
        Dim field2 As String
        ' An empty value gives no condition and is not recorded for captions or refilling.
        If String.IsNullOrEmpty(fldvalue) Then
            Return ""
        End If
        ' Keyed by the full control ID, and only the first value for each ID is kept.
        If PageControlsWithValues.Keys.Contains(controlid) = False Then
            PageControlsWithValues.Add(controlid, fldvalue)
        End If
        ' Removes "_ft". For example, "project_name_ft" with the foreign table "project" on note
        ' becomes "project.project_name", joined by " INNER JOIN project ON note.note_id =
        ' project.note_id".
        If fildid.EndsWith("ft") Then
            fildid = fildid.Substring(0, fildid.Length - 3)
            If Not String.IsNullOrEmpty(forigntable) Then
                fildid = forigntable & "." & fildid
            End If
            finalControlId = tablename & "_id"
            field2 = tablename & "_id"

            ' Task user and task contact rows are linked by task_id, so the right-hand side of the
            ' join is "<foreign table>.task_id".
            If forigntable = "project_task_user" OrElse forigntable = "project_task_contact" Then
                field2 = "task_id"
            End If

            If ListOfRelation.Contains(forigntable) = False Then
                ListOfRelation.Add(forigntable)
                lf_GenerateRelation(tablename & "," & finalControlId, forigntable & "," & field2)
            End If
        ElseIf fildid.EndsWith("fm") Then
            Dim textwithoutfm As String = fildid
            finalControlId = textwithoutfm
            fildid = fildid.Substring(0, fildid.Length - 3)
            If Not String.IsNullOrEmpty(forigntable) Then
                fildid = forigntable & "." & fildid
            End If
            Dim donotinclueforigintable As Boolean = False
            ' textwithoutfm as it is the name none controlled value other this option will be not added
            If ListOfRelation.Contains(forigntable.ToLower) = False Then
                ListOfRelation.Add(forigntable)
                Select Case textwithoutfm
                    ' Joins project to project_function_codes here. The generic join further down
                    ' then adds "project_function_codes.function_code_id =
                    ' value_lists_values.vl_values_id", and the condition is on the code or the
                    ' description.
                    Case "projectfunctioncode_fm", "projectfunctiondesc_fm"
                        If (textwithoutfm = "projectfunctioncode_fm") Then
                            fildid = " value_lists_values.code"
                        ElseIf (textwithoutfm = "projectfunctiondesc_fm") Then
                            fildid = " value_lists_values.description"
                        End If
                        lf_GenerateRelation("project,project_id", "project_function_codes,project_id")
                        tablename = "project_function_codes"
                        finalControlId = "function_code_id"
                        forigntable = "value_lists_values"
                        field2 = "vl_values_id"
                    ' Works like the function codes case, but through project_profile_code and
                    ' profile_code_id.
                    Case "projectprofilecode_fm", "projectprofiledesc_fm"
                        If (textwithoutfm.Contains("projectprofilecode_fm")) Then
                            fildid = " value_lists_values.code"
                        End If
                        If (textwithoutfm.Contains("projectprofiledesc_fm")) Then
                            fildid = " value_lists_values.description"
                        End If
                        lf_GenerateRelation("project,project_id", "project_profile_code,project_id")
                        tablename = "project_profile_code"
                        finalControlId = "profile_code_id"
                        forigntable = "value_lists_values"
                        field2 = "vl_values_id"
                    ' Gives "contact_checkbox.is_selected=1 and value_lists_values.description
                    ' like N'%x%'", so only checkbox rows that are selected can match the
                    ' description.
                    Case "contactdescription_fm"
                        lf_GenerateRelation("contact,contact_id", "contact_checkbox,contact_id")
                        tablename = "contact_checkbox"
                        finalControlId = "vl_values_id"
                        forigntable = "value_lists_values"
                        field2 = "vl_values_id"
                        fildid = "contact_checkbox.is_selected=1 and value_lists_values.description"
                    ' Joins "<tablename>.status_id" to the foreign table's vl_values_id, so a
                    ' status description is matched through the value list.
                    Case "description_fm"
                        finalControlId = "status_id"
                        field2 = "vl_values_id"
                    ' Two joins: "<tablename>.project_id = project.project_id" here, then
                    ' "Project.project_type_id = <foreign table>.vl_values_id" from the generic
                    ' join. Only the foreign table is added to ListOfRelation.
                    Case "tedescription_fm" 'Time expense project type
                        finalControlId = "project_id"
                        field2 = "vl_values_id"
                        fildid = "value_lists_values.description"
                        lf_GenerateRelation(tablename & "," & finalControlId, "project,project_id")
                        tablename = "Project"
                        finalControlId = "project_type_id"
                        field2 = "vl_values_id"
                    ' Maps the same way as tedescription_fm. The name is compared after the
                    ' three-character prefix has been removed, so this case only matches a control
                    ' ID that itself starts with "txt" before "txtxprinciple_id_fm".
                    Case "txttxprinciple_id_fm"
                        finalControlId = "project_id"
                        field2 = "vl_values_id"
                        fildid = "value_lists_values.description"
                        lf_GenerateRelation(tablename & "," & finalControlId, "project,project_id")
                        tablename = "Project"
                        finalControlId = "project_type_id"
                        field2 = "vl_values_id"
                    ' Only contact has a mapping here: contact to project_contact to the foreign
                    ' table, with the generic join turned off. "Project_number_fm" becomes
                    ' "project.Project_number", and "project_type_id_fm" matches the value list
                    ' description through its own join.
                    Case "Project_number_fm", "Project_name_fm", "project_type_id_fm"
                        If (tablename = "contact") Then
                            donotinclueforigintable = True
                            lf_GenerateRelation(tablename & ",contact_id", "project_contact,contact_id")
                            lf_GenerateRelation("project_contact,project_id", forigntable & "," & "project_id")
                            If (finalControlId = "project_type_id_fm") Then
                                fildid = ("value_lists_values.description")
                                ListOfRelation.Add("value_lists_values")
                                lf_GenerateRelation("project,project_id", "value_lists_values,vl_values_id")
                            Else
                                fildid = "project." & finalControlId.Substring(0, finalControlId.Length - 3)
                            End If
                            ListOfRelation.Add("project_contact")

                        End If
                    ' Event types are joined by event_type_id on both sides.
                    Case "name_fm"
                        finalControlId = "event_type_id"
                        field2 = "event_type_id"
                    ' Always joins contact.created_by_id to user_table, whatever tablename is. The
                    ' field stays "<foreign table>.clc_user_name" from the prefixing above.
                    Case "clc_user_name_fm"
                        lf_GenerateRelation("contact,created_by_id", "user_table,user_id")
                        donotinclueforigintable = True
                    ' Like the created-by case, but the join uses contact.modified_by_id.
                    Case "contact_clc_user_name_fm"
                        lf_GenerateRelation("contact,modified_by_id", "user_table,user_id")
                        donotinclueforigintable = True
                        fildid = forigntable & ".clc_user_name"
                    Case Else
                        ' For example, invoice with the foreign table contact adds " INNER JOIN
                        ' contact ON invoice.contact_id = contact.contact_id".
                        finalControlId = forigntable & "_id"
                        field2 = forigntable & "_id"
                End Select
                If donotinclueforigintable = False Then
                    lf_GenerateRelation(tablename & "," & finalControlId, forigntable & "," & field2)
                End If

            End If
        Else
            ' A plain field is qualified by the searched table, for example
            ' "project.project_name".
            fildid = tablename & "." & fildid
        End If

        ' field id evaultion
        Dim sqlValue As String = fldvalue.Replace("'", "''")
        ' Case-sensitive match on the qualified field, so a case such as
        ' "Project.project_leader_id" only applies when tablename is spelled "Project".
        Select Case fildid
            Case "Document.create_date"
                ' SQL Server style 101 turns the date into mm/dd/yyyy text. The case then falls
                ' through to the generic like comparison on that text.
                fildid = "convert(varchar(10),Document.create_date,101)"
            Case "Document.modify_date"
                fildid = "convert(varchar(10),Document.modify_date,101)"
            Case "user_table.txprinciple_id"
                fildid = "user_table.clc_user_name"
            ' "0" matches not approved or NULL, "1" matches approved, and "01" matches all three.
            ' It returns early; any other value returns only the column name.
            Case "time_expense.flag_approved"
                If fldvalue = "0" Then
                    fildid = "(" & fildid & "=0 or flag_approved is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "(" & fildid & "=1 )"
                ElseIf fldvalue = "01" Then
                    fildid = "(" & fildid & "=0 or flag_approved=1 or flag_approved is null)"
                End If
                Return fildid
            ' Limited to rows with slip_type_id=2. "0" matches false or NULL, "1" matches true,
            ' and "-1" matches either. The next three flags use the same pattern.
            Case "time_expense.flag_reimbursable"
                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_reimbursable is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"
                ElseIf fldvalue = "-1" Then
                    'both
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_reimbursable=1 or flag_reimbursable is null)"
                End If
                Return fildid
            Case "time_expense.flag_employee_paid_out"
                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_paid_out is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"
                ElseIf fldvalue = "-1" Then
                    'both
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_paid_out=1 or flag_employee_paid_out is null)"
                End If
                Return fildid
            Case "time_expense.flag_markup"
                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_markup is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"
                ElseIf fldvalue = "-1" Then
                    'both
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_markup=1 or flag_markup is null)"
                End If
                Return fildid
            Case "time_expense.flag_employee_reimbursable"
                If fldvalue = "0" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_reimbursable is null)"
                ElseIf fldvalue = "1" Then
                    fildid = "slip_type_id=2 and (" & fildid & "=1 )"
                ElseIf fldvalue = "-1" Then
                    'both
                    fildid = "slip_type_id=2 and (" & fildid & "=0 or flag_employee_reimbursable=1 or flag_employee_reimbursable is null)"
                End If
                Return fildid

                'time expense
            Case "time_expense.approved_by_id"
                ' The user name is matched with like, but compared with "=" to a single value. The
                ' value is lowercased.
                Return fildid & "=(SELECT [user_id] from user_table where clc_user_name like '%" & sqlValue.ToLower & "%') "
            Case "time_expense.project_id"
                ' Finds time_expense rows whose project's leader has exactly this user name.
                Return fildid & " IN (select [project_id] from project where project.project_leader_id=(select user_id from user_table where [clc_user_name] = '" & sqlValue.ToLower & "'))"
                'porject
            Case "Project.project_leader_id"
                Return fildid & " in (Select user_id from user_table where clc_user_name like '%" & sqlValue.ToLower & "%')"
            Case "Project.originator_id"
                Return fildid & " in (Select user_id from user_table where clc_user_name like '%" & sqlValue.ToLower & "%')"
            Case "Project.contact_id"
                Return fildid & "=(select top(1) contact_id from contact where contact_name like '%" & sqlValue.ToLower & "%')"

                'Project member
            Case "project_member.project_team_id"
                ' The field is replaced by project_member.user_id, matched on the team member's
                ' user name.
                Return " project_member.user_id=(Select user_id from user_table where clc_user_name like '%" & sqlValue.ToLower & "%')"
                'project contact
            Case "project_contact.contact_id"
                Return fildid & "=(Select contact_id from contact where contact_name like '%" & sqlValue.ToLower & "%')"
            Case "Project.principle_id"
                Return fildid & " in (Select user_id from user_table where clc_user_name like '%" & sqlValue.ToLower & "%')"
            Case "project_bill.payment_terms"
                ' Payment and interest terms are both looked up by exact description within value
                ' list vl_id=6.
                Return fildid & " IN (Select [vl_values_id] FROM [value_lists_values] WHERE vl_id=6 AND description='" & sqlValue.ToLower & "')"
            Case "project_bill.interest_terms"
                Return fildid & " IN (Select [vl_values_id] FROM [value_lists_values] WHERE vl_id=6 AND description='" & sqlValue.ToLower & "')"
            Case "contact.terms"
                Return fildid & " IN (Select [vl_values_id] FROM [value_lists_values] where description like '%" & sqlValue.ToLower & "%' AND vl_id=6)"
            Case "time_expense.charge_status_id"
                ' "charge" maps to 1 and "no charge" to 0, ignoring case. Any other text,
                ' including misspellings, maps to -1.
                If fldvalue.ToLower = "charge" Then
                    Return fildid & "=1"
                ElseIf fldvalue.ToLower = "no charge" Then
                    Return fildid & "=0"
                Else
                    Return fildid & "=-1"
                End If
            Case "time_expense.rate_type_id"
                ' Any text other than "employee" or "fixed rate" falls out of the Select and gets
                ' the generic like comparison.
                If fldvalue.ToLower = "employee" Then
                    Return fildid & "=1"
                ElseIf fldvalue.ToLower = "fixed rate" Then
                    Return fildid & "=2"
                End If
            Case "email.email_sent_on"
                ' Style 107 turns the date into text without the time, and converting back to
                ' datetime leaves midnight. The row matches only that one day, compared with the
                ' value from gf_ConvertToSystemDate.
                Return " Convert(datetime ,CONVERT(varchar(50), email_sent_on,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "note.modified_by_id"
                ' Unlike the user lookups above, note and rfi user names are not lowercased.
                Return fildid & "=(select user_id  from user_table where clc_user_name like '%" & sqlValue & "%')"
            Case "rfi.created_by_id"
                Return fildid & "=(select user_id  from user_table where clc_user_name like '%" & sqlValue & "%')"
            Case "rfi.modified_by_id"
                Return fildid & "=(select user_id  from user_table where clc_user_name like '%" & sqlValue & "%')"
            Case "Invoice.clc_days_past_due"
                ' Val reads only the leading number, so "30abc" gives ">= 30" and text with no
                ' number gives ">= 0".
                Return " DATEDIFF(DAY, remit_date, GETDATE())>= " & CLng(Val(fldvalue))
            Case "submittal.received_date"
                ' Submittal dates are matched to one day using the same style-107 conversion as
                ' email_sent_on.
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.received_date,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.date_returned"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.date_returned,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.date_referred"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.date_referred,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.date_returned_to_gc"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.date_returned_to_gc,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "submittal.planned_submittal_date"
                Return " Convert(datetime ,CONVERT(varchar(50), submittal.planned_submittal_date,107))='" & AOCulture.gf_ConvertToSystemDate(fldvalue) & "'"
            Case "project_misc.construction_cost"
                ' The cost is converted to DECIMAL(20,3) and then goes through the generic like
                ' comparison.
                fildid = "CONVERT( DECIMAL(20,3),project_misc.construction_cost)"
        End Select


        ' field value evaultion
        If Not String.IsNullOrEmpty(fldvalue) Then
            If fldvalue.Contains("'") Then
                fldvalue = fldvalue.Replace("'", "''")
                
            End If
        End If
        ' MatchType "exect", in any case, gives an exact match; anything else gives a contains
        ' match. Both lowercase the value. For example, "O'Hara Tower" gives "project.project_name
        ' like N'%o''hara tower%'".
        If matchtype IsNot Nothing AndAlso matchtype.ToUpper = "exect".ToUpper Then
            Return (fildid & " = N'" & fldvalue.ToLower + "'")
        Else
            Return (fildid & " like N'%" & fldvalue.ToLower + "%'")
        End If
    End Function

    ''' <summary>
    ''' Collects the search controls under a panel, leaving out literals and labels. A panel with no
    ''' child panels adds its own controls. Otherwise each child panel is handled by a recursive
    ''' call, which also adds that child's direct controls, while the parent panel's own non-panel
    ''' controls are not collected. Returns the instance's searchcontrols list.
    ''' </summary>
    Public Function lf_GetControls(ByVal pnl As Panel) As List(Of Object)
        Dim s_control_list As New List(Of Object)
      
        Dim controllist As List(Of Object) = (From ct In pnl.Controls Where TypeOf ct Is Panel Select ct).ToList()
        If controllist.Count = 0 Then
            controllist.Add(pnl)
            searchcontrols.AddRange((From ct In pnl.Controls Where ((TypeOf ct Is LiteralControl) = False And (TypeOf ct Is Label) = False) And searchcontrols.Contains(ct) = False Select ct).ToList())
            Return searchcontrols
        End If
        Dim li As New List(Of Object)
        For Each p As Panel In controllist
            li = Me.lf_GetControls(p)
            ' The recursive call has already added deeper panels to searchcontrols. Here the child
            ' panel's own direct controls are added, skipping any that are already in the list.
            li = (From ct In p.Controls Where ((TypeOf ct Is LiteralControl) = False And (TypeOf ct Is Label) = False) And searchcontrols.Contains(ct) = False Select ct).ToList()
            If li IsNot Nothing Then
                If li.Count > 0 Then
                    searchcontrols.AddRange(li)
                End If
            End If
        Next
        Return searchcontrols
    End Function


    ''' <summary>
    ''' Binds a DataGrid to the page's cached SearchedResultSet. Switching to another table,
    ''' ignoring case, drops the cache, and the query runs when nothing is cached or loadtable is
    ''' True. Any exception other than an invalid page index is ignored.
    ''' </summary>
    Public Shared Sub gf_BindGrid(ByRef searchform As Page, ByRef grid As DataGrid, ByVal requestedTable As String, ByVal loadtable As Boolean, ByVal sqlquery As String, Optional ByVal pPageSize As Integer = 15)
        Try
            Dim srs As SearchedResultSet = SearchedResultSet.GetSearchedResultSet(searchform)

            ' if he changed the tab 

            If Not srs.TableName.ToUpper = requestedTable.ToUpper Then
                srs.TableName = requestedTable
                srs.DataTable = Nothing
            End If

            If srs.DataTable Is Nothing OrElse loadtable Then
                srs.DataTable = TypeHelper.gf_GetDataTable(sqlquery)
            End If
            grid.DataSource = srs.DataTable
            ' Fewer rows than one page means only one page, so for example 14 rows with a page
            ' size of 15 go back to index 0.
            If srs.DataTable.Rows.Count < pPageSize Then
                grid.CurrentPageIndex = 0
            Else
                ' CInt rounds. With 40 rows and a page size of 15, CInt(2.67)=3, so index 3 is
                ' allowed even though the pages are 0 to 2. DataBind then throws, and the Catch
                ' below handles it.
                If grid.CurrentPageIndex <= CInt(srs.DataTable.Rows.Count / pPageSize) Then
                    grid.CurrentPageIndex = grid.CurrentPageIndex
                Else
                    grid.CurrentPageIndex = 0
                End If
            End If

            grid.DataBind()

        Catch ex As Exception
            ' Recognized only by the start of the exception message. It moves to the last page
            ' (PageCount - 1) and binds again.
            If ex.Message.StartsWith("Invalid CurrentPageIndex value") Then
                If grid.PageCount > 0 Then
                    grid.CurrentPageIndex = grid.PageCount - 1
                End If

                grid.DataBind()

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Binds a GridView to freshly loaded data or to the page's cached SearchedResultSet. Unlike
    ''' the DataGrid version, a reload is not stored back into the cache, and exceptions are
    ''' rethrown.
    ''' </summary>
    Public Shared Sub gf_BindGrid(ByRef searchform As Page, ByRef grid As GridView, ByVal requestedTable As String, ByVal loadtable As Boolean, ByVal sqlquery As String, Optional ByVal pPageSize As Integer = 15)
        Try
            Dim resultDatatable As New DataTable            
            Dim srs As SearchedResultSet = SearchedResultSet.GetSearchedResultSet(searchform)

            ' if he changed the tab 

            If Not srs.TableName.ToLower = requestedTable.ToLower Then
                srs.TableName = requestedTable
                srs.DataTable = Nothing
            End If

            ' Without a reload the page's own result set is bound, or Nothing when it has none.
            If loadtable Then
                resultDatatable = TypeHelper.gf_GetDataTable(sqlquery)
            Else
                resultDatatable = srs.DataTable
            End If
            
            If Not resultDatatable Is Nothing Then
                ' Here a table of exactly pPageSize rows also goes back to index 0 ("<=" here, "<"
                ' in the DataGrid version).
                If resultDatatable.Rows.Count <= pPageSize Then
                    grid.PageIndex = 0
                Else
                    If grid.PageIndex <= CInt(resultDatatable.Rows.Count / pPageSize) Then
                        grid.PageIndex = grid.PageIndex
                    Else
                        grid.PageIndex = 0
                    End If
                End If
                
            End If
            
            grid.DataSource = resultDatatable
            grid.DataBind()

        Catch ex As Exception
            Throw
          
        End Try
    End Sub

    ''' <summary>
    ''' Each argument is "table,column". For example, ("project,project_id",
    ''' "project_function_codes,project_id") adds " INNER JOIN project_function_codes ON
    ''' project.project_id = project_function_codes.project_id". An argument without a comma throws
    ''' on index 1.
    ''' </summary>
    Private Sub lf_GenerateRelation(ByVal paramtable1 As String, ByVal paramtable2 As String)


        Dim p1() As String = paramtable1.Split(",")
        Dim p2() As String = paramtable2.Split(",")


        ' Every relation is an INNER JOIN, so rows with no match in the joined table drop out of
        ' the results.
        JoinString &= " INNER JOIN "

        JoinString &= p2(0)

        JoinString &= " ON "

        JoinString &= p1(0) & "." & p1(1)

        JoinString &= " = "

        JoinString &= p2(0) & "." & p2(1)


    End Sub

    ''' <summary>
    ''' Adds hidden fields to pnlmain from the query string, then refills the search inputs from
    ''' session values. Returns True only when a "Refined" query value and the session dictionary
    ''' under sessionName are both present and the inputs were refilled.
    ''' </summary>
    Public Shared Function gf_InitilizeControlsValues(ByRef searchForm As Page, ByVal sessionName As String) As Boolean
        Dim mainpanel As Panel = searchForm.FindControl("pnlmain")
        If mainpanel Is Nothing Then
            Return False
        End If

        ' The requestFrom value is kept in session so later requests without it still get the
        ' RequestingFrom field. The flag being set is Shared, so this affects every request in the
        ' application.
        If Not searchForm.Request.QueryString("requestFrom") Is Nothing Then
            Dim requestfrom As New HiddenField
            requestfrom.ID = "RequestingFrom"
            requestfrom.Value = searchForm.Request.QueryString("requestFrom")
            mainpanel.Controls.Add(requestfrom)
            gb_RequestFromReportCenter = False
            searchForm.Session(sessionName & "RequestingFrom") = requestfrom.Value
        ElseIf Not searchForm.Session(sessionName & "RequestingFrom") Is Nothing Then
            Dim requestfrom As New HiddenField
            requestfrom.ID = "RequestingFrom"
            requestfrom.Value = searchForm.Session(sessionName & "RequestingFrom")
            mainpanel.Controls.Add(requestfrom)
            gb_RequestFromReportCenter = False
        End If

        If Not searchForm.Request.QueryString("cancel") Is Nothing Then
            Dim cancelTo As New HiddenField
            cancelTo.ID = "CancelTo"
            cancelTo.Value = searchForm.Request.QueryString("cancel")
            mainpanel.Controls.Add(cancelTo)
        End If

        ' Header Page Hidden Variable
        If Not searchForm.Request.QueryString("headerPage") Is Nothing Then
            Dim headerHiddenPage As New HiddenField
            headerHiddenPage.ID = "HeaderPage"
            headerHiddenPage.Value = searchForm.Request.QueryString("headerPage")
            mainpanel.Controls.Add(headerHiddenPage)
        Else
            ' HttpRequest.QueryString ignores case, so "Page" and "page" find the same value.
            If Not searchForm.Request.QueryString("Page") Is Nothing Then
                Dim headerHiddenPage As New HiddenField
                headerHiddenPage.ID = "HeaderPage"
                headerHiddenPage.Value = searchForm.Request.QueryString("page")
                mainpanel.Controls.Add(headerHiddenPage)
            End If
        End If

        If searchForm.Request.QueryString("Refined") Is Nothing OrElse searchForm.Session(sessionName) Is Nothing Then
            Return False
        End If


        ' Expects a Dictionary(Of String, String) keyed by control ID. The "Hidden" entry is
        ' optional and is checked for Nothing before use.
        Dim PreviousFieldsValues As Dictionary(Of String, String) _
            = CType(searchForm.Session(sessionName), Dictionary(Of String, String))

        Dim PreviousHiddenFieldsValues As Dictionary(Of String, String) _
            = CType(searchForm.Session(sessionName & "Hidden"), Dictionary(Of String, String))

        ' Date selectors are refilled from the "kind^range text^date[^date]" string that
        ' lf_GetControlValue stored under the control's ID. Index 1 is the range text and 2 and 3
        ' are dates. "Both" is tested first, using Contains on the whole string.
        For Each controlId As String In PreviousFieldsValues.Keys
            If TypeOf mainpanel.FindControl(controlId) Is DateTimeRangeSelector Then
                Dim dateTimeControl As DateTimeRangeSelector = _
                    CType(mainpanel.FindControl(controlId), DateTimeRangeSelector)
                If Not Current.Session(dateTimeControl.ID) Is Nothing Then
                    Dim sessionValueAray() As String = _
                        Current.Session(dateTimeControl.ID).ToString.Split("^")

                    Dim ddlRange As DropDownList = CType(dateTimeControl.FindControl("ddlrange"), DropDownList)
                    Dim rangeItem As ListItem = ddlRange.Items.FindByText(sessionValueAray(1))
                    If rangeItem IsNot Nothing Then ddlRange.SelectedIndex = ddlRange.Items.IndexOf(rangeItem)

                    If Current.Session(dateTimeControl.ID).ToString().Contains("Both") Then
                        CType(dateTimeControl.FindControl("txtfromdate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(sessionValueAray(2))
                        CType(dateTimeControl.FindControl("txttodate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(sessionValueAray(3))
                    ElseIf Current.Session(dateTimeControl.ID).ToString().Contains("From") Then
                        CType(dateTimeControl.FindControl("txtfromdate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(sessionValueAray(2))
                    ElseIf Current.Session(dateTimeControl.ID).ToString().Contains("To") Then
                        CType(dateTimeControl.FindControl("txttodate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(sessionValueAray(2))
                    End If
                End If

            End If
        Next

        For Each controlId As String In PreviousFieldsValues.Keys
            If Not mainpanel.FindControl(controlId) Is Nothing Then
                Dim controltype As String = mainpanel.FindControl(controlId).GetType.Name.ToUpper
                If controltype = "TEXTBOX" Then
                    ' Follows how lf_GetControlValue records a textbox that has a hidden field:
                    ' the visible text comes from the hidden dictionary, and the stored search
                    ' value goes back into the hidden field.
                    If Not PreviousHiddenFieldsValues Is Nothing AndAlso PreviousHiddenFieldsValues.ContainsKey(controlId) Then
                        CType(mainpanel.FindControl(controlId), TextBox).Text = PreviousHiddenFieldsValues(controlId)
                        Dim HiddenFieldId As String = CType(mainpanel.FindControl(controlId), TextBox).Attributes("HiddenField")
                        If Not String.IsNullOrEmpty(HiddenFieldId) Then
                            HiddenFieldId = HiddenFieldId.ToUpper
                            CType(mainpanel.FindControl(HiddenFieldId), HiddenField).Value = PreviousFieldsValues(controlId)
                        End If

                    Else
                        CType(mainpanel.FindControl(controlId), TextBox).Text = PreviousFieldsValues(controlId)
                    End If
                ElseIf controltype = "HIDDENFIELD" Then
                    CType(mainpanel.FindControl(controlId), HiddenField).Value = PreviousFieldsValues(controlId)
                ElseIf controltype = "CHECKBOX" Then
                    ' Uses VB's implicit conversion from String to Boolean. A checked "_ft"
                    ' checkbox was recorded as "1", which converts to True.
                    CType(mainpanel.FindControl(controlId), CheckBox).Checked = PreviousFieldsValues(controlId)
                ElseIf controltype = "RADIOBUTTONLIST" Then
                    CType(mainpanel.FindControl(controlId), RadioButtonList).SelectedValue = PreviousFieldsValues(controlId)
                ElseIf controltype = "DATETIMERANGESELECTOR" Then
                    Dim dateControl As DateTimeRangeSelector = CType(mainpanel.FindControl(controlId), DateTimeRangeSelector)
                    If dateControl.FromDate.HasValue Then
                    End If

                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Thread-safe lookup in the shared caption table. On a miss it runs the initialization again,
    ''' since lf_AddCaption skips existing keys, and returns an empty string if the key is still not
    ''' found.
    ''' </summary>
    Public Shared Function gf_GetControlCaption(ByVal controlName As String) As String
        SyncLock PageControlsCaptions
            If PageControlsCaptions.Keys.Contains(controlName) Then
                Return PageControlsCaptions(controlName)
            Else
                lf_InitilizeControlCaptions()
                If PageControlsCaptions.Keys.Contains(controlName) Then
                    Return PageControlsCaptions(controlName)
                Else
                    Return String.Empty
                End If
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Keys are "&lt;first two letters of the page name, upper case&gt;_&lt;control ID&gt;", as
    ''' built in gf_GetSearchControlCaption.
    ''' </summary>
    Public Shared PageControlsCaptions As Dictionary(Of String, String) = _
    New Dictionary(Of String, String)

    ''' <summary>
    ''' When a key appears twice, for example PR_txtstatus, the first caption is kept.
    ''' </summary>
    Private Shared Sub lf_InitilizeControlCaptions()
        lf_AddCaption("CO_txtcontact_name", "Contact Name")
        lf_AddCaption("CO_txtcompany_name", "Company Name")
        lf_AddCaption("CO_txtjob_title", "Job Title")
        lf_AddCaption("CO_txtcontact_type", "Contact Type")

        lf_AddCaption("CO_drscreate_date_ft", "Created Date")
        lf_AddCaption("CO_drsmodify_date_ft", "Modified Date")
        ' Notes
        lf_AddCaption("NO_txtproject_number_ft", "Project No.")

        lf_AddCaption("NO_txtproject_name_ft", "Project Name")

        lf_AddCaption("NO_txtdescription_ft", "Type")

        lf_AddCaption("NO_drscreate_date", "Created Date")

        lf_AddCaption("NO_drsmodify_date", "Modified Date")

        ' Time and expense
        lf_AddCaption("TI_txtclc_user_name_ft", "Employee")
        lf_AddCaption("TI_txtproject_number_fm", "Project No.")

        lf_AddCaption("TI_txtproject_name_fm", "Project Name")

        lf_AddCaption("TI_txtclc_display_phasename", "Phase")

        lf_AddCaption("TI_txtclc_display_jobcodename", "Job Code")

        lf_AddCaption("TI_txtclc_display_taskname", "Task")

        lf_AddCaption("TI_drsslip_date", "Slip Date")

        lf_AddCaption("TI_rdoslip_type_id", "Slip Type")

        lf_AddCaption("TI_rdoflag_cap_ft", "Service Type")

        ' submittal

        lf_AddCaption("SU_txtproject_number_ft", "Project No.")
        lf_AddCaption("SU_txtproject_name_ft", "Project Name")
        lf_AddCaption("SU_txtcontact_id_ft", "Contact Name")
        lf_AddCaption("SU_txtsubmittal_nr", "Submittal No.")
        lf_AddCaption("SU_txtsubmittal_type_id_ft", "Type")
        lf_AddCaption("SU_txtstatus_id_ft", "Status")

        ' Invoices
        lf_AddCaption("IN_drsinvoice_date", "Invoice Date")
        lf_AddCaption("IN_txtinvoice_number", "Invoice No.")

        lf_AddCaption("IN_txtinvoice_method", "Invoice Method")

        lf_AddCaption("IN_txtproject_number_ft", "Project No.")

        lf_AddCaption("IN_txtproject_name_ft", "Project Name")

        lf_AddCaption("IN_txtcontact_name_fm", "Contact Name")

        'transmittals

        lf_AddCaption("TR_drstransaction_date", "Transaction Date")
        lf_AddCaption("TR_txtamount", "Amount")
        lf_AddCaption("TR_txtproject_number_ft", "Project No.")
        lf_AddCaption("TR_txtproject_name_ft", "Project Name")
        lf_AddCaption("TR_txtcontact_name_fm", "Contact Name")

        ' documents
        lf_AddCaption("DO_txtproject_number_ft", "Project No.")
        lf_AddCaption("DO_txtproject_name_ft", "Project Name")
        lf_AddCaption("DO_txtcontact_name_ft", "Contact Name")
        lf_AddCaption("DO_txtclc_user_name_ft", "Last Viewed By")

        lf_AddCaption("DO_txttitle", "Title")
        lf_AddCaption("DO_txtfile_name", "File Name")

        ' Events
        lf_AddCaption("EV_txtproject_number_fm", "Project No.")
        lf_AddCaption("EV_drsstart_datetime", "Event Date")
        lf_AddCaption("EV_txtproject_name_fm", "Project Name")
        lf_AddCaption("EV_txtname", "Event")
        lf_AddCaption("EV_txtname_fm", "Type")
        lf_AddCaption("EV_txtclc_eventstatus", "Event Status")
        'projects
        lf_AddCaption("PR_txtproject_number", "Project No.")
        lf_AddCaption("PR_txtproject_name", "Project Name")
        lf_AddCaption("PR_txtdescription_fm", "Description")
        lf_AddCaption("PR_txtstatus", "Status")

        lf_AddCaption("PR_txtproject_number_ft", "Project No.")
        lf_AddCaption("PR_txtproject_Name_ft", "Project Name")

        'project Task
        lf_AddCaption("PR_txtproject_type_id_ft", "Type")
        lf_AddCaption("PR_txtphase_name_ft", "Phase")
        lf_AddCaption("PR_txtstatus", "Status")
        lf_AddCaption("PR_txttask", "Task")
        lf_AddCaption("PR_txtdescription_ft", "Description")

        'rfi
        lf_AddCaption("RF_txtproject_number_ft", "Project No.")
        lf_AddCaption("RF_txtproject_name_ft", "Project Name")
        lf_AddCaption("RF_txtcontact_id_ft", "Contact Name")
        lf_AddCaption("RF_drsdate_received", "Received Date")
        lf_AddCaption("RF_drsclc_due_date", "Due Date")
        lf_AddCaption("RF_drsdate_returned", "Returned Date")

        ' deliveries
        lf_AddCaption("DR_txtproject_number_fm", "Project No.")
        lf_AddCaption("DR_txtproject_name_fm", "Project Name")
        lf_AddCaption("DR_txtdescription_fm", "Status")

    End Sub
    ''' <summary>
    ''' The duplicate check stops Add from throwing when the initialization runs again after a miss.
    ''' </summary>
    Private Shared Sub lf_AddCaption(ByVal keyName As String, ByVal value As String)
        If Not PageControlsCaptions.Keys.Contains(keyName) Then
            PageControlsCaptions.Add(keyName, value)
        End If

    End Sub
    ''' <summary>
    ''' Builds one summary string with an entry "     -Caption|.value|~" for each recorded control
    ''' that has a caption. The page name must be at least two characters long. For example,
    ''' "contact" with the key "txtcontact_name" and the value "smith" gives "     -Contact
    ''' Name|.smith|~".
    ''' </summary>
    Public Shared Function gf_GetSearchControlCaption(ByVal pageName As String, _
                                ByVal PageControls As Dictionary(Of String, String)) As String
        Dim captions As String = String.Empty
        Dim captionText As String = String.Empty
        Dim controlValue As String = String.Empty
        Dim fromDateValue As String = String.Empty
        Dim toDateValue As String = String.Empty

        For Each control As KeyValuePair(Of String, String) In PageControls
            captionText = gf_GetControlCaption(pageName.ToUpper.Substring(0, 2) & "_" & control.Key)
            If Not String.IsNullOrEmpty(captionText) Then

                ' Only from-and-to pairs are reformatted. "FromDate:a;ToDate:b" loses its labels
                ' to become "a;b" and is split at the semicolon. A one-sided date is shown as it
                ' was recorded.
                If control.Value.StartsWith("FromDate:") AndAlso control.Value.Contains(";ToDate:") Then
                    controlValue = control.Value.Replace("FromDate:", "")
                    controlValue = controlValue.Replace("ToDate:", "")

                    fromDateValue = AOCulture.gf_ApplyDateFormat(controlValue.Substring(0, _
                                                                controlValue.IndexOf(";")))
                    toDateValue = AOCulture.gf_ApplyDateFormat(controlValue.Substring(controlValue.IndexOf(";") + 1))
                    captions &= "     -" & captionText & "|.FromDate:" & _
                                                fromDateValue & ";ToDate:" & toDateValue & "|~"
                Else
                    captions &= "     -" & captionText & "|." & control.Value & "|~"
                End If
            End If

            captionText = String.Empty
        Next

        ' TrimEnd removes only trailing whitespace, so the final "|~" separator stays.
        Return captions.TrimEnd
    End Function

    ''' <summary>
    ''' Runs a scalar query on the session's "cnGlobal" connection. An empty result counts as 0, and
    ''' any failure, including text CSng cannot convert, returns 0.
    ''' </summary>
    Public Shared Function gf_GetTotalRecords(ByVal strQURY As Object) As Single
        Try
            ' result variable
            Dim sRetrieve As String = gf_ExecuteQueryScalar(strQURY, CType(Current.Session("cnGlobal"), SqlConnection))
            If sRetrieve = "" Then sRetrieve = "0"

            Return CSng(sRetrieve)

        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

End Class

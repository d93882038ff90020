' Moves whole projects between the live database and the archive, and for the client variants also
' their contacts. Each related table is copied in a fixed order, then the copied rows are deleted
' from the side they came from. Each public entry point rebuilds both connections and loops over
' project ids. For each project it runs a chain of per-table functions, each of which builds one
' SELECT and hands it to fnArchiveData or fnRestoreData, and the chain stops at the first table
' that fails. Those two functions page rows out of one database, delete rows with matching keys on
' the other side, insert the page there and report progress through SetStatus. After each project
' the delete routines either remove the source rows or, on failure, remove the partial copy;
' instance fields such as strSQL and the success flags carry state between these layers, so
' ConnectionString must be set before any call.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.Hosting


''' <summary>
''' Moves project and contact rows between the live database named in ConnectionString and its
''' archive, which has the same name with "ARK" appended and is on the same server. Progress and
''' results go to AOSTable in the live database. Run state is kept in instance fields. After
''' construction, lb_NoError and lb_DeleteContact are only ever cleared and sProjectNo only
''' appended to, so a failure stays recorded for the life of the instance.
''' </summary>
Public Class ArchiveRestore


    ''' <summary>
    ''' Read when each entry point and CreateDB build cnSource. gf_ExecuteQuery and
    ''' gf_ExecuteQueryScalar also build cnSource from it when they are handed Nothing. It must name
    ''' a database, because the archive connection text is derived from that name.
    ''' </summary>
    Public ConnectionString As String = "" ' Need to set from mainform
    ''' <summary>
    ''' Live-database connection, replaced by each entry point. gf_ExecuteQueryScalar closes
    ''' whatever connection it is given, so this connection is often closed between calls. The
    ''' helpers and fnArchiveData reopen it when they need it, and DataAdapter.Fill opens and closes
    ''' a closed connection by itself.
    ''' </summary>
    Dim cnSource As SqlConnection = Nothing
    ''' <summary>
    ''' Archive connection, created after strConnArchive is derived and never opened by the entry
    ''' points. Its first use opens it: through Fill, gf_ExecuteQuery or gf_ExecuteQueryScalar.
    ''' </summary>
    Dim cnArchive As SqlConnection = Nothing
    ''' <summary>
    ''' Archive connection text. String.Replace swaps every occurrence of the live database name in
    ''' the connection text; for example, Database=AO2015 becomes Database=AO2015ARK.
    ''' gf_ExecuteQuery reads it again when it has to rebuild cnArchive.
    ''' </summary>
    Dim strConnArchive As String = ""
    ''' <summary>
    ''' Written by both the archive loops and fnArchiveData. fnArchiveData sets it True on entry and
    ''' False when a page fails. The loop then overwrites it with that function's return value, so
    ''' after each step it holds the result of that step alone.
    ''' </summary>
    Dim lb_ArchiveSuccessful As Boolean = False
    ''' <summary>
    ''' The restore counterpart of lb_ArchiveSuccessful. It is set True on entry to fnRestoreData,
    ''' cleared there when a page fails, and overwritten by the restore loops with each step's
    ''' return value.
    ''' </summary>
    Dim lb_RestoreSuccessful As Boolean = False
    ''' <summary>
    ''' Cleared by any table failure in fnArchiveData or fnRestoreData. While it stays True, the
    ''' client variants delete the listed contacts on one side without checking projects. Once it is
    ''' False, they use the OnError deletes, which keep any contact still referenced by a project in
    ''' either database.
    ''' </summary>
    Dim lb_DeleteContact As Boolean = True
    ''' <summary>
    ''' Decides between the Done and Failed status rows and between the two returned messages. A
    ''' project skipped as a duplicate does not clear it, so a run that only skipped projects still
    ''' reports Done.
    ''' </summary>
    Dim lb_NoError As Boolean = True
    ''' <summary>
    ''' Comma-terminated list of project numbers. One entry is appended per failed page and per
    ''' table that throws, so one project can appear several times, e.g. "P100,P100,". The list goes
    ''' into the Failed status message.
    ''' </summary>
    Dim sProjectNo As String = String.Empty
    ''' <summary>
    ''' Shared with the data functions. The loops set it, before each project, to a query returning
    ''' that project's number; fnArchiveData and fnRestoreData run it for progress text and failure
    ''' lists. During the contact steps it still holds whatever the loop left: the last project's
    ''' query, or the contacts' project query when there were none.
    ''' </summary>
    Dim strSQL As String = String.Empty

    ''' <summary>
    ''' Archives every project whose contact_id is in the list, then the contacts' contact, address
    ''' and communications rows, then deletes the contacts from the live database. Projects that
    ''' already exist in the archive are skipped, not overwritten.
    ''' </summary>
    Public Function ArchiveByClient(ByVal pLstIDs() As String, ByVal bOverWrite As Boolean) As String

        ' fnValidIDs keeps the array length and blanks out every entry that is not a GUID. So {g1,
        ' "abc", g2} becomes {g1, "", g2}. The Replace("'',", "") used in the IN lists then drops
        ' the middle blank: the joined text g1','','g2 becomes g1','g2.
        pLstIDs = fnValidIDs(pLstIDs)

        ' Closes connections left open by an earlier call on this instance before the fields are
        ' replaced.
        fnCloseConnections()
        cnSource = New SqlConnection(ConnectionString)
        ' Derived before Open, while cnSource.ConnectionString still contains the password.
        ' SqlConnection removes the password from ConnectionString once opened, unless Persist
        ' Security Info is set.
        strConnArchive = cnSource.ConnectionString.Replace(cnSource.Database, cnSource.Database & "ARK")

        ' A failed open is ignored here. Later helpers open a closed connection themselves, so a
        ' lasting problem surfaces at that later call instead.
        Try
            cnSource.Open()
        Catch ex As Exception
        End Try
        ' Left closed. The first Fill or helper call on it opens it.
        cnArchive = New SqlConnection(strConnArchive)

        ' One blank entry, so that with no projects (or a failed query) the loop makes a single
        ' pass and skips it. The final cleanup never receives the blank, because
        ' String.Contains("") is True.
        Dim lProjectIDArray() As String = New String() {""}
        Dim dtProjects As DataTable = Nothing
        Dim iListIndex As Integer
        Dim bContactAssociatedToArchiveProject As Boolean = False
        Dim sProjectArchived As String = ""
        Dim sDuplicateCount As String
        Dim sProjectSQL As String

        'Setup SQL command to retrieve associated projects
        strSQL = "SELECT project_id FROM project WHERE contact_id IN ('" & String.Join("','", pLstIDs).Replace("'',", "") & "')"
        ' gf_GetDataTable2 retries once after three seconds and returns Nothing if both tries
        ' fail. The array above then stays as it is. At this point strSQL holds the contacts'
        ' project query.
        dtProjects = gf_GetDataTable2(cnSource, strSQL)

        If dtProjects IsNot Nothing AndAlso dtProjects.Rows.Count > 0 Then
            ' Field(Of Guid) requires project_id to be read as a uniqueidentifier. Guid.ToString
            ' gives the lowercase hyphenated form, the same form that is later collected in
            ' sProjectArchived, so the Contains tests compare like with like.
            lProjectIDArray = (From dr In dtProjects
                               Select ProjectID = dr.Field(Of Guid)(0).ToString()).ToArray()

        End If

        ' The start time is written before any project. The end time is written only when the run
        ' ends without a recorded error.
        SetStatus("", "ArchiveRestoreStartDateTime", Date.Now.ToString())
        For iListIndex = 0 To lProjectIDArray.Count - 1
            ' Reset for each project so that one failure does not block the next. The value left
            ' after the last pass is what the contact steps and the final cleanup test.
            lb_ArchiveSuccessful = True
            ' Only the blank entry can be empty here, since real ids come from the database.
            If lProjectIDArray(iListIndex) = "" Then Continue For

            ' Overwritten for each project. fnArchiveData runs it against the live database to
            ' label progress and failures with this project's number.
            strSQL = "SELECT project_number FROM project WHERE project_id = '" & lProjectIDArray(iListIndex) & "'"
            sProjectSQL = "SELECT project_number, project_name FROM project WHERE project_id = '" & lProjectIDArray(iListIndex) & "'"
            ' Reads the number and name from the live database. Nothing here catches errors, so if
            ' the read returns Nothing or no row, Rows(0) throws. The exception then leaves the
            ' method before any status or close call.
            dtProjects = gf_GetDataTable2(cnSource, sProjectSQL)

            ' The duplicate check runs against the archive, by project number first and by
            ' name only when no number matches. sDuplicateCount holds a count as text. The
            ' comparisons with 0 convert it to a number, and an empty result from a failed
            ' query cannot be converted and throws.
            sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_number) FROM project WHERE project_number = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_number").ToString) & "'", cnArchive)
            If sDuplicateCount = 0 Then
                ' Runs only when no archived project has the same number. A project already
                ' archived under the same name but with another number is therefore also treated
                ' as a duplicate.
                sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_name) FROM project WHERE project_name = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_name").ToString) & "'", cnArchive)
            End If

            ' A match means the project stays where it is: nothing is copied or deleted. Its id
            ' goes into sProjectArchived so the final cleanup spares the archive's existing copy.
            ' The flag set here later lets the contact steps run.
            If sDuplicateCount > 0 Then
                lb_ArchiveSuccessful = False
                bContactAssociatedToArchiveProject = True
                sProjectArchived = sProjectArchived & lProjectIDArray(iListIndex) & ","
            Else
                ' Each later line runs only while every earlier table succeeded, so the first
                ' False ends the chain for this project. iListIndex + 1 and the array length feed
                ' the "(n of m)" progress text. Parent tables come before tables whose
                ' archive-side lookup joins through them, e.g. project_phase before
                ' project_phase_job_code and project_task before project_task_contact.
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_address(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_award(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_bill(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_custom_field(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_function_codes(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_job_code(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_member(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_misc(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_phase(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_phase_job_code(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_profile_code(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_publication(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task_type(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task_user(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                ' document is copied before email, email_attachment and document_contact. Their
                ' archive-side lookup of existing rows joins document, so it already sees the
                ' documents copied in this chain.
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_document_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_document_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                ' drawing, drawing_contact and drawing_document all reach the project through
                ' drawing_project, which is copied after them. Their archive-side join therefore
                ' sees only links that were already in the archive before this project started.
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_email(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_email_attachment(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                ' event is copied before attendees, documents, recurrences, RFIs and submittals,
                ' because all of them find their rows through event.project_id on both sides.
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event_attendee(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event_recurrence(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_invoice(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_invoice_options(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_invoice_lineitems(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_rfi(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_rfi_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_rfi_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal_status_history(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_time_expense(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_transaction_table(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_transaction_items(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                ' Only a project whose whole chain succeeded has its live rows deleted. Its id is
                ' recorded so the final cleanup does not delete the new archive copy.
                If lb_ArchiveSuccessful Then
                    fn_DeleteRecordAfterArchiveFromDB(lProjectIDArray(iListIndex))
                    sProjectArchived = sProjectArchived & lProjectIDArray(iListIndex) & ","
                Else
                    ' On failure, the project's rows are deleted from the archive, which removes
                    ' the part copied so far. The live rows are not touched, so the project simply
                    ' stays live.
                    fn_DeleteRecordAfterRestoreFromDB(lProjectIDArray(iListIndex))
                End If
            End If

        Next

        ' Any skipped duplicate forces the contact steps to run, even when the last project
        ' failed. Without a duplicate, lb_ArchiveSuccessful reflects only the last project, or
        ' True when there were no projects.
        If bContactAssociatedToArchiveProject Then
            lb_ArchiveSuccessful = True
        End If

        ' Each contact step uses the whole id list in one query and passes 0 and 0, so
        ' fnArchiveData shows its table-only progress text. Each step runs only if the one before
        ' it succeeded.
        If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_contact(pLstIDs)
        If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_address(pLstIDs)
        If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_communication(pLstIDs)
        ' A failed contact step removes from the archive every project found for the listed
        ' contacts, except those archived in this run or already in the archive.
        If Not lb_ArchiveSuccessful Then
            ' Contains is a substring test on the comma-joined ids. GUID text has a fixed length,
            ' so a hit means the same id.
            fn_DeleteRecordAfterRestoreFromDB(lProjectIDArray.Where(Function(id) Not sProjectArchived.Contains(id)).ToArray())
        End If

        ' True only while no table has failed since this instance was created. In that case the
        ' contacts are deleted from the live database without any check. Otherwise the OnError
        ' variant deletes them on each side only where no project there still refers to them.
        If lb_DeleteContact Then
            fp_DeleteContactAfterArchive(pLstIDs)
        Else
            fp_DeleteContactAfterArchiveOnError(pLstIDs)
        End If

        ' lb_NoError is True when no failure was recorded, so True leads to Done. The end
        ' time is written only on this path.
        If lb_NoError Then
            SetStatus("", "ArchiveRestoreStatus", "Done")
            SetStatus("", "ArchiveRestoreEndDateTime", Date.Now.ToString())
        Else
            SetStatus("", "ArchiveRestoreStatus", "Failed")
            SetStatus("", "ArchiveRestoreStatusMessage", "Archive failed. Error occured in following project(s) " & sProjectNo & "")
        End If

        ' Closes both connections after all status rows are written.
        fnCloseConnections()
        If lb_NoError Then
            Return "Archive data successfull"
        Else
            Return "Error occured during archive"
        End If

    End Function

#Region "Archive Functions"
    ''' <summary>
    ''' Archives the given project ids directly, with the same chain, duplicate rule and rollback as
    ''' ArchiveByClient. No contact rows are copied or deleted.
    ''' </summary>
    Public Function ArchiveByProject(ByVal pLstIDs() As String, ByVal bOverWrite As Boolean) As String


        fnCloseConnections()
        cnSource = New SqlConnection(ConnectionString)
        strConnArchive = cnSource.ConnectionString.Replace(cnSource.Database, cnSource.Database & "ARK")

        ' As in ArchiveByClient, a failed open is left to the later helpers.
        Try
            cnSource.Open()
        Catch ex As Exception

        End Try

        cnArchive = New SqlConnection(strConnArchive)


        'If project exist then skip current operation
        Dim dtProjects As DataTable = Nothing
        Dim dr As DataRow
        Dim iListIndex As Integer
        Dim sProjectArchived As String = ""
        Dim bArchiveSuccessful As Boolean
        Dim sDuplicateCount As String
        Dim sProjectSQL As String

        Dim iReplacedListcount As Integer
        ' Ids that are not GUIDs become blank and are skipped below, but they still count in
        ' IDlst.Count. Three ids with one bad one therefore show "1 of 3" and "3 of 3" but never
        ' "2 of 3".
        Dim IDlst() As String = fnValidIDs(pLstIDs)

        SetStatus("", "ArchiveRestoreStartDateTime", Date.Now.ToString())
        For iReplacedListcount = 0 To IDlst.Count - 1
            lb_ArchiveSuccessful = True
            ' Blank entries come from fnValidIDs.
            If IDlst(iReplacedListcount) = "" Then Continue For
            strSQL = "SELECT project_number FROM project WHERE project_id = '" & IDlst(iReplacedListcount) & "'"
            sProjectSQL = "SELECT project_number, project_name FROM project WHERE project_id = '" & IDlst(iReplacedListcount) & "'"
            ' Read from the live database. An id with no project row makes Rows(0) throw, and
            ' nothing here catches it.
            dtProjects = gf_GetDataTable2(cnSource, sProjectSQL)

            sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_number) FROM project WHERE project_number = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_number").ToString) & "'", cnArchive)
            If sDuplicateCount = 0 Then
                sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_name) FROM project WHERE project_name = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_name").ToString) & "'", cnArchive)
            End If

            ' A duplicate is skipped and listed so the final cleanup spares it. Nothing forces the
            ' flag back to True afterwards, so a duplicate as the last entry also triggers the
            ' end-of-run cleanup.
            If sDuplicateCount > 0 Then
                lb_ArchiveSuccessful = False
                sProjectArchived = sProjectArchived & IDlst(iReplacedListcount) & ","
            Else
                ' Each later table runs only while every earlier one succeeded, and the order is
                ' the same as in ArchiveByClient.
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_address(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_award(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_bill(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_custom_field(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_function_codes(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_job_code(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_member(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_misc(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_phase(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_phase_job_code(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_profile_code(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_publication(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task_type(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_project_task_user(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_document(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_document_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_document_project(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing_document(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_drawing_project(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_email(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_email_attachment(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event_attendee(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event_document(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_event_recurrence(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_invoice(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_invoice_options(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_invoice_lineitems(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note_document(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_note_project(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_rfi(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_rfi_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_rfi_project(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal_contact(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal_project(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_submittal_status_history(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_time_expense(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_transaction_table(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                If lb_ArchiveSuccessful Then lb_ArchiveSuccessful = fnArchive_transaction_items(IDlst(iReplacedListcount), iReplacedListcount + 1, IDlst.Count)
                ' After full success the live rows are deleted and the id is protected from the
                ' final cleanup.
                If lb_ArchiveSuccessful Then
                    fn_DeleteRecordAfterArchiveFromDB(IDlst(iReplacedListcount))
                    sProjectArchived = sProjectArchived & IDlst(iReplacedListcount) & ","
                Else
                    ' After a failure the partial archive copy of this project is deleted, and the
                    ' project stays live.
                    fn_DeleteRecordAfterRestoreFromDB(IDlst(iReplacedListcount))
                End If
            End If
        Next

        ' Decided by the last entry only. When that entry failed, every id in the list is
        ' removed from the archive, except those archived in this run or already there.
        If Not lb_ArchiveSuccessful Then
            fn_DeleteRecordAfterRestoreFromDB(IDlst.Where(Function(id) Not sProjectArchived.Contains(id)).ToArray())
        End If

        ' lb_NoError is True only if no failure has been recorded since the instance was created.
        If lb_NoError Then
            SetStatus("", "ArchiveRestoreStatus", "Done")
            SetStatus("", "ArchiveRestoreEndDateTime", Date.Now.ToString())
        Else
            SetStatus("", "ArchiveRestoreStatus", "Failed")
            SetStatus("", "ArchiveRestoreStatusMessage", "Archive failed. Error occured in following project(s) " & sProjectNo & "")
        End If

        fnCloseConnections()
        If lb_NoError Then
            Return "Archive data successfull"
        Else
            Return "Error occured during archive"
        End If

    End Function
    ''' <summary>
    ''' Builds one query for all listed contacts. The Replace drops blanks from the middle of the
    ''' list, but a leading or trailing blank stays as an empty literal in the IN list.
    ''' </summary>
    Private Function fnArchive_contact(ByVal sContact_id() As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM contact " _
       & "WHERE contact_id IN ('" & String.Join("','", sContact_id).Replace("'',", "") & "')"

        Return fnArchiveData(ls_Query, "contact", 0, 0)

    End Function
    ''' <summary>
    ''' Same list handling as the contact query. The address rows are selected by their own
    ''' contact_id.
    ''' </summary>
    Private Function fnArchive_address(ByVal sContact_id() As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM address " _
       & "WHERE contact_id IN ('" & String.Join("','", sContact_id).Replace("'',", "") & "')"

        Return fnArchiveData(ls_Query, "address", 0, 0)

    End Function
    ''' <summary>
    ''' The communications rows for the same contacts. This is the last contact step, and it runs
    ''' only after contact and address succeed.
    ''' </summary>
    Private Function fnArchive_communication(ByVal sContact_id() As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM communications " _
       & "WHERE contact_id IN ('" & String.Join("','", sContact_id).Replace("'',", "") & "')"

        Return fnArchiveData(ls_Query, "communications", 0, 0)

    End Function
    Private Function fnArchive_contact(ByVal sContact_id As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM contact " _
       & "WHERE contact_id = '" & sContact_id & "'"

        Return fnArchiveData(ls_Query, "contact", 0, 0)

    End Function
    Private Function fnArchive_address(ByVal sContact_id As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM address " _
       & "WHERE contact_id = '" & sContact_id & "'"

        Return fnArchiveData(ls_Query, "address", 0, 0)

    End Function
    Private Function fnArchive_communication(ByVal sContact_id As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM communications " _
       & "WHERE contact_id = '" & sContact_id & "'"

        Return fnArchiveData(ls_Query, "communications", 0, 0)

    End Function
    ''' <summary>
    ''' Documents and notes are tied to the project by clc_project_id, not project_id. email,
    ''' email_attachment and document_contact reach the project through this column as well.
    ''' </summary>
    Private Function fnArchive_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM document " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Only the DC columns are selected, so the page columns match the document_contact table that
    ''' the INSERT is built for. The derived count is "SELECT Count(*)FROM document D INNER JOIN
    ''' ...", which counts one join row per document_contact row.
    ''' </summary>
    Private Function fnArchive_document_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DC.* FROM document D " _
                    & "INNER JOIN document_contact DC " _
                    & "ON D.document_id = DC.document_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "document_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Copies only the link rows that carry this project_id. The documents themselves come from
    ''' fnArchive_document, selected by clc_project_id.
    ''' </summary>
    Private Function fnArchive_document_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM document_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "document_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Drawings belong to a project only through drawing_project, so the count and the pages count
    ''' each drawing once per matching link row.
    ''' </summary>
    Private Function fnArchive_drawing(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT D.* FROM drawing D " _
                    & "INNER JOIN drawing_project DP " _
                    & "ON D.drawing_id = DP.drawing_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "drawing", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' A three-table join. Live-side pages need drawing and drawing_project in the live database,
    ''' and both are still there because live rows are deleted only after the whole chain.
    ''' </summary>
    Private Function fnArchive_drawing_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DC.* FROM drawing D " _
                    & "INNER JOIN drawing_contact DC " _
                    & "ON D.drawing_id = DC.drawing_id " _
                    & "INNER JOIN drawing_project DP " _
                    & "ON D.drawing_id = DP.drawing_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "drawing_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Same path as drawing_contact, but it selects the drawing_document columns.
    ''' </summary>
    Private Function fnArchive_drawing_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DD.* FROM drawing D " _
                    & "INNER JOIN drawing_document DD " _
                    & "ON D.drawing_id = DD.drawing_id " _
                    & "INNER JOIN drawing_project DP " _
                    & "ON D.drawing_id = DP.drawing_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "drawing_document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The last table of the drawing group. When the project is later deleted, its drawings are
    ''' removed through this table before the table itself.
    ''' </summary>
    Private Function fnArchive_drawing_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM drawing_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "drawing_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' An email belongs to the project when its document's clc_project_id matches.
    ''' </summary>
    Private Function fnArchive_email(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT E.* FROM email E " _
                    & "INNER JOIN document D " _
                    & "ON E.document_id = D.document_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "email", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Attachments are found through their document directly, not through email. So an attachment
    ''' is copied whenever its document belongs to the project.
    ''' </summary>
    Private Function fnArchive_email_attachment(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT EA.* FROM email_attachment EA " _
                    & "INNER JOIN document D " _
                    & "ON EA.document_id =  D.document_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "email_attachment", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' fnArchiveData compares event keys as Short, so the first key column of event must be read as
    ''' Int16. Any other type makes Field(Of Short) throw; the empty Catch swallows it, existing
    ''' archive rows are not deleted, and the INSERT follows.
    ''' </summary>
    Private Function fnArchive_event(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM event " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "event", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Attendees are found through event.project_id. The unqualified project_id in WHERE resolves
    ''' to the event table here.
    ''' </summary>
    Private Function fnArchive_event_attendee(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT EA.* FROM event_attendee EA " _
                    & "INNER JOIN event E " _
                    & "ON EA.event_id = E.event_id " _
                    & " WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "event_attendee", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Event documents follow the same event join as attendees.
    ''' </summary>
    Private Function fnArchive_event_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT ED.* FROM event_document ED " _
                    & "INNER JOIN event E " _
                    & "ON ED.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "event_document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' DISTINCT collapses a recurrence shared by several events of the project. The count query
    ''' starts at FROM, so it counts event rows instead. Two events sharing one recurrence give a
    ''' count of 2 but a one-row page, and the loop still makes one pass because the page size
    ''' equals the count.
    ''' </summary>
    Private Function fnArchive_event_recurrence(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DISTINCT ER.* FROM event_recurrence ER " _
                    & "INNER JOIN event E " _
                    & "ON ER.event_recurrence_id  = E.event_recurrence_id " _
                    & " WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "event_recurrence", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Invoices are selected directly by project_id.
    ''' </summary>
    Private Function fnArchive_invoice(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM invoice " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "invoice", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Invoice options are also filtered by their own project_id, not through invoice.
    ''' </summary>
    Private Function fnArchive_invoice_options(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM invoice_options " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "invoice_options", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Line items are filtered by their own project_id, so a line item is copied even if its
    ''' invoice is not selected.
    ''' </summary>
    Private Function fnArchive_invoice_lineitems(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM invoice_lineitems " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "invoice_lineitems", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Notes use clc_project_id, as documents do. note_contact and note_document below join back to
    ''' it.
    ''' </summary>
    Private Function fnArchive_note(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM note " _
       & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "note", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Contacts of the project's notes, found by joining note on note_id.
    ''' </summary>
    Private Function fnArchive_note_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT NC.* FROM note N " _
                    & "INNER JOIN note_contact NC " _
                    & "ON N.note_id = NC.note_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "note_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Documents attached to the project's notes. The document rows themselves come from
    ''' fnArchive_document.
    ''' </summary>
    Private Function fnArchive_note_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT ND.* FROM note N " _
                    & "INNER JOIN note_document ND " _
                    & "ON N.note_id = ND.note_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "note_document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Link rows between notes and this project, selected by project_id alone.
    ''' </summary>
    Private Function fnArchive_note_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM note_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "note_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' First in the chain and the row the duplicate check looked at. If it fails, nothing else of
    ''' this project is copied.
    ''' </summary>
    Private Function fnArchive_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id. The count query becomes "SELECT Count(*)FROM project_address WHERE
    ''' project_id = '&lt;id&gt;'".
    ''' </summary>
    Private Function fnArchive_project_address(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_address " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_address", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Award rows of the project, filtered directly on project_id.
    ''' </summary>
    Private Function fnArchive_project_award(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_award " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_award", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Billing rows of the project, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_bill(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_bill " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_bill", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Project-to-contact link rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_contact " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Custom field values of the project, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_custom_field(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_custom_field " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_custom_field", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Function code rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_function_codes(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_function_codes " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_function_codes", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Job code rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_job_code(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_job_code " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_job_code", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Member rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_member(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_member " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_member", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Misc rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_misc(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_misc " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_misc", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Phases are copied before project_phase_job_code and project_task_type, whose queries join
    ''' project_phase.
    ''' </summary>
    Private Function fnArchive_project_phase(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_phase " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_phase", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Job codes reach the project through their phase. The unqualified project_id belongs to
    ''' project_phase.
    ''' </summary>
    Private Function fnArchive_project_phase_job_code(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PPJC.* FROM project_phase_job_code PPJC " _
                    & "INNER JOIN project_phase PP " _
                    & "ON PPJC.project_phase_id = PP.project_phase_id " _
                    & " WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_phase_job_code", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Profile code rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_profile_code(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_profile_code " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_profile_code", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Publication rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_project_publication(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_publication " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_publication", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Tasks are copied before their contacts and users, whose queries join project_task.
    ''' </summary>
    Private Function fnArchive_project_task(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_task " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_task", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The join pairs task_id with project_task_id, since the two tables name the task key
    ''' differently.
    ''' </summary>
    Private Function fnArchive_project_task_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PTC.* FROM project_task_contact PTC " _
                    & "INNER JOIN project_task PT " _
                    & "ON PTC.task_id = PT.project_task_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_task_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Task types hang off project_phase, not project_task, so this query joins phases.
    ''' </summary>
    Private Function fnArchive_project_task_type(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PTT.* FROM project_task_type PTT " _
                    & "INNER JOIN project_phase PP " _
                    & "ON PTT.project_phase_id = PP.project_phase_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_task_type", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Same join as project_task_contact, pairing task_id with project_task_id.
    ''' </summary>
    Private Function fnArchive_project_task_user(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PTU.* FROM project_task_user PTU " _
                    & "INNER JOIN project_task PT " _
                    & "ON PTU.task_id = PT.project_task_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "project_task_user", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' RFIs reach the project through their event, not through rfi_project.
    ''' </summary>
    Private Function fnArchive_rfi(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT R.* FROM rfi R " _
                    & "INNER JOIN event E " _
                    & "ON R.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "rfi", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' RFI contacts need both the rfi and the event row to reach the project.
    ''' </summary>
    Private Function fnArchive_rfi_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT RC.* FROM rfi R " _
                    & "INNER JOIN event E " _
                    & "ON R.event_id = E.event_id " _
                    & "INNER JOIN rfi_contact RC " _
                    & "ON R.rfi_id = RC.rfi_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "rfi_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Link rows carrying their own project_id. They are copied apart from the event-based rfi
    ''' rows.
    ''' </summary>
    Private Function fnArchive_rfi_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM rfi_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "rfi_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Submittals reach the project through their event.
    ''' </summary>
    Private Function fnArchive_submittal(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT S.* FROM submittal S " _
                    & "INNER JOIN event E " _
                    & "ON S.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "submittal", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Submittal contacts go through submittal and event.
    ''' </summary>
    Private Function fnArchive_submittal_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT SC.* FROM submittal S " _
                    & "INNER JOIN event E " _
                    & "ON S.event_id = E.event_id " _
                    & "INNER JOIN submittal_contact SC " _
                    & "ON S.submittal_id = SC.submittal_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "submittal_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Link rows filtered on their own project_id.
    ''' </summary>
    Private Function fnArchive_submittal_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM submittal_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "submittal_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Status history goes through submittal and its event, joined in the order written.
    ''' </summary>
    Private Function fnArchive_submittal_status_history(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT SH.* FROM submittal S " _
                    & "INNER JOIN submittal_status_history SH " _
                    & "ON S.submittal_id = SH.submittal_id " _
                    & "INNER JOIN event E " _
                    & "ON S.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "submittal_status_history", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Time and expense rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_time_expense(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM time_expense " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "time_expense", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Transaction rows, filtered on project_id.
    ''' </summary>
    Private Function fnArchive_transaction_table(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM transaction_table " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "transaction_table", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The last table in the chain. Items are filtered on their own project_id, not through
    ''' transaction_table.
    ''' </summary>
    Private Function fnArchive_transaction_items(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM transaction_items " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnArchiveData(ls_Query, "transaction_items", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Copies the rows pSQL selects in the live database into ls_TableName in the archive, page by
    ''' page. Before each page is inserted, archive rows whose key matches a page row are deleted,
    ''' so a key already present is replaced rather than duplicated. Live rows are not touched here;
    ''' the loops delete them after the whole chain succeeds. Returns False when a page insert fails
    ''' (later pages still run) or when an exception escapes the page handlers.
    ''' </summary>
    Private Function fnArchiveData(ByVal pSQL As String, ByVal ls_TableName As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean

        Try
            Dim lb_FirstTime As Boolean = True
            Dim lcb_Source, lcb_Archive As SqlCommandBuilder
            Dim lda_Source, lda_Archive As SqlDataAdapter
            Dim ldt_Source, ldt_Archive As DataTable
            Dim currentPage As Integer
            Dim recAnalyzed As Integer
            Dim pageSize As Integer
            Dim l_iRecordCount As Double = 0
            Dim cmd As SqlCommand
            Dim bIsError As Boolean = False

            Dim sProjectNumber As String = ""
            Dim l_dtArchivedData As DataTable = Nothing

            ' The caller assigns this function's return value to lb_ArchiveSuccessful. The
            ' return value is this flag, which the insert Catch clears when a page fails.
            lb_ArchiveSuccessful = True

            ' Runs strSQL on the live database for the progress label. gf_ExecuteQueryScalar
            ' returns "" on error and closes cnSource afterwards. The contact tables' progress
            ' text does not show this number.
            sProjectNumber = gf_ExecuteQueryScalar(strSQL, cnSource)
            Dim sKeyFieldName As String = ""

            l_dtArchivedData = Nothing
            ldt_Source = New DataTable
            ldt_Archive = New DataTable

            lda_Source = Nothing
            lcb_Source = Nothing
            lda_Archive = Nothing
            lcb_Archive = Nothing

            ' This adapter fills ldt_Archive with the rows of this project that are already
            ' archived. AddWithKey loads the primary key, which the key lookup below and the
            ' builder's DELETE both need.
            lda_Archive = New SqlDataAdapter(pSQL, cnArchive)
            lda_Archive.MissingSchemaAction = MissingSchemaAction.AddWithKey
            lda_Archive.Fill(ldt_Archive)

            'Get key column
            If ldt_Archive.PrimaryKey.Length > 0 Then
                ' Only the first key column is used, so for a composite key the match below
                ' compares that column alone. With no primary key the name stays "", Field("")
                ' throws, and the empty Catch skips the archive-side delete.
                sKeyFieldName = ldt_Archive.PrimaryKey(0).ColumnName
            End If

            'Setup data adapter
            lda_Source = New SqlDataAdapter("SELECT * FROM [" & ls_TableName & "] WHERE 1=2;", cnArchive)
            ' WHERE 1=2 returns no rows, so Fill loads only the archive table's columns. The
            ' builder derives its INSERT from this schema, so the page columns copied in later
            ' must carry the same names.
            lda_Source.Fill(ldt_Source)

            ' lcb_Source generates commands for lda_Source, the insert target, and lcb_Archive for
            ' lda_Archive, the archived rows of this project. Both write to the archive database.
            lcb_Source = New SqlCommandBuilder(lda_Source)
            lcb_Archive = New SqlCommandBuilder(lda_Archive)
            lb_FirstTime = False

            ' Example: "SELECT * FROM invoice WHERE project_id = 'x'" becomes "SELECT Count(*)FROM
            ' invoice WHERE project_id = 'x'". IndexOf is case-sensitive and takes the first
            ' match, so the first uppercase "FROM" in pSQL must be the one that opens the FROM
            ' clause.
            Dim sQueryToGetRecCount As String = pSQL.Substring(pSQL.IndexOf("FROM"))
            sQueryToGetRecCount = "SELECT Count(*)" & sQueryToGetRecCount
            ' Counted on the live database, where the pages also come from.
            Dim sqlComm As SqlCommand = New SqlCommand(sQueryToGetRecCount, cnSource)
            ' Always replaced by the branch below before it is used.
            Dim iPageSize As Integer = 1000
            ' With OverwriteChanges, the builder's UPDATE and DELETE match on the key alone. Every
            ' row sent through lda_Source is marked Added, so it issues only INSERTs.
            lcb_Source.ConflictOption = ConflictOption.OverwriteChanges
            AddHandler lda_Source.RowUpdated, AddressOf OnRowUpdated
            l_iRecordCount = 0

            ' cnSource was closed by the project-number lookup above. ExecuteScalar, unlike Fill,
            ' does not open a connection itself.
            If sqlComm.Connection.State = ConnectionState.Closed Then
                sqlComm.Connection.Open() : End If

            Try
                ' If the count fails and is not retried, the error is rethrown to the outer
                ' Catch and the table fails.
                l_iRecordCount = Convert.ToDouble(sqlComm.ExecuteScalar)
            Catch ex As Exception
                ' Only an error whose message is exactly "Query timeout expired", in any
                ' letter case, is retried, with a 500-second timeout. An exception from the
                ' retry, or any other error, leaves through the outer Catch.
                If ex.Message.ToUpper = "QUERY TIMEOUT EXPIRED" Then
                    sqlComm.CommandTimeout = 500
                    l_iRecordCount = Convert.ToDouble(sqlComm.ExecuteScalar)
                Else
                    Throw
                End If

                ' This runs only after a successful retry. It lists the project and sets the
                ' status to Failed but leaves lb_NoError unchanged, so the orchestrator
                ' can later overwrite the status with Done.
                sProjectNo = sProjectNo & gf_ExecuteQueryScalar(strSQL, cnSource) & ","
                SetStatus("", "ArchiveRestoreStatus", "Failed")
            End Try

            ' Pages hold at most 50000 rows, and up to that size the whole result is one page.
            ' With 0 rows the size is 0, the loop below does not run, and the function returns
            ' True without deleting or inserting anything.
            If l_iRecordCount > 50000 Then 'ARK have many details to archive restore hence changes page size

                iPageSize = 50000
            Else
                iPageSize = l_iRecordCount
            End If


            'Get record and page count
            currentPage = 0
            ' recAnalyzed advances twice per pass, by iPageSize - 1 in the body and by 1 at
            ' Next, so it steps by iPageSize while currentPage steps by 1. For 120000 rows,
            ' recAnalyzed is 0, 50000 and 100000 on the three passes, and the pages start at
            ' rows 0, 50000 and 100000. The progress text shows recAnalyzed + 1, the first
            ' row of the page.
            recAnalyzed = 0

            'Retrieve XX record for archiving at each loop
            For recAnalyzed = 0 To l_iRecordCount - 1

                ' Each call runs pSQL again on the live database and keeps at most iPageSize rows,
                ' starting at currentPage * iPageSize. Fill reads and discards the earlier rows.
                ' The 500000 limit applies only when GetAllRows is set, which it is not here. If
                ' both tries fail the result is Nothing, and the Copy below throws into the outer
                ' Catch.
                l_dtArchivedData = gf_GetDataTable(cnSource, pSQL, currentPage, iPageSize, 500000)

                ' Contact tables belong to no single project, so their text shows only the table
                ' and the row position.
                If ls_TableName = "contact" Or ls_TableName = "address" Or ls_TableName = "communications" Then
                    Me.SetStatus("", "ArchiveRestoreStatusMessage", "Archiving " & ls_TableName & vbCrLf & "Records ( " & recAnalyzed + 1 & " of " & l_iRecordCount & " )")
                Else
                    ' Example text: "Archiving project P100 (2 of 5)", a line break, then "
                    ' Records ( 1 of 120000 ) of invoice".
                    Me.SetStatus("", "ArchiveRestoreStatusMessage", "Archiving project " & sProjectNumber & " (" & pCurrentRecord & " of " & pTotalRecCount & ")" & vbCrLf & " Records ( " & recAnalyzed + 1 & " of " & l_iRecordCount & " ) of " & ls_TableName & "")
                End If


                ' Only rows loaded at the start, the project's rows already in the archive, are
                ' candidates for deletion. An archive with nothing to replace skips the whole
                ' step.
                If ldt_Archive.Rows.Count > 0 Then
                    Try
                        'Perform action only for table event
                        If ls_TableName.ToUpper() = "EVENT" Then
                            ' The nested From pairs every archive row with every page row, so the
                            ' work is their product: 300 archived rows against a 50000-row page
                            ' make 15,000,000 comparisons.
                            Dim l_drDetails As List(Of DataRow) = (From dr1 In ldt_Archive
                                                From dr2 In l_dtArchivedData
                                               Where dr1.Field(Of Short)(sKeyFieldName) = dr2.Field(Of Short)(sKeyFieldName) Select dr1).ToList()

                            l_drDetails.ForEach(Sub(dr) dr.Delete())
                        Else
                            ' Same pairing with GUID keys, used for every table except event.
                            Dim l_drDetails As List(Of DataRow) = (From dr1 In ldt_Archive
                                            From dr2 In l_dtArchivedData
                                                Where dr1.Field(Of Guid)(sKeyFieldName) = dr2.Field(Of Guid)(sKeyFieldName) Select dr1).ToList()

                            l_drDetails.ForEach(Sub(dr) dr.Delete())
                        End If

                        ' Sends the DELETE commands that lcb_Archive generated, one for each row
                        ' marked deleted.
                        lda_Archive.Update(ldt_Archive)
                        ' AcceptChanges removes the deleted rows from ldt_Archive, so later pages
                        ' compare only against rows not yet removed. Any failure in this block is
                        ' swallowed, and the insert below runs anyway.
                        ldt_Archive.AcceptChanges()
                    Catch

                    End Try
                End If

                ' The copy replaces the schema-only table. lda_Source keeps the INSERT command it
                ' built from that schema.
                ldt_Source = l_dtArchivedData.Copy

                '###Set each row as added row So that the record is inserted irrespective of the row exists or not###
                Dim l_drPageRows As List(Of DataRow) = (From _dr In ldt_Source Select _dr).ToList()

                ' SetAdded works only on Unchanged rows. Filled and copied rows are Unchanged, so
                ' every page row becomes an INSERT.
                l_drPageRows.ForEach(Sub(r) r.SetAdded())
                '###Set each row as added row So that the record is inserted irrespective of the row exists or not###

                Try
                    ' Without a transaction, rows inserted before a failing row stay in the
                    ' archive. The first error stops the rest of the page.
                    lda_Source.Update(ldt_Source)
                    ldt_Source.AcceptChanges()
                    ' Empties the table before the next page replaces it.
                    ldt_Source.Clear()
                Catch ex As Exception
                    ' A failed page clears lb_NoError and lb_DeleteContact for the rest
                    ' of the run, so contacts are later removed only where no project refers
                    ' to them. The loop continues with the next page.
                    lb_ArchiveSuccessful = False
                    lb_DeleteContact = False
                    lb_NoError = False
                    ' The number is looked up again through strSQL, which closes cnSource. A later
                    ' SetStatus or ExecuteScalar reopens it.
                    sProjectNo = sProjectNo & gf_ExecuteQueryScalar(strSQL, cnSource) & ","
                    SetStatus("", "ArchiveRestoreStatus", "Failed")
                    ' RejectChanges removes rows still in the Added state from the table.
                    ldt_Source.RejectChanges() 'reset the record so that we can save it with any further error


                End Try

                currentPage = currentPage + 1
                recAnalyzed = recAnalyzed + iPageSize - 1

            Next

            ' This is also reached when pages failed to insert; the insert Catch has then
            ' cleared lb_ArchiveSuccessful, which is returned.
            Return lb_ArchiveSuccessful

        Catch ex As Exception
            ' Reached when counting, the schema fill, a page read or another unhandled step
            ' throws. The caller overwrites lb_ArchiveSuccessful with the False returned here,
            ' which ends the chain for this project.
            sProjectNo = sProjectNo & gf_ExecuteQueryScalar(strSQL, cnSource) & ","
            Me.SetStatus("", "ArchiveRestoreStatus", "Failed")
            lb_DeleteContact = False
            lb_NoError = False
            Return False


        Finally

        End Try

    End Function
    ''' <summary>
    ''' Deletes one project's rows from the live database, after a successful archive or a failed
    ''' restore. gf_ExecuteQuery swallows statement errors, so every DELETE runs even if an earlier
    ''' one failed. The order matters because joined deletes find their rows only while the joined
    ''' parent rows still exist.
    ''' </summary>
    Private Sub fn_DeleteRecordAfterArchiveFromDB(ByVal pProjectLstIDs As String)
        Dim strDeleteRecord As String = ""
        Dim sProjectLstIDs As String = String.Join("','", pProjectLstIDs)

        ' email_attachment and email go first, since they find their rows through document, which
        ' is deleted further down.
        strDeleteRecord = "DELETE EA FROM email_attachment EA INNER JOIN document D ON EA.document_id =  D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE E FROM email E INNER JOIN document D ON E.document_id = D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' document_contact is found through document, so it must also go before document.
        strDeleteRecord = "DELETE DC FROM document D INNER JOIN document_contact DC ON D.document_id = DC.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE FROM document_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM document WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' drawing_contact, drawing_document and drawing itself are found through drawing_project.
        ' Deleting drawing_project first would leave these joins empty, so it goes last in the
        ' group.
        strDeleteRecord = "DELETE DC FROM drawing D INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE DD FROM drawing D INNER JOIN drawing_document DD ON D.drawing_id = DD.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE D FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE FROM drawing_project  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' rfi_contact joins rfi and event, so it and rfi are deleted while event still holds the
        ' project's rows.
        strDeleteRecord = "DELETE RC FROM rfi R INNER JOIN event E ON R.event_id = E.event_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM rfi_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE R FROM rfi R INNER JOIN event E ON R.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' submittal_contact, submittal_status_history and submittal also depend on event, so they
        ' all precede the event delete.
        strDeleteRecord = "DELETE SC FROM submittal S INNER JOIN event E ON S.event_id = E.event_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM submittal_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE SH FROM submittal S INNER JOIN submittal_status_history SH ON S.submittal_id = SH.submittal_id INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE S FROM submittal S INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' Attendees, event documents and recurrences are all found through event.project_id.
        strDeleteRecord = "DELETE EA FROM event_attendee EA INNER JOIN event E ON EA.event_id = E.event_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE ED FROM event_document ED INNER JOIN event E ON ED.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' A recurrence is deleted when any event of the listed projects refers to it.
        strDeleteRecord = "DELETE ER FROM event_recurrence ER INNER JOIN event E ON ER.event_recurrence_id  = E.event_recurrence_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' event goes only after every table found through it.
        strDeleteRecord = "DELETE  FROM event WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM invoice WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM invoice_options WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM invoice_lineitems WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' note_document and note_contact join note on clc_project_id, so note is deleted after
        ' both.
        strDeleteRecord = "DELETE ND FROM note N INNER JOIN note_document ND ON N.note_id = ND.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM note_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE NC FROM note N INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM note WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' The tables after this one are filtered on their own project_id or joined through phases
        ' and tasks, never through project. Deleting project here therefore does not hide any of
        ' them.
        strDeleteRecord = "DELETE  FROM project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_address WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_award WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_bill WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_contact WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_custom_field WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_function_codes WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_job_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_member WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_misc WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' Task contacts, types and users, plus phase job codes, are deleted before project_task
        ' and project_phase, through which they are found.
        strDeleteRecord = "DELETE PTC FROM project_task_contact PTC INNER JOIN project_task PT ON PTC.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PTT FROM project_task_type PTT INNER JOIN project_phase PP ON PTT.project_phase_id = PP.project_phase_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PTU FROM project_task_user PTU INNER JOIN project_task PT ON PTU.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_task WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PPJC FROM project_phase_job_code PPJC INNER JOIN project_phase PP ON PPJC.project_phase_id = PP.project_phase_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_phase WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_profile_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_publication WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        ' These last tables are filtered directly, so their position does not matter.
        strDeleteRecord = "DELETE  FROM time_expense WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM transaction_table WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM transaction_items WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

    End Sub
    ''' <summary>
    ''' The same deletes for several projects at once, used by the end-of-run cleanup. String.Join
    ''' turns {a, b} into a','b, and the query wraps it as ('a','b').
    ''' </summary>
    Private Sub fn_DeleteRecordAfterArchiveFromDB(ByVal pProjectLstIDs() As String)
        Dim strDeleteRecord As String = ""
        Dim sProjectLstIDs As String = String.Join("','", pProjectLstIDs)

        strDeleteRecord = "DELETE EA FROM email_attachment EA INNER JOIN document D ON EA.document_id =  D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE E FROM email E INNER JOIN document D ON E.document_id = D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE DC FROM document D INNER JOIN document_contact DC ON D.document_id = DC.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE FROM document_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM document WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE DC FROM drawing D INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE DD FROM drawing D INNER JOIN drawing_document DD ON D.drawing_id = DD.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE D FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE FROM drawing_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE RC FROM rfi R INNER JOIN event E ON R.event_id = E.event_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM rfi_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE R FROM rfi R INNER JOIN event E ON R.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE SC FROM submittal S INNER JOIN event E ON S.event_id = E.event_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM submittal_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE SH FROM submittal S INNER JOIN submittal_status_history SH ON S.submittal_id = SH.submittal_id INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE S FROM submittal S INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE EA FROM event_attendee EA INNER JOIN event E ON EA.event_id = E.event_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE ED FROM event_document ED INNER JOIN event E ON ED.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE ER FROM event_recurrence ER INNER JOIN event E ON ER.event_recurrence_id  = E.event_recurrence_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM event WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM invoice WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM invoice_options WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM invoice_lineitems WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE NC FROM note N INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE ND FROM note N INNER JOIN note_document ND ON N.note_id = ND.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM note_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM note WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_address WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_award WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_bill WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_contact WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_custom_field WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_function_codes WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_job_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_member WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_misc WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PTC FROM project_task_contact PTC INNER JOIN project_task PT ON PTC.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PTT FROM project_task_type PTT INNER JOIN project_phase PP ON PTT.project_phase_id = PP.project_phase_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PTU FROM project_task_user PTU INNER JOIN project_task PT ON PTU.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_task WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE PPJC FROM project_phase_job_code PPJC INNER JOIN project_phase PP ON PPJC.project_phase_id = PP.project_phase_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_phase WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_profile_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_publication WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM time_expense WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM transaction_table WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM transaction_items WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

    End Sub


    ''' <summary>
    ''' Deletes the listed contacts from the live database without checking whether any project
    ''' there still refers to them. Blanks are dropped as in the select queries.
    ''' </summary>
    Public Sub fp_DeleteContactAfterArchive(ByVal pContactLstIDs() As String)
        Dim strDeleteRecord As String = ""
        Dim sContactLstIDs As String = ""

        sContactLstIDs = String.Join("','", fnValidIDs(pContactLstIDs)).Replace("'',", "")

        strDeleteRecord = "DELETE  FROM contact WHERE contact_id IN ('" & sContactLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM address WHERE contact_id IN ('" & sContactLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM communications WHERE contact_id IN ('" & sContactLstIDs & "')"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

    End Sub
#End Region

    ''' <summary>
    ''' Mirror of ArchiveByClient with the databases swapped. Project ids, numbers and names are
    ''' read from the archive, duplicates are checked in the live database, success deletes from the
    ''' archive, and failure removes the partial copy from the live database.
    ''' </summary>
    Public Function RestoreByClient(ByVal pLstIDs() As String, ByVal bOverWrite As Boolean) As String

        pLstIDs = fnValidIDs(pLstIDs)

        fnCloseConnections()
        cnSource = New SqlConnection(ConnectionString)
        strConnArchive = cnSource.ConnectionString.Replace(cnSource.Database, cnSource.Database & "ARK")

        Try
            cnSource.Open()
        Catch ex As Exception

        End Try
        cnArchive = New SqlConnection(strConnArchive)

        Dim lProjectIDArray() As String = New String() {""}
        Dim dtProjects As DataTable = Nothing
        Dim iListIndex As Integer
        Dim bContactAssociatedToArchiveProject As Boolean = False
        Dim sProjectArchived As String = ""
        Dim sDuplicateCount As String
        Dim sProjectSQL As String

        'Setup SQL command to retrieve associated projects
        strSQL = "SELECT project_id FROM project WHERE contact_id IN ('" & String.Join("','", pLstIDs).Replace("'',", "") & "')"
        ' The project list comes from the archive. Fill opens and closes the closed cnArchive
        ' itself.
        dtProjects = gf_GetDataTable2(cnArchive, strSQL)

        If dtProjects IsNot Nothing AndAlso dtProjects.Rows.Count > 0 Then
            lProjectIDArray = (From dr In dtProjects
                               Select ProjectID = dr.Field(Of Guid)(0).ToString()).ToArray()

        End If

        SetStatus("", "ArchiveRestoreStartDateTime", Date.Now.ToString())
        For iListIndex = 0 To lProjectIDArray.Count - 1
            ' Reset for each project, so only the last project's result reaches the contact steps
            ' unless a duplicate forces them.
            lb_RestoreSuccessful = True
            If lProjectIDArray(iListIndex) = "" Then Continue For

            strSQL = "SELECT project_number FROM project WHERE project_id = '" & lProjectIDArray(iListIndex) & "'"
            sProjectSQL = "SELECT project_number, project_name FROM project WHERE project_id = '" & lProjectIDArray(iListIndex) & "'"
            ' Read from the archive. An id with no row makes Rows(0) throw, and nothing here
            ' catches it.
            dtProjects = gf_GetDataTable2(cnArchive, sProjectSQL)

            ' Checked against the live database with the same text-to-number rule as in
            ' ArchiveByClient. A live project with the same number, or with the same name when no
            ' number matches, keeps this one in the archive.
            sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_number) FROM project WHERE project_number = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_number").ToString) & "'", cnSource)
            If sDuplicateCount = 0 Then
                sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_name) FROM project WHERE project_name = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_name").ToString) & "'", cnSource)
            End If

            ' The duplicate stays archived. Listing it spares it from the final cleanup, which
            ' here deletes from the live database.
            If sDuplicateCount > 0 Then
                bContactAssociatedToArchiveProject = True
                lb_RestoreSuccessful = False
                sProjectArchived = sProjectArchived & lProjectIDArray(iListIndex) & ","
            Else
                ' The same table order as archiving, so parents reach the live database before
                ' tables whose live-side lookup joins them.
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_address(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_award(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_bill(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_custom_field(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_function_codes(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_job_code(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_member(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_misc(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_phase(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_phase_job_code(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_profile_code(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_publication(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task_type(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task_user(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_document_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_document_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_email(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_email_attachment(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event_attendee(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event_recurrence(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_invoice(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_invoice_options(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_invoice_lineitems(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note_document(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_rfi(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_rfi_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_rfi_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal_contact(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal_project(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal_status_history(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_time_expense(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_transaction_table(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_transaction_items(lProjectIDArray(iListIndex), iListIndex + 1, lProjectIDArray.Count)
                If lb_RestoreSuccessful Then
                    ' After full success the project is deleted from the archive and protected
                    ' from the cleanup.
                    fn_DeleteRecordAfterRestoreFromDB(lProjectIDArray(iListIndex))
                    sProjectArchived = sProjectArchived & lProjectIDArray(iListIndex) & ","
                Else
                    ' After a failure the rows already restored are deleted from the live
                    ' database, and the project stays archived.
                    fn_DeleteRecordAfterArchiveFromDB(lProjectIDArray(iListIndex))
                End If
            End If
        Next

        ' A skipped duplicate lets the contact steps run regardless of the last project's result.
        If bContactAssociatedToArchiveProject Then
            lb_RestoreSuccessful = True
        End If

        ' Contact rows are restored for the whole list, and each step runs only after the previous
        ' one succeeded.
        If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_contact(pLstIDs)
        If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_address(pLstIDs)
        If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_communication(pLstIDs)

        ' A failed contact step removes from the live database every project found for the
        ' listed contacts, except those restored in this run or already in the live database.
        If Not lb_RestoreSuccessful Then
            fn_DeleteRecordAfterArchiveFromDB(lProjectIDArray.Where(Function(id) Not sProjectArchived.Contains(id)).ToArray())
        End If

        ' While no table has failed, contacts are deleted from the archive only where no archived
        ' project refers to them. Otherwise the guarded delete runs on both sides.
        If lb_DeleteContact Then
            fp_DeleteContactAfterRestore(pLstIDs)
        Else
            fp_DeleteContactAfterRestoreOnError(pLstIDs)
        End If

        ' The end time is written only on the Done path.
        If lb_NoError Then
            SetStatus("", "ArchiveRestoreStatus", "Done")
            SetStatus("", "ArchiveRestoreEndDateTime", Date.Now.ToString())
        Else
            SetStatus("", "ArchiveRestoreStatus", "Failed")
            SetStatus("", "ArchiveRestoreStatusMessage", "Restore failed. Error occured in following project(s) " & sProjectNo & "")
        End If

        fnCloseConnections()
        If lb_NoError Then
            Return "Restore data successfull"
        Else
            Return "Error occured during restore"
        End If

    End Function
    ''' <summary>
    ''' Mirror of ArchiveByProject from the archive to the live database. No contact rows are moved.
    ''' </summary>
    Public Function RestoreByProject(ByVal pLstIDs() As String, ByVal bOverWrite As Boolean) As String

        ' Ids that are not GUIDs become blank; they are skipped but still count in the "(n of m)"
        ' totals.
        pLstIDs = fnValidIDs(pLstIDs)

        fnCloseConnections()
        cnSource = New SqlConnection(ConnectionString)
        strConnArchive = cnSource.ConnectionString.Replace(cnSource.Database, cnSource.Database & "ARK")

        Try
            cnSource.Open()
        Catch ex As Exception

        End Try

        cnArchive = New SqlConnection(strConnArchive)


        'If project exist then skip current operation
        Dim dtProjects As DataTable = Nothing
        Dim dr As DataRow
        Dim iListIndex As Integer
        Dim sProjectArchived As String = ""
        Dim sDuplicateCount As String
        Dim sProjectSQL As String

        SetStatus("", "ArchiveRestoreStartDateTime", Date.Now.ToString())

        For iListIndex = 0 To pLstIDs.Count - 1
            lb_RestoreSuccessful = True
            If pLstIDs(iListIndex) = "" Then Continue For
            strSQL = "SELECT project_number FROM project WHERE project_id = '" & pLstIDs(iListIndex) & "'"

            sProjectSQL = "SELECT project_number, project_name FROM project WHERE project_id = '" & pLstIDs(iListIndex) & "'"
            ' Read from the archive. An id with no archived project makes Rows(0) throw.
            dtProjects = gf_GetDataTable2(cnArchive, sProjectSQL)

            ' A live project with the same number, or the same name when no number matches, makes
            ' this one a duplicate.
            sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_number) FROM project WHERE project_number = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_number").ToString) & "'", cnSource)
            If sDuplicateCount = 0 Then
                sDuplicateCount = gf_ExecuteQueryScalar("SELECT Count(project_name) FROM project WHERE project_name = '" & GlobalProc.gf_CleanString(dtProjects.Rows(0)("project_name").ToString) & "'", cnSource)
            End If

            ' The duplicate stays archived. A duplicate as the last entry leaves the flag False,
            ' which triggers the final cleanup.
            If sDuplicateCount > 0 Then
                lb_RestoreSuccessful = False
                sProjectArchived = sProjectArchived & pLstIDs(iListIndex) & ","
            Else

                ' Each later table runs only while every earlier one succeeded.
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_address(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_award(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_bill(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_custom_field(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_function_codes(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_job_code(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_member(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_misc(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_phase(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_phase_job_code(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_profile_code(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_publication(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task_type(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_project_task_user(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_document(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_document_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_document_project(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing_document(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_drawing_project(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_email(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_email_attachment(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event_attendee(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event_document(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_event_recurrence(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_invoice(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_invoice_options(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_invoice_lineitems(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note_document(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_note_project(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_rfi(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_rfi_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_rfi_project(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal_contact(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal_project(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_submittal_status_history(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_time_expense(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_transaction_table(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then lb_RestoreSuccessful = fnRestore_transaction_items(pLstIDs(iListIndex), iListIndex + 1, pLstIDs.Count)
                If lb_RestoreSuccessful Then
                    ' Success removes the archive copy and records the id.
                    fn_DeleteRecordAfterRestoreFromDB(pLstIDs(iListIndex))
                    sProjectArchived = sProjectArchived & pLstIDs(iListIndex) & ","
                Else
                    ' Failure removes what was restored so far from the live database.
                    fn_DeleteRecordAfterArchiveFromDB(pLstIDs(iListIndex))
                End If
            End If
        Next

        ' Decided by the last entry only. When it failed, every listed id is removed from the
        ' live database, except those restored in this run or already there.
        If Not lb_RestoreSuccessful Then
            fn_DeleteRecordAfterArchiveFromDB(pLstIDs.Where(Function(id) Not sProjectArchived.Contains(id)).ToArray())
        End If

        If lb_NoError Then
            SetStatus("", "ArchiveRestoreStatus", "Done")
            SetStatus("", "ArchiveRestoreEndDateTime", Date.Now.ToString())
        Else
            SetStatus("", "ArchiveRestoreStatus", "Failed")
            SetStatus("", "ArchiveRestoreStatusMessage", "Restore failed. Error occured in following project(s) " & sProjectNo & "")
        End If


        fnCloseConnections()
        If lb_NoError Then
            Return "Restore data successfull"
        Else
            Return "Error occured during restore"
        End If

    End Function

#Region "Restore Functions"
    ''' <summary>
    ''' Same list handling as fnArchive_contact. pSQL is run on the live database to find rows to
    ''' replace and on the archive for the count and the pages.
    ''' </summary>
    Private Function fnRestore_contact(ByVal sContact_id() As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM contact " _
       & "WHERE contact_id IN ('" & String.Join("','", sContact_id).Replace("'',", "") & "')"

        Return fnRestoreData(ls_Query, "contact", 0, 0)

    End Function
    ''' <summary>
    ''' Address rows for the listed contacts, restored after contact succeeds.
    ''' </summary>
    Private Function fnRestore_address(ByVal sContact_id() As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM address " _
       & "WHERE contact_id IN ('" & String.Join("','", sContact_id).Replace("'',", "") & "')"

        Return fnRestoreData(ls_Query, "address", 0, 0)

    End Function
    ''' <summary>
    ''' Communications rows, the last contact step of a restore.
    ''' </summary>
    Private Function fnRestore_communication(ByVal sContact_id() As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM communications " _
       & "WHERE contact_id IN ('" & String.Join("','", sContact_id).Replace("'',", "") & "')"

        Return fnRestoreData(ls_Query, "communications", 0, 0)

    End Function
    Private Function fnRestore_contact(ByVal sContact_id As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM contact " _
       & "WHERE contact_id = '" & sContact_id & "'"

        Return fnRestoreData(ls_Query, "contact", 0, 0)

    End Function
    Private Function fnRestore_address(ByVal sContact_id As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM address " _
       & "WHERE contact_id = '" & sContact_id & "'"

        Return fnRestoreData(ls_Query, "address", 0, 0)

    End Function
    Private Function fnRestore_communication(ByVal sContact_id As String) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM communications " _
       & "WHERE contact_id = '" & sContact_id & "'"

        Return fnRestoreData(ls_Query, "communications", 0, 0)

    End Function
    ''' <summary>
    ''' Documents are restored by clc_project_id, read from the archive.
    ''' </summary>
    Private Function fnRestore_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM document " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' This join is read in both databases: in the archive for the pages and count, in the live
    ''' database for rows to replace.
    ''' </summary>
    Private Function fnRestore_document_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DC.* FROM document D " _
                    & "INNER JOIN document_contact DC " _
                    & "ON D.document_id = DC.document_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "document_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Only link rows are restored here. Documents come from fnRestore_document.
    ''' </summary>
    Private Function fnRestore_document_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM document_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "document_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Drawings are found through drawing_project. The live-side lookup sees only links already
    ''' present in the live database, because drawing_project is restored later in the chain.
    ''' </summary>
    Private Function fnRestore_drawing(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT D.* FROM drawing D " _
                    & "INNER JOIN drawing_project DP " _
                    & "ON D.drawing_id = DP.drawing_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "drawing", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The three-table join is evaluated in both databases, like its archive counterpart.
    ''' </summary>
    Private Function fnRestore_drawing_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DC.* FROM drawing D " _
                    & "INNER JOIN drawing_contact DC " _
                    & "ON D.drawing_id = DC.drawing_id " _
                    & "INNER JOIN drawing_project DP " _
                    & "ON D.drawing_id = DP.drawing_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "drawing_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The drawing_document columns are reached through drawing and drawing_project.
    ''' </summary>
    Private Function fnRestore_drawing_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DD.* FROM drawing D " _
                    & "INNER JOIN drawing_document DD " _
                    & "ON D.drawing_id = DD.drawing_id " _
                    & "INNER JOIN drawing_project DP " _
                    & "ON D.drawing_id = DP.drawing_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "drawing_document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Restored last of the drawing group.
    ''' </summary>
    Private Function fnRestore_drawing_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM drawing_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "drawing_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Emails are found through their document's clc_project_id. Documents are restored earlier in
    ''' the chain.
    ''' </summary>
    Private Function fnRestore_email(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT E.* FROM email E " _
                    & "INNER JOIN document D " _
                    & "ON E.document_id = D.document_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "email", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Attachments are found through document directly, not through email.
    ''' </summary>
    Private Function fnRestore_email_attachment(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT EA.* FROM email_attachment EA " _
                    & "INNER JOIN document D " _
                    & "ON EA.document_id =  D.document_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "email_attachment", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The event key is compared as Short in fnRestoreData, as in fnArchiveData.
    ''' </summary>
    Private Function fnRestore_event(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM event " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "event", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Attendees are found through event.project_id. Events are restored earlier.
    ''' </summary>
    Private Function fnRestore_event_attendee(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT EA.* FROM event_attendee EA " _
                    & "INNER JOIN event E " _
                    & "ON EA.event_id = E.event_id " _
                    & " WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "event_attendee", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Event documents are found the same way.
    ''' </summary>
    Private Function fnRestore_event_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT ED.* FROM event_document ED " _
                    & "INNER JOIN event E " _
                    & "ON ED.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "event_document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The count query drops DISTINCT, so it counts event rows. A shared recurrence still comes
    ''' back as one page row.
    ''' </summary>
    Private Function fnRestore_event_recurrence(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT DISTINCT ER.* FROM event_recurrence ER " _
                    & "INNER JOIN event E " _
                    & "ON ER.event_recurrence_id  = E.event_recurrence_id " _
                    & " WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "event_recurrence", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered directly on project_id.
    ''' </summary>
    Private Function fnRestore_invoice(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM invoice " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "invoice", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on its own project_id.
    ''' </summary>
    Private Function fnRestore_invoice_options(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM invoice_options " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "invoice_options", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on its own project_id, not through invoice.
    ''' </summary>
    Private Function fnRestore_invoice_lineitems(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM invoice_lineitems " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "invoice_lineitems", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Notes are found through clc_project_id.
    ''' </summary>
    Private Function fnRestore_note(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM note " _
       & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "note", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through note in both databases.
    ''' </summary>
    Private Function fnRestore_note_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT NC.* FROM note N " _
                    & "INNER JOIN note_contact NC " _
                    & "ON N.note_id = NC.note_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "note_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through note in both databases.
    ''' </summary>
    Private Function fnRestore_note_document(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT ND.* FROM note N " _
                    & "INNER JOIN note_document ND " _
                    & "ON N.note_id = ND.note_id " _
                    & "WHERE clc_project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "note_document", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Link rows filtered on project_id.
    ''' </summary>
    Private Function fnRestore_note_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM note_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "note_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' First in the chain. If it fails, nothing else of this project is restored.
    ''' </summary>
    Private Function fnRestore_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_address(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_address " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_address", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_award(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_award " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_award", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_bill(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_bill " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_bill", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_contact " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_custom_field(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_custom_field " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_custom_field", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_function_codes(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_function_codes " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_function_codes", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_job_code(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_job_code " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_job_code", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_member(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_member " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_member", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_misc(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_misc " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_misc", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Restored before the tables that join project_phase.
    ''' </summary>
    Private Function fnRestore_project_phase(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_phase " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_phase", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through project_phase, which is restored just before.
    ''' </summary>
    Private Function fnRestore_project_phase_job_code(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PPJC.* FROM project_phase_job_code PPJC " _
                    & "INNER JOIN project_phase PP " _
                    & "ON PPJC.project_phase_id = PP.project_phase_id " _
                    & " WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_phase_job_code", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_profile_code(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_profile_code " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_profile_code", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_project_publication(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_publication " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_publication", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Restored before task contacts and task users, which join it.
    ''' </summary>
    Private Function fnRestore_project_task(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM project_task " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_task", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Pairs task_id with project_task_id.
    ''' </summary>
    Private Function fnRestore_project_task_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PTC.* FROM project_task_contact PTC " _
                    & "INNER JOIN project_task PT " _
                    & "ON PTC.task_id = PT.project_task_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_task_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through project_phase, not project_task.
    ''' </summary>
    Private Function fnRestore_project_task_type(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PTT.* FROM project_task_type PTT " _
                    & "INNER JOIN project_phase PP " _
                    & "ON PTT.project_phase_id = PP.project_phase_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_task_type", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Pairs task_id with project_task_id.
    ''' </summary>
    Private Function fnRestore_project_task_user(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT PTU.* FROM project_task_user PTU " _
                    & "INNER JOIN project_task PT " _
                    & "ON PTU.task_id = PT.project_task_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "project_task_user", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through event, which is restored earlier.
    ''' </summary>
    Private Function fnRestore_rfi(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT R.* FROM rfi R " _
                    & "INNER JOIN event E " _
                    & "ON R.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "rfi", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Needs both rfi and event to reach the project.
    ''' </summary>
    Private Function fnRestore_rfi_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT RC.* FROM rfi R " _
                    & "INNER JOIN event E " _
                    & "ON R.event_id = E.event_id " _
                    & "INNER JOIN rfi_contact RC " _
                    & "ON R.rfi_id = RC.rfi_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "rfi_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on its own project_id.
    ''' </summary>
    Private Function fnRestore_rfi_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM rfi_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "rfi_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through event.
    ''' </summary>
    Private Function fnRestore_submittal(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT S.* FROM submittal S " _
                    & "INNER JOIN event E " _
                    & "ON S.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "submittal", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through submittal and event.
    ''' </summary>
    Private Function fnRestore_submittal_contact(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT SC.* FROM submittal S " _
                    & "INNER JOIN event E " _
                    & "ON S.event_id = E.event_id " _
                    & "INNER JOIN submittal_contact SC " _
                    & "ON S.submittal_id = SC.submittal_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "submittal_contact", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on its own project_id.
    ''' </summary>
    Private Function fnRestore_submittal_project(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM submittal_project " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "submittal_project", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Found through submittal and its event.
    ''' </summary>
    Private Function fnRestore_submittal_status_history(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT SH.* FROM submittal S " _
                    & "INNER JOIN submittal_status_history SH " _
                    & "ON S.submittal_id = SH.submittal_id " _
                    & "INNER JOIN event E " _
                    & "ON S.event_id = E.event_id " _
                    & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "submittal_status_history", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_time_expense(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM time_expense " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "time_expense", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Filtered on project_id.
    ''' </summary>
    Private Function fnRestore_transaction_table(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM transaction_table " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "transaction_table", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' The last step. Filtered on its own project_id.
    ''' </summary>
    Private Function fnRestore_transaction_items(ByVal sProject_id As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Dim ls_Query As String

        ls_Query = "SELECT * FROM transaction_items " _
       & "WHERE project_id = '" & sProject_id & "'"

        Return fnRestoreData(ls_Query, "transaction_items", pCurrentRecord, pTotalRecCount)

    End Function
    ''' <summary>
    ''' Mirror of fnArchiveData from the archive to the live database. The live rows of the
    ''' project are read with pSQL on cnSource, the insert target is the live table, and the
    ''' count and the pages come from the archive. Pages hold at most 5000 rows. The return rule
    ''' is the same: False when a page insert fails or an exception escapes the page loop.
    ''' </summary>
    Private Function fnRestoreData(ByVal pSQL As String, ByVal ls_TableName As String, ByVal pCurrentRecord As Integer, pTotalRecCount As Integer) As Boolean
        Try
            Dim lb_FirstTime As Boolean = True
            Dim lcb_Source, lcb_Archive As SqlCommandBuilder
            Dim lda_Source, lda_Archive As SqlDataAdapter
            Dim ldt_Source, ldt_Archive As DataTable
            Dim currentPage As Integer
            Dim recAnalyzed As Integer
            Dim pageSize As Integer
            Dim l_iRecordCount As Double = 0
            Dim cmd As SqlCommand
            Dim bIsError As Boolean = False

            Dim sProjectNumber As String = ""
            Dim l_dtArchivedData As DataTable = Nothing

            ' Overwritten by the caller with this function's return value.
            lb_RestoreSuccessful = True

            ' Read from the archive, where the project still exists. gf_ExecuteQueryScalar closes
            ' cnArchive afterwards.
            sProjectNumber = gf_ExecuteQueryScalar(strSQL, cnArchive)
            Dim sKeyFieldName As String = ""

            l_dtArchivedData = Nothing
            ldt_Archive = New DataTable
            ldt_Source = New DataTable

            lda_Archive = Nothing
            lcb_Archive = Nothing
            lda_Source = Nothing
            lcb_Source = Nothing

            ' This adapter reads the rows of this project that are already in the live database.
            ' AddWithKey loads the key for the lookup and for the DELETE.
            lda_Source = New SqlDataAdapter(pSQL, cnSource)
            lda_Source.MissingSchemaAction = MissingSchemaAction.AddWithKey
            lda_Source.Fill(ldt_Source)


            'Get key column
            If ldt_Source.PrimaryKey.Length > 0 Then
                ' Only the first key column of the live table is used for matching. Without a
                ' primary key the delete step below throws into its empty Catch.
                sKeyFieldName = ldt_Source.PrimaryKey(0).ColumnName
            End If

            'Setup data adapter
            lda_Archive = New SqlDataAdapter("SELECT * FROM [" & ls_TableName & "] WHERE 1=2;", cnSource)
            ' WHERE 1=2 loads only the schema of the live table. The builder on lda_Archive
            ' makes the INSERT that writes each page into the live database.
            lda_Archive.Fill(ldt_Archive)

            ' lcb_Archive generates the INSERT into the live table, and lcb_Source the DELETE for
            ' the project's existing live rows.
            lcb_Archive = New SqlCommandBuilder(lda_Archive)
            lcb_Source = New SqlCommandBuilder(lda_Source)
            lb_FirstTime = False

            Dim sQueryToGetRecCount As String = pSQL.Substring(pSQL.IndexOf("FROM"))
            sQueryToGetRecCount = "SELECT Count(*)" & sQueryToGetRecCount
            ' Counted on the archive, where the pages come from.
            Dim sqlComm As SqlCommand = New SqlCommand(sQueryToGetRecCount, cnArchive)
            ' Always replaced by the branch below before it is used.
            Dim iPageSize As Integer = 500
            ' Rows sent through lda_Archive are all marked Added, so only INSERTs are issued.
            lcb_Archive.ConflictOption = ConflictOption.OverwriteChanges
            AddHandler lda_Archive.RowUpdated, AddressOf OnRowUpdated
            l_iRecordCount = 0

            ' cnArchive was closed by the project-number lookup, and ExecuteScalar does not open
            ' it.
            If sqlComm.Connection.State = ConnectionState.Closed Then
                sqlComm.Connection.Open() : End If
            Try
                l_iRecordCount = Convert.ToDouble(sqlComm.ExecuteScalar)
            Catch ex As Exception
                ' Only an error whose message is exactly "Query timeout expired", in any
                ' letter case, is retried, with a 500-second timeout. Any other error is
                ' rethrown to the outer Catch, which fails the table.
                If ex.Message.ToUpper = "QUERY TIMEOUT EXPIRED" Then
                    sqlComm.CommandTimeout = 500
                    l_iRecordCount = Convert.ToDouble(sqlComm.ExecuteScalar)
                Else
                    Throw
                End If

                ' This runs only after a successful retry, and leaves lb_NoError unchanged.
                sProjectNo = sProjectNo & gf_ExecuteQueryScalar(strSQL, cnArchive) & ","
                SetStatus("", "ArchiveRestoreStatus", "Failed")
            End Try

            ' Example: 12000 rows give pages starting at rows 0, 5000 and 10000, with
            ' recAnalyzed at 0, 5000 and 10000 on the three passes.
            If l_iRecordCount > 5000 Then 'ARK have many details to archive restore hence changes page size

                iPageSize = 5000 'Reset page size to 5000
            Else
                ' Up to 5000 rows the whole result is one page. With 0 rows the loop does not run,
                ' and True is returned.
                iPageSize = l_iRecordCount
            End If

            'Get record and page count
            currentPage = 0
            recAnalyzed = 0

            'Retrieve XX record for archiving at each loop
            For recAnalyzed = 0 To l_iRecordCount - 1


                ' Pages come from the archive, starting at currentPage * iPageSize. The 5000 limit
                ' applies only to the GetAllRows path. A Nothing result makes the Copy below throw
                ' into the outer Catch.
                l_dtArchivedData = gf_GetDataTable(cnArchive, pSQL, currentPage, iPageSize, 5000)

                If ls_TableName = "contact" Or ls_TableName = "address" Or ls_TableName = "communications" Then
                    ' The contact tables show only the table name and the row position.
                    Me.SetStatus("", "ArchiveRestoreStatusMessage", "Restoring " & ls_TableName & vbCrLf & "Records ( " & recAnalyzed + 1 & " of " & l_iRecordCount & " )")
                Else
                    Me.SetStatus("", "ArchiveRestoreStatusMessage", "Restoring project " & sProjectNumber & " (" & pCurrentRecord & " of " & pTotalRecCount & ")" & vbCrLf & " Records ( " & recAnalyzed + 1 & " of " & l_iRecordCount & " ) of " & ls_TableName & "")
                End If

                ' Only live rows loaded at the start are candidates for deletion. Matching keys
                ' are deleted before the page is inserted.
                If ldt_Source.Rows.Count > 0 Then
                    Try
                        If ls_TableName.ToUpper() = "EVENT" Then
                            ' Event keys are compared as Short, the others as Guid. Every live row
                            ' is paired with every page row.
                            Dim l_drDetails As List(Of DataRow) = (From dr1 In ldt_Source
                                               From dr2 In l_dtArchivedData
                                               Where dr1.Field(Of Short)(sKeyFieldName) = dr2.Field(Of Short)(sKeyFieldName) Select dr1).ToList()

                            l_drDetails.ForEach(Sub(dr) dr.Delete())


                        Else
                            ' The GUID-key pairing, used for every table except event.
                            Dim l_drDetails As List(Of DataRow) = (From dr1 In ldt_Source
                                                       From dr2 In l_dtArchivedData
                                                       Where dr1.Field(Of Guid)(sKeyFieldName) = dr2.Field(Of Guid)(sKeyFieldName) Select dr1).ToList()

                            l_drDetails.ForEach(Sub(dr) dr.Delete())
                        End If

                        ' Sends the DELETEs to the live database. Any failure here is swallowed,
                        ' and the insert still runs.
                        lda_Source.Update(ldt_Source)
                        ' Drops the deleted rows so later pages do not match them again.
                        ldt_Source.AcceptChanges()
                    Catch

                    End Try
                End If

                ' Replaces the schema-only table with the page. The INSERT built from that schema
                ' stays with lda_Archive.
                ldt_Archive = l_dtArchivedData.Copy

                '###Set each row as added row So that the record is inserted irrespective of the row exists or not###
                Dim l_drPageRows As List(Of DataRow) = (From _dr In ldt_Archive Select _dr).ToList()

                ' Filled and copied rows are Unchanged, so SetAdded can turn each of them into an
                ' INSERT.
                l_drPageRows.ForEach(Sub(r) r.SetAdded())
                '###Set each row as added row So that the record is inserted irrespective of the row exists or not###

                Try
                    ' Rows inserted before a failing row stay in the live database.
                    lda_Archive.Update(ldt_Archive)
                    ldt_Archive.AcceptChanges()
                    ldt_Archive.Clear()
                Catch ex As Exception
                    ' Clears lb_NoError and lb_DeleteContact for the rest of the run. The
                    ' loop continues with the next page.
                    lb_RestoreSuccessful = False
                    lb_DeleteContact = False
                    lb_NoError = False
                    ' The number is read again from the archive for the failure list.
                    sProjectNo = sProjectNo & gf_ExecuteQueryScalar(strSQL, cnArchive) & ","
                    SetStatus("", "ArchiveRestoreStatus", "Failed")
                    ldt_Archive.RejectChanges() 'reset the record so that we can save it with any further error
                End Try

                currentPage = currentPage + 1
                ' Together with the Next, this advances recAnalyzed by a whole page.
                recAnalyzed = recAnalyzed + iPageSize - 1
            Next

            Return lb_RestoreSuccessful

        Catch ex As Exception
            ' Returning False here, as after a failed page insert, stops the remaining tables
            ' of this project.
            sProjectNo = sProjectNo & gf_ExecuteQueryScalar(strSQL, cnArchive) & ","
            SetStatus("", "ArchiveRestoreStatus", "Failed")
            lb_DeleteContact = False
            lb_NoError = False
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Deletes one project's rows from the archive, after a successful restore or a failed archive.
    ''' The same parent-last rule applies: every joined delete runs before the table it joins
    ''' through. Statement errors are swallowed by gf_ExecuteQuery.
    ''' </summary>
    Private Sub fn_DeleteRecordAfterRestoreFromDB(ByVal pProjectLstIDs As String)
        Dim strDeleteRecord As String = ""
        Dim sProjectLstIDs As String = String.Join("','", pProjectLstIDs)

        ' Email rows are found through document, so they go before the document delete.
        strDeleteRecord = "DELETE EA FROM email_attachment EA INNER JOIN document D ON EA.document_id =  D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE E FROM email E INNER JOIN document D ON E.document_id = D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE DC FROM document D INNER JOIN document_contact DC ON D.document_id = DC.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE FROM document_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM document WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' The drawing group is removed through drawing_project, which is deleted after the
        ' drawings.
        strDeleteRecord = "DELETE DC FROM drawing D INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE DD FROM drawing D INNER JOIN drawing_document DD ON D.drawing_id = DD.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE D FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE FROM drawing_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' Attendees and event documents go here, before the rfi and submittal groups. Every
        ' event-joined delete still precedes the event delete.
        strDeleteRecord = "DELETE EA FROM event_attendee EA INNER JOIN event E ON EA.event_id = E.event_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE ED FROM event_document ED INNER JOIN event E ON ED.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' RFI contacts and RFIs are found through event, which is still present at this point.
        strDeleteRecord = "DELETE RC FROM rfi R INNER JOIN event E ON R.event_id = E.event_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM rfi_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE R FROM rfi R INNER JOIN event E ON R.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' Submittal contacts, history and submittals all precede the event delete.
        strDeleteRecord = "DELETE SC FROM submittal S INNER JOIN event E ON S.event_id = E.event_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM submittal_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE SH FROM submittal S INNER JOIN submittal_status_history SH ON S.submittal_id = SH.submittal_id INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE S FROM submittal S INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' A recurrence is removed when any event of the project refers to it.
        strDeleteRecord = "DELETE ER FROM event_recurrence ER INNER JOIN event E ON ER.event_recurrence_id  = E.event_recurrence_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' event goes after every table found through it.
        strDeleteRecord = "DELETE  FROM event WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM invoice WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM invoice_options WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM invoice_lineitems WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' Note contacts and documents are found through note, so they go before it.
        strDeleteRecord = "DELETE NC FROM note N INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE ND FROM note N INNER JOIN note_document ND ON N.note_id = ND.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM note_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM note WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' The tables after this one are filtered on their own project_id or through phases and
        ' tasks.
        strDeleteRecord = "DELETE  FROM project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_address WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_award WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_bill WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_contact WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_custom_field WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_function_codes WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_job_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_member WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_misc WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' Task and phase children are deleted before project_task and project_phase.
        strDeleteRecord = "DELETE PTC FROM project_task_contact PTC INNER JOIN project_task PT ON PTC.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PTT FROM project_task_type PTT INNER JOIN project_phase PP ON PTT.project_phase_id = PP.project_phase_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PTU FROM project_task_user PTU INNER JOIN project_task PT ON PTU.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_task WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PPJC FROM project_phase_job_code PPJC INNER JOIN project_phase PP ON PPJC.project_phase_id = PP.project_phase_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_phase WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_profile_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_publication WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        ' Direct filters, so their position does not matter.
        strDeleteRecord = "DELETE  FROM time_expense WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM transaction_table WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM transaction_items WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

    End Sub
    ''' <summary>
    ''' The multi-project form, used by the end-of-run cleanup of the restore methods and by
    ''' ArchiveByClient's failed contact step.
    ''' </summary>
    Private Sub fn_DeleteRecordAfterRestoreFromDB(ByVal pProjectLstIDs() As String)
        Dim strDeleteRecord As String = ""
        Dim sProjectLstIDs As String = String.Join("','", pProjectLstIDs)

        strDeleteRecord = "DELETE EA FROM email_attachment EA INNER JOIN document D ON EA.document_id =  D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE E FROM email E INNER JOIN document D ON E.document_id = D.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE DC FROM document D INNER JOIN document_contact DC ON D.document_id = DC.document_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE FROM document_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM document WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE DC FROM drawing D INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE DD FROM drawing D INNER JOIN drawing_document DD ON D.drawing_id = DD.drawing_id INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE D FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE FROM drawing_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE RC FROM rfi R INNER JOIN event E ON R.event_id = E.event_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM rfi_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE R FROM rfi R INNER JOIN event E ON R.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE SC FROM submittal S INNER JOIN event E ON S.event_id = E.event_id INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM submittal_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE SH FROM submittal S INNER JOIN submittal_status_history SH ON S.submittal_id = SH.submittal_id INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE S FROM submittal S INNER JOIN event E ON S.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE EA FROM event_attendee EA INNER JOIN event E ON EA.event_id = E.event_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE ED FROM event_document ED INNER JOIN event E ON ED.event_id = E.event_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE ER FROM event_recurrence ER INNER JOIN event E ON ER.event_recurrence_id  = E.event_recurrence_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM event WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM invoice WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM invoice_options WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM invoice_lineitems WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE ND FROM note N INNER JOIN note_document ND ON N.note_id = ND.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM note_project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE NC FROM note N INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM note WHERE clc_project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_address WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_award WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_bill WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_contact WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM project_custom_field WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_function_codes WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_job_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_member WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_misc WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PTC FROM project_task_contact PTC INNER JOIN project_task PT ON PTC.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PTT FROM project_task_type PTT INNER JOIN project_phase PP ON PTT.project_phase_id = PP.project_phase_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PTU FROM project_task_user PTU INNER JOIN project_task PT ON PTU.task_id = PT.project_task_id WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_task WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE PPJC FROM project_phase_job_code PPJC INNER JOIN project_phase PP ON PPJC.project_phase_id = PP.project_phase_id  WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_phase WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_profile_code WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM project_publication WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM time_expense WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM transaction_table WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM transaction_items WHERE project_id IN ('" & sProjectLstIDs & "')"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

    End Sub
#End Region

    ''' <summary>
    ''' Deletes the listed contacts from the archive only where no archived project still refers to
    ''' them. The NOT IN subquery reads the project table of the same database.
    ''' </summary>
    Public Sub fp_DeleteContactAfterRestore(ByVal pContactLstIDs() As String)
        Dim strDeleteRecord As String = ""
        Dim sContactLstIDs As String = ""

        sContactLstIDs = String.Join("','", fnValidIDs(pContactLstIDs)).Replace("'',", "")

        ' NOT IN against a list containing NULL is never true, so ISNULL replaces NULL contact_id
        ' values with a fixed literal to keep the test working.
        strDeleteRecord = "DELETE  FROM contact WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM address WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM communications WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

    End Sub
    ''' <summary>
    ''' Runs each guarded delete on the live database and then on the archive, and each side checks
    ''' its own project table. Example: contact c1 whose project failed to archive keeps that
    ''' project live, so c1 stays in the live database but is removed from the archive, where no
    ''' project refers to it.
    ''' </summary>
    Public Sub fp_DeleteContactAfterArchiveOnError(ByVal pContactLstIDs() As String)
        Dim strDeleteRecord As String = ""
        Dim sContactLstIDs As String = ""

        sContactLstIDs = String.Join("','", fnValidIDs(pContactLstIDs)).Replace("'',", "")

        ' The same text runs on both connections, so the contact, address and communications
        ' filters match on both sides.
        strDeleteRecord = "DELETE  FROM contact WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM address WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

        strDeleteRecord = "DELETE  FROM communications WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")

    End Sub
    ''' <summary>
    ''' The restore counterpart: archive first, then the live database. A contact survives only on
    ''' the side where a project still refers to it.
    ''' </summary>
    Public Sub fp_DeleteContactAfterRestoreOnError(ByVal pContactLstIDs() As String)
        Dim strDeleteRecord As String = ""
        Dim sContactLstIDs As String = ""

        sContactLstIDs = String.Join("','", fnValidIDs(pContactLstIDs)).Replace("'',", "")

        strDeleteRecord = "DELETE  FROM contact WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM address WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

        strDeleteRecord = "DELETE  FROM communications WHERE contact_id IN ('" & sContactLstIDs & "') AND contact_id NOT IN (SELECT ISNULL(contact_id,'00000000-0000-0000-0000-000000000000') AS contact_id FROM project);"
        gf_ExecuteQuery(cnArchive, strDeleteRecord, "RESTORE")
        gf_ExecuteQuery(cnSource, strDeleteRecord, "ARCHIVE")

    End Sub

    Private Sub OnRowUpdated(ByVal sender As Object, ByVal args As SqlRowUpdatedEventArgs)

    End Sub

    ''' <summary>
    ''' Closes both connection fields, which returns them to the pool. The helpers reopen a
    ''' closed connection before using it.
    ''' </summary>
    Private Sub fnCloseConnections()
        If cnSource IsNot Nothing Then cnSource.Close()
        If cnArchive IsNot Nothing Then cnArchive.Close()
    End Sub

    ''' <summary>
    ''' Creates the archive database through AONewDB on the same server, using the SQL login from
    ''' ConnectionString, then empties some tables in it. Returns "True" or "False" as text.
    ''' </summary>
    Public Function CreateDB() As String
        Dim cs As SqlConnectionStringBuilder
        Dim lo_ArchiOffice As AONewDB
        Dim ls_ErrorMessage As String

        fnCloseConnections()
        cnSource = New SqlConnection(ConnectionString)
        ' Derived before Open, while the connection text still holds the password.
        strConnArchive = cnSource.ConnectionString.Replace(cnSource.Database, cnSource.Database & "ARK")

        Try
            cnSource.Open()
        Catch ex As Exception
        End Try

        lo_ArchiOffice = New AONewDB


        ' The server name comes from the connection's DataSource.
        lo_ArchiOffice.gs_ServerName = cnSource.DataSource
        ' User and password are read from ConnectionString itself, since the opened connection's
        ' string no longer carries the password.
        cs = New SqlConnectionStringBuilder(ConnectionString)
        lo_ArchiOffice.gs_UserName = cs.UserID
        lo_ArchiOffice.gs_Password = cs.Password

        ' The database name gets the same ARK suffix that the archive connection uses.
        lo_ArchiOffice.gs_DatabaseName = cnSource.Database & "ARK"
        lo_ArchiOffice.gb_IsAppModeAO = True

        ' GetParent of a path ending in a backslash returns that same folder, so the script path
        ' lies two levels above the application folder. For example, C:\sites\ao\web\ gives
        ' C:\sites\Admin\Database_SQLScripts\AO2015_CreateTables.sql. The path is written to
        ' AOERROR before the create runs.
        Me.SetStatus("", "AOERROR", Directory.GetParent(HostingEnvironment.ApplicationPhysicalPath).Parent.Parent.FullName & "\Admin\Database_SQLScripts\AO2015_CreateTables.sql")
        lo_ArchiOffice.gs_ScriptPath = Directory.GetParent(HostingEnvironment.ApplicationPhysicalPath).Parent.Parent.FullName & "\Admin\Database_SQLScripts\AO2015_CreateTables.sql"
        lo_ArchiOffice.gb_WindowsAuthentication = False
        ls_ErrorMessage = ""
        ' On False, ls_ErrorMessage, passed in empty, is written to AOERROR.
        If lo_ArchiOffice.gf_CreateDatabase(ls_ErrorMessage) Then


            ' A new connection to the created archive. gf_ExecuteQuery opens it on first use.
            cnArchive = New SqlConnection(strConnArchive)

            Dim strDeleteRecord As String = String.Empty

            ' Each DELETE empties one table of the new archive. Errors are swallowed, so a missing
            ' table does not stop the rest.
            strDeleteRecord = "DELETE FROM contact"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM contact_checkbox"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM contact_misc"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM address"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM communications"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM user_table"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM user_hr"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM user_security_privilege"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM user_security_report"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")

            strDeleteRecord = "DELETE FROM contact"
            gf_ExecuteQuery(cnArchive, strDeleteRecord, "ARCHIVE")
            fnCloseConnections()
            ' The return value is text, not a Boolean.
            Return "True"
        Else
            SetStatus("", "AOERROR", ls_ErrorMessage)
            fnCloseConnections()
            Return "False"
        End If
    End Function

    ''' <summary>
    ''' Upserts one row of AOSTable keyed by ParamName. The name is KeyName alone, or
    ''' AppName_KeyName when AppName is given. An empty value is stored as NULL.
    ''' </summary>
    Public Function SetStatus(ByVal AppName As String, ByVal KeyName As String, ByVal value As String) As String
        Dim sParamName As String
        Dim sSQL As String
        Dim iCount As Integer = 0

        If AppName = "" Then
            sParamName = KeyName
        Else
            sParamName = AppName & "_" & KeyName
        End If
        ' Single quotes are doubled because the name is embedded in SQL text.
        sParamName = Replace(sParamName, "'", "''")

        SetStatus = Nothing
        'Check if exists then update else insert

        sSQL = "SELECT Count(ParamName) FROM AOSTable WHERE ParamName = '" & sParamName & "';"
        ' With Resume Next, a failed count leaves iCount at 0. gf_ExecuteQueryScalar returns "" on
        ' a query error, the conversion to Integer then fails, and the INSERT branch runs.
        On Error Resume Next
        ' gf_ExecuteQueryScalar closes cnSource afterwards. gf_ExecuteQuery below reopens it.
        iCount = gf_ExecuteQueryScalar(sSQL, cnSource)
        If iCount > 0 Then

            If value <> "" Then

                sSQL = "UPDATE AOSTable SET ParamValue ='" & Replace(value, "'", "''") & "' WHERE ParamName = '" & sParamName & "'"
            Else
                ' An empty value clears an existing row to NULL instead of deleting it.
                sSQL = "UPDATE AOSTable SET ParamValue = NULL WHERE ParamName = '" & sParamName & "'"
            End If


        Else


            If value <> "" Then

                sSQL = "INSERT INTO AOSTable (ParamValue ,ParamName) VALUES ('" & Replace(value, "'", "''") & "','" & sParamName & "')"
            Else

                sSQL = "INSERT INTO AOSTable (ParamValue ,ParamName) VALUES ( NULL ,'" & sParamName & "')"
            End If

        End If

        ' Errors from this statement are swallowed, so a failed status write never interrupts
        ' archiving.
        gf_ExecuteQuery(cnSource, sSQL, "ARCHIVE")
    End Function
    ''' <summary>
    ''' Reads one AOSTable value, by default ArchiveRestoreStatusMessage. NULL or a missing row
    ''' comes back as "", or as pDefault when that is set. On a fresh instance the scalar helper
    ''' builds cnSource from ConnectionString.
    ''' </summary>
    Public Function GetStatus(Optional ByVal AppName As String = "", Optional ByVal KeyName As String = "ArchiveRestoreStatusMessage", Optional ByVal pDefault As String = "", Optional ByVal pType As String = "String") As String

        On Error Resume Next
        Dim ls_Query As String
        If AppName = "" Then
            ls_Query = "SELECT ParamValue FROM AOSTable WHERE ParamName = '" & Replace(KeyName, "'", "''") & "';"
        Else
            ls_Query = "SELECT ParamValue FROM AOSTable WHERE ParamName = '" & Replace(AppName, "'", "''") & "_" & Replace(KeyName, "'", "''") & "';"
        End If

        ' The variable is reused to hold the result text.
        ls_Query = gf_ExecuteQueryScalar(ls_Query, cnSource)

        ' pDefault replaces only an empty result.
        If ls_Query = "" And pDefault <> "" Then ls_Query = pDefault
        Return ls_Query.Trim

    End Function

    ''' <summary>
    ''' Returns the ArchiveRestoreStatus value, which the operations set to Done or Failed, or ""
    ''' when no row exists.
    ''' </summary>
    Public Function CheckStatus() As String
        On Error Resume Next
        Dim ls_Query As String

        ls_Query = "SELECT ParamValue FROM AOSTable WHERE ParamName = 'ArchiveRestoreStatus';"
        ls_Query = gf_ExecuteQueryScalar(ls_Query, cnSource)


        Return ls_Query.Trim

    End Function

    Private Function fnValidIDs(ByVal pLstIDs() As String) As String()
        'Keep only identifiers that are GUIDs so that they are safe inside SQL text
        If pLstIDs Is Nothing Then Return pLstIDs
        ' Discard target for TryParse. Only the Boolean result is used.
        Dim lGuid As Guid
        ' Keeps the array length: a GUID string passes unchanged and anything else becomes "".
        ' Example: {"abc", g1} gives {"", g1}.
        Return Array.ConvertAll(pLstIDs, Function(s) If(Guid.TryParse(s, lGuid), s, ""))
    End Function

    ''' <summary>
    ''' Fills one table with one retry after three seconds. Returns Nothing if both tries fail.
    ''' </summary>
    Private Function gf_GetDataTable2(ByRef pcnGlobal As SqlConnection, ByVal SQL As String) As DataTable

        Dim cmd As SqlDataAdapter = New SqlDataAdapter(SQL, pcnGlobal)
        Dim ds As DataSet = New DataSet

        Dim dt As DataTable = New DataTable

        ' Turning constraints off lets Fill load rows without unique or key checks failing.
        ds.EnforceConstraints = False

        Try
            Try
                cmd.Fill(ds, "AO")
            Catch ex As Exception
                ' One fixed three-second wait, then a single retry; a second failure goes to the
                ' outer Catch.
                System.Threading.Thread.Sleep(3000)
                cmd.Fill(ds, "AO")
            End Try


            ' The callers read this table after the Finally has disposed it.
            dt = ds.Tables("AO")
            gf_GetDataTable2 = dt
        Catch ex As Exception
            gf_GetDataTable2 = Nothing
        Finally
            dt.Dispose()
            ds.Dispose()
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs one non-query and returns the affected row count, or -1 for blank text or a failed
    ''' statement. It leaves the connection open.
    ''' </summary>
    Private Function gf_ExecuteQuery(ByVal pCN As SqlConnection, ByVal pString As String, Optional ByVal pConType As String = "ARCHIVE") As Integer

        '----- Action:	Execute SQL command
        '----- Purpose:	SQL database connection
        '-----			perform simple database action
        '----- Returns:	# Record affected
        '----- Created:	16-Mar-2006
        Dim l_icmd As SqlCommand

        gf_ExecuteQuery = -1

        ' Blank text is not sent and returns -1.
        If pString.Trim = "" Then Exit Function

        ' Open failures here are not caught and reach the caller. Only the command below runs
        ' under Resume Next.
        If Not pCN Is Nothing Then
            If pCN.State = ConnectionState.Closed Then
                pCN.Open()
            End If

        Else
            ' With no connection, any tag other than "ARCHIVE" rebuilds cnArchive from
            ' strConnArchive, and "ARCHIVE" rebuilds cnSource from ConnectionString.
            If pConType <> "ARCHIVE" Then
                cnArchive = New SqlConnection(strConnArchive)
                pCN = cnArchive
            Else
                cnSource = New SqlConnection(ConnectionString)
                pCN = cnSource
            End If

            pCN.Open()

        End If


        ' From here on, errors are skipped, so a failing statement leaves the return value at -1.
        On Error Resume Next
        l_icmd = New SqlCommand(pString, pCN)
        gf_ExecuteQuery = l_icmd.ExecuteNonQuery()

        l_icmd = Nothing

    End Function

    ''' <summary>
    ''' Reads one page, or with GetAllRows up to maxRecords rows (all rows when maxRecords is 0).
    ''' Each failed Fill is retried once after three seconds, and Nothing is returned if the retry
    ''' fails too.
    ''' </summary>
    Private Function gf_GetDataTable(ByRef pcnGlobal As SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Integer, ByVal pPageSize As Integer, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable

        Dim cmd As SqlDataAdapter = New SqlDataAdapter(SQL, pcnGlobal)
        Dim ds As DataSet = New DataSet
        Dim dt As DataTable = New DataTable
        ' Example: page 2 with size 50000 starts at row 100000.
        Dim pageStartIndex As Integer = pCurrentPage * pPageSize

        Try
            ' Constraints are off so rows load without key checks.
            ds.EnforceConstraints = False
            If GetAllRows = True Then
                If maxRecords > 0 Then
                    Try
                        cmd.Fill(ds, 0, maxRecords, "AO")
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(3000)
                        cmd.Fill(ds, 0, maxRecords, "AO")
                    End Try
                Else
                    Try
                        cmd.Fill(ds, "AO")
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(3000)
                        cmd.Fill(ds, "AO")
                    End Try
                End If

                dt = ds.Tables("AO")
                gf_GetDataTable = dt

            Else
                Try
                    ' Fill with a start and a count still runs the whole query and discards the
                    ' rows before the start.
                    cmd.Fill(ds, pageStartIndex, pPageSize, "AO")
                Catch ex As Exception
                    System.Threading.Thread.Sleep(3000)
                    cmd.Fill(ds, pageStartIndex, pPageSize, "AO")
                End Try

                dt = ds.Tables("AO")
                gf_GetDataTable = dt

            End If


        Catch ex As Exception
            ' Also reached when the table name lookup fails.
            gf_GetDataTable = Nothing
        Finally
            dt.Dispose()
            ds.Dispose()
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs a query and returns its first value as text: "" for blank text, NULL, no row or any
    ''' query error. It always closes the connection it used.
    ''' </summary>
    Private Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection) As String

        '----- Action:	Execute SQL command
        '----- Purpose:	SQL database connection
        '-----			perform simple database action
        '----- Returns:	first value of the result as text
        '----- Created:	16-Mar-2006
        Dim l_icmd As SqlCommand
        Dim Objvalue As Object

        ' Blank text returns at once, without touching the connection.
        If pString.Trim = String.Empty Then Return String.Empty

        ' An open failure here is not caught and reaches the caller.
        If Not pCN Is Nothing Then
            If pCN.State = ConnectionState.Closed Then
                pCN.Open()
            End If

        Else
            ' With no connection, the live database is used.
            cnSource = New SqlConnection(ConnectionString)
            pCN = cnSource

            pCN.Open()

        End If


        l_icmd = New SqlCommand(pString, pCN)
        Try
            Objvalue = l_icmd.ExecuteScalar()
            ' DBNull and no row both become "".
            If IsDBNull(Objvalue) Or Objvalue Is Nothing Then Objvalue = ""
            Return Objvalue.ToString
        Catch ex As Exception
            ' Callers that compare the result with 0 then get a conversion error instead.
            Return String.Empty
        Finally

            l_icmd = Nothing
            ' Closing here is why callers reopen cnSource or cnArchive before ExecuteScalar.
            pCN.Close()
        End Try

    End Function

End Class

''' <summary>
''' Builds SQL Server query text for each record module's list view, chosen by an enModule value.
''' For most modules GetMainSQL is called twice: once with pJoinClause False for a SELECT column
''' list that ends at FROM, and once with it True for the JOIN fragment. The base table name goes
''' between those two pieces. The column lists name tables and aliases that only the join fragment
''' introduces, so both fragments of one module must be used together. Document adds a third WHERE
''' fragment, while Contact and Events ignore both flags.
''' </summary>
Public Class GlobalSQL

    Public Enum enModule
        Contact = 0
        Project = 1
        TE = 2
        Invoice = 3
        Transaction = 4
        Document = 5
        Drawing = 6
        Note = 7
        RFI = 8
        Submittal = 9
        Task = 10
        Events = 11

    End Enum

    ''' <summary>
    ''' pWhereClause is read only by the Document case; every other case looks at pJoinClause alone,
    ''' or at neither flag.
    ''' </summary>
    Public Shared Function GetMainSQL(ByVal _module As enModule, Optional ByVal pJoinClause As Boolean = False, Optional ByVal pWhereClause As Boolean = False) As String

        Dim sSQL As String
        Select Case _module
            Case enModule.Contact
                ' Contact returns this same text whatever the flags are. primary_com is a
                ' correlated subquery over the contact's tab-1 address and its communication with
                ' sort_order 1. A non-blank extension is appended after ' x ', so description
                ' 'Main' with extension '12' gives 'Main x 12'. A blank extension adds nothing,
                ' because ISNULL turns the NULL CASE result into ''.
                sSQL = "SELECT DISTINCT contact.contact_id, contact.clc_flag_active, contact.clc_contact_name_display as contact_name,contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, contact.clc_flag_billing, (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') "
                sSQL &= "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1  INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id  WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com  FROM "


            Case enModule.Invoice
                If Not pJoinClause Then
                    ' invoice_amount and flag_draft come back as 0 when NULL. The project columns
                    ' depend on the left join in the other branch, so invoices without a project
                    ' still appear, with NULL project fields.
                    sSQL = "select distinct invoice_id,flag_fully_paid,invoice.invoice_date,project.clc_project_leader_name as clc_leader_name,invoice.invoice_number,invoice.invoice_method, project.project_number,project.project_name,project.clc_contact_name as contact_name,isnull(invoice_amount,0) as AMT,invoice.created_by_id, ISNULL(flag_draft, 0) AS flag_draft from "
                Else

                    sSQL = " left outer join project on project.project_id = invoice.project_id"
                End If


            Case enModule.Project
                If Not pJoinClause Then
                    ' The C and U aliases used here are declared only by the join fragment below.
                    ' Left joins there keep projects that have no contact or no leader, with NULL
                    ' display names.
                    sSQL = "SELECT Project.project_id, Project.project_number,Project.project_name,Project.clc_project_type_name,Project.status,Project.project_type_display, C.clc_contact_name_display AS clc_contact_name, U.clc_user_name AS clc_project_leader_name FROM "
                Else
                    sSQL = "LEFT JOIN contact C ON project.contact_id = C.contact_id LEFT JOIN user_table U ON project.project_leader_id = U.user_id"
                End If

            Case enModule.Transaction
                If Not pJoinClause Then
                    ' notes comes from transaction_items, so a transaction yields one row per
                    ' item. DISTINCT removes only rows that match in every listed column. A
                    ' transaction with no items still gives one row, with NULL notes.
                    sSQL = "  select distinct transaction_table.trans_id,transaction_table.trans_no,transaction_date,transaction_table.clc_contact_name,transaction_items.notes,clc_transaction_type,transaction_table.amount from "
                Else
                    sSQL = " left outer join transaction_items on transaction_table.trans_id=transaction_items.trans_id left outer join project on project.project_id=transaction_items.project_id"
                End If

            Case enModule.TE
                If Not pJoinClause Then
                    ' Rows with slip_type_id 2 are expenses. For them, job_code_name takes
                    ' clc_slip_code and slip_type_id is returned as the text 'Expense'; all other
                    ' rows return 'Time'. The task name gets a 'task/' prefix when a task exists,
                    ' so task 'A' with description 'B' gives 'A/B', and with no task just 'B'.
                    sSQL = "SELECT time_expense.time_expense_id, time_expense.slip_date, Project.project_number as clc_project_number, Project.project_name as clc_project_name, project_phase.phase_name as clc_display_phasename, CASE WHEN time_expense.slip_type_id = 2 THEN time_expense.clc_slip_code ELSE project_job_code.job_code_name END as job_code_name, "
                    ' A missing completion_image falls back to the incomplete icon path.
                    ' postbackURL appends time_expense_id, converted to varchar, to the relative
                    ' page address, giving each row its own link.
                    sSQL = sSQL & "CASE when project_task.task  is null then '' else project_task.task +'/' end +isnull(time_expense.description,'') as clc_display_taskname, CASE WHEN time_expense.slip_type_id = 2 THEN 'Expense' ELSE 'Time' END As slip_type_id, " &
                                  " time_expense.project_id,time_expense.phase_id,time_expense.job_code_id,time_expense.task_id,time_expense.user_id, time_expense.hours, time_expense.bill_rate, time_expense.total, user_table.clc_user_name As UserName, isnull(time_expense.completion_image, '../AO_Images/slip_incomplete_sm.png') As clc_completion_image," &
                                  " '../TimeExpense/TimeAndExpense.aspx?id=' +  convert(varchar(40), time_expense_id) As postbackURL,user_table.initials FROM "
                Else
                    sSQL = " Left JOIN user_table  ON time_expense.user_id = user_table.user_id" &
                                  " Left JOIN project_job_code  ON time_expense.job_code_id = project_job_code.project_job_code_id " &
                                  " left join Project on Project.project_id=time_expense.project_id" &
                                  " left join project_phase on project_phase.project_phase_id=time_expense.phase_id" &
                                  " left join project_task on project_task.project_task_id=time_expense.task_id "


                End If

            Case enModule.Document
                ' The branches are tested in order, so pJoinClause True yields the join even when
                ' pWhereClause is also True. The WHERE text comes back only with pJoinClause False
                ' and pWhereClause True.
                If Not pJoinClause And Not pWhereClause Then
                    ' contact_name counts the document_contact rows. More than one gives
                    ' '[Multiple]' and exactly one gives that contact's name. With none, the inner
                    ' select matches no contact, so the value is NULL.
                    sSQL = "SELECT  document.document_id,ISNULL(file_unc_path,'')as file_unc_path, " &
                    "isNull(document.clc_file_type_icon,'../AO_Images/Close.gif') as clc_file_type_icon , ISNULL(document.title,'') as 'Title', ISNULL(document.description,'') as 'Description'," &
                    "ISNULL(project.project_number,'')as project_number,ISNULL(project.project_name,'')as project_name, " &
                    "ISNULL(document.clc_file_type,'')as clc_file_type,convert(varchar(30),document.document_date)as document_date, ISNULL(user_table.clc_user_name,'') as clc_user_name, " &
                    "(Select case  when count(dc.document_id) >1 then '[Multiple]' else (select isnull(c.contact_name,'') from contact c where  " &
                    "c.contact_id =max(convert(varchar(40), dc.contact_id))) end from document d1 left join document_contact dc  on d1.document_id=dc.document_id " &
                    "where d1.document_id= document.document_id group by dc.document_id)as contact_name  from "
                ElseIf pJoinClause Then
                    ' user_table is inner joined, so a document whose created_by_id has no user
                    ' row drops out of the list. The project links are left joins and never remove
                    ' documents.
                    sSQL = " Left JOIN document_project  on document.document_id=document_project.document_id " &
                                    "Left Outer Join project on project.project_id=document_project.project_id " &
                                    "INNER JOIN user_table ON document.created_by_id = user_table.user_id "
                Else
                    ' Keeps active documents that are not folders. is_folder counts as "not a
                    ' folder" when it is NULL, 0 or '', and a clc_file_type of 'Folder' excludes
                    ' the row as well.
                    sSQL = "WHERE document.document_status = 'active' and (document.is_folder is null or document.is_folder=0 OR document.is_folder='')" &
                    " AND isnull(document.clc_file_type,'')<>'Folder'"
                End If

            Case enModule.Drawing
                If Not pJoinClause Then
                    ' Style 100 renders the date as 'mon dd yyyy hh:miAM', so the rightmost 7
                    ' characters are the time. For example, '10:05AM', or ' 9:05AM' with a leading
                    ' space.
                    sSQL = "select distinct Drawing.drawing_id,Project.project_id,Drawing.create_date," &
                    "right(convert(varchar,Drawing.create_date,100),7) as create_Time,Drawing.created_by_id," &
                    " [user_table].clc_user_Name ,Project.project_number,Project.project_name,Drawing.drawing_nr," &
                    " Drawing.title,Drawing.date_issued from "
                Else
                    ' Drawing_Contact is joined but none of its columns are selected. Each contact
                    ' link repeats the drawing row, and the DISTINCT in the column list folds
                    ' those copies back into one.
                    sSQL = " LEFT JOIN Drawing_Project  on Drawing_Project.drawing_id=DRAWING.DRAWING_id" &
                     " LEFT JOIN project ON Drawing_Project.project_id = project.project_id " &
                     " LEFT JOIN Drawing_Contact DC ON  DC.drawing_id=DRAWING.DRAWING_id " &
                     " Left Outer Join [user_table] on [user_table].user_id=DRAWING.created_by_id "
                End If

            Case enModule.Note
                If Not pJoinClause Then
                    ' Converting note_comment to nvarchar(MAX) gives DISTINCT a comparable type,
                    ' since text and ntext values cannot be compared. create_Time uses the same
                    ' style-100 slice as Drawing.
                    sSQL = "select distinct note.created_by_id,note.note_id,note.create_date," &
                     "right(convert(varchar,note.create_date,100),7) as create_Time,value_lists_values.description, project.project_number," &
                     " project.project_name,convert(nvarchar(MAX),note_comment) as note_comment, [user_table].clc_user_Name," &
                     "note.clc_contact_name from "
                Else
                    ' note_contact adds no selected columns; its extra rows per note are collapsed
                    ' by DISTINCT, as with Drawing_Contact.
                    sSQL = " Left join note_project on note_project.note_id=note.note_id" &
                       " Left join note_contact on note_contact.note_id=note.note_id" &
                       " Left join project on note_project.project_id=project.project_id" &
                       " Left Outer Join [user_table] on [user_table].user_id=note.created_by_id " &
                       " Left Outer Join value_lists_values on value_lists_values.vl_values_id=note.pref_note_type_id "

                End If

            Case enModule.RFI
                If Not pJoinClause Then
                    sSQL = "select rfi_project.project_id,rfi.created_by_id,rfi.rfi_id,rfi.clc_due_date,project.project_number,project.project_name,rfi.description from "
                Else

                    ' rfi_project supplies both the selected project_id and the link to Project,
                    ' so the Project join has to come after it.
                    sSQL = " left outer join rfi_project on rfi_project.rfi_id=rfi.rfi_id left outer join rfi_contact rc on rc.rfi_id=rfi.rfi_id" &
                     " left Outer Join Project on rfi_project.project_id=project.project_id "
                End If

            Case enModule.Submittal
                If Not pJoinClause Then
                    sSQL = " select distinct  submittal.created_by_id,submittal.submittal_id,submittal.received_date,submittal.submittal_nr,value_lists_values.description as submittal_type,submittal.clc_event_description,v1.description as SubStatus, " &
                     "  project.project_number,  project.project_name, [user_table].clc_user_Name from "
                Else
                    ' value_lists_values is joined twice: unaliased for the submittal type and as
                    ' v1 for the status, matching the two description columns in the select list.
                    sSQL = " left Outer join submittal_project on submittal_project.submittal_id=submittal.submittal_id" &
                       " left Outer join submittal_contact sc1 on sc1.submittal_id=submittal.submittal_id" &
                      " Left Outer join project on submittal_project.project_id=project.project_id  " &
                      " Left Outer Join [user_table] on [user_table].user_id=submittal.created_by_id " &
                      " Left Outer Join value_lists_values  on value_lists_values.vl_values_id=submittal.submittal_type_id " &
                      " Left Outer Join value_lists_values v1 on v1.vl_values_id=submittal.status_id "
                End If

            Case enModule.Task
                If Not pJoinClause Then
                    ' Only project_task_id and status are qualified. The other columns resolve by
                    ' name through the phase and project joins, so a same-named column in another
                    ' joined table would make them ambiguous.
                    sSQL = " Select project_task.project_task_id, project_number, project_name, phase_name, phase_type, task, project_task.status from "
                Else
                    sSQL = " LEFT JOIN project_phase ON project_task.phase_id = project_phase.project_phase_id" &
                            " LEFT JOIN project ON project.project_id = project_task.project_id "
                End If


            Case enModule.Events
                ' Returns a complete query, with its own FROM and joins, whatever the flags are. E
                ' pairs each event with its project's number and name. UC has one row per event
                ' that has attendees. Its username is '[None]' when no attendee has a user_id, the
                ' single user's name when one does, and '[Multiple]' otherwise. contactname is
                ' worked out the same way over attendees that have a contact_id but no user_id.
                ' Events without attendees miss UC and show '[None]' in both columns. The final
                ' join to EA repeats rows per attendee, and DISTINCT folds them back.
                sSQL = " SELECT DISTINCT start_dateTime, clc_eventstatus, clc_project_number, " &
                 " clc_project_name, duration, E.event_id, event_recurrence_id, E.created_by_id, End_dateTime, event_type, name, " &
                " CASE WHEN UC.contactname IS NULL THEN '[None]' ELSE UC.contactname END AS clc_assigned_contact, CASE WHEN UC.username IS NULL THEN '[None]' ELSE UC.username END AS clc_assigned_user" &
                " FROM  (SELECT start_dateTime, clc_eventstatus, project.project_number AS clc_project_number, project.project_name AS clc_project_name," &
                " duration, event_id,  event_recurrence_id, event.created_by_id, End_dateTime, event_type, name, event.ol_client_id, event.event_type_id, event.project_id" &
                " FROM event LEFT JOIN project ON event.[project_id] = project.[project_id] )  E" &
                " LEFT JOIN ( SELECT a.event_id,a.username,b.contactname FROM" &
                " ( (SELECT a.event_id, " &
                " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1 " &
                " THEN MAX(clcun) ELSE '[Multiple]' END AS username FROM event_attendee a" &
                " LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT " &
                " NULL GROUP BY event_id) b ON a.event_id = b.event_id GROUP BY a.event_id) a INNER JOIN " &
                " (SELECT a.event_id," &
                " CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' WHEN 1 " &
                " THEN MAX(clcun) ELSE '[Multiple]' END AS contactname FROM (SELECT a.event_id,b.contact_id,b.clc_user_name as clcun FROM event_attendee a " &
                " LEFT JOIN (SELECT * FROM event_attendee WHERE contact_id is not null and user_id is null) b ON a.event_attendee_id=b.event_attendee_id) a GROUP BY a.event_id) b ON a.event_id = b.event_id)" &
                " ) UC ON E.event_id=UC.event_id LEFT JOIN event_attendee EA ON E.event_id = EA.event_id "
        End Select

        ' Returns Nothing for a value outside the enum, because no Case assigns sSQL then.
        Return sSQL

    End Function
End Class

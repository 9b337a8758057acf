''' <summary>
''' Builds the pieces of SQL Server queries for each module in enModule, returning one text fragment
''' per call. For most modules, a call with pJoinClause False gives a select list that ends in FROM
''' but names no base table. A call with pJoinClause True gives the JOIN clauses, which refer to a
''' base table such as transaction_table or document that the caller has to place between the two
''' fragments. The select lists often read columns from tables that only the join fragment brings
''' in, so the two are meant to be used together. Only Document uses pWhereClause, and Contact and
''' Events ignore both flags.
''' </summary>
Public Class GlobalSQL
    ''' <summary>
    ''' Selects which module's fragment GetMainSQL builds. Every member has its own Case below.
    ''' </summary>
    Public Enum enModule
        Contact
        Project
        TE
        Invoice
        Transaction
        Document
        Drawing
        Note
        RFI
        Submittal
        Task
        Events
    End Enum
    ''' <summary>
    ''' Each Case sets strSQL exactly once. The optional flags choose between the select-list
    ''' fragment and the join fragment, so callers build a query with separate calls for the same
    ''' module.
    ''' </summary>
    Public Shared Function GetMainSQL(_module As enModule, Optional pJoinClause As Boolean = False, Optional pWhereClause As Boolean = False) As String
        ' Every enModule member has a Case, so strSQL is always set for a declared value. An
        ' integer cast to enModule that matches no Case leaves it Nothing, and Nothing is
        ' returned.
        Dim strSQL As String
        Select Case _module
            Case enModule.Transaction
            ' The notes column comes from transaction_items, which only the join fragment adds. A
            ' transaction whose items carry different notes therefore yields one row per distinct
            ' note, even with DISTINCT.
            If pJoinClause = False Then
                strSQL = "  select distinct " &
"transaction_table.trans_id,transaction_table.trans_no,transaction_date," &
"transaction_table.clc_contact_name,transaction_items.notes," &
"clc_transaction_type,transaction_table.amount from "
            Else
                strSQL = " left outer join transaction_items on transaction_table.trans_id=" & _
                         "transaction_items.trans_id " &
                         "left outer join project on project.project_id=transaction_items.project_id"
            End If

            Case enModule.Contact
            ' primary_com takes the first communication on the contact's address with tab_number 1
            ' and sort_order 1. When the extension is non-blank after trimming, it appends " x "
            ' and the extension, so description "555" with extension "12" gives "555 x 12". The
            ' extension part becomes '' when the extension is blank or null.
            strSQL = "SELECT DISTINCT contact.contact_id, contact.clc_flag_active, contact.clc_contact_name_display as contact_name," &
            "contact.created_by_id,contact.company_name, contact.job_title, contact.contact_type, " &
            "contact.clc_flag_billing, (SELECT TOP 1  co.description + ISNULL((CASE WHEN LTRIM(RTRIM(co.extension)) >'' THEN ' x ' + co.extension ELSE NULL END), '') " +
            "	FROM contact c2 INNER JOIN address a ON c2.contact_id = a.contact_id AND a.tab_number = 1 " +
            " INNER JOIN communications co ON a.address_id = co.address_id AND co.sort_order = 1 LEFT OUTER JOIN pref_communication_types p ON co.communication_type_id = p.communication_type_id " +
            " WHERE c2.contact_id = Convert (varchar(100), contact.contact_id )) primary_com " +
            " FROM "
            Case enModule.Document
            ' The join test runs first, so passing both flags as True returns the join clause, not
            ' the WHERE clause.
            If pJoinClause = False And pWhereClause = False Then
                ' The contact_name subquery counts document_contact rows for the document. More
                ' than one row gives '[Multiple]'; otherwise it looks up the single linked
                ' contact's name, or '' if that name is null. Null icons fall back to a fixed
                ' image path, and most other text columns fall back to ''.
                strSQL = "SELECT  document.document_id,ISNULL(file_unc_path,'')as file_unc_path, isNull(document.clc_file_type_icon,'../AO_Images/Close.gif') as clc_file_type_icon , " & _
                  "ISNULL(document.title,'') as 'Title', " & _
                  "ISNULL(document.description,'') as 'Description'," & _
                  "ISNULL(project.project_number,'')as project_number,ISNULL(project.project_name,'')as project_name, " & _
                  "ISNULL(document.clc_file_type,'')as clc_file_type,convert(varchar(30),document.document_date)as document_date, ISNULL(user_table.clc_user_name,'') as clc_user_name, " & _
                  "(Select case  when count(dc.document_id) >1 then '[Multiple]' else (select isnull(c.contact_name,'') " & _
                  "from contact c where  c.contact_id =max(convert(varchar(40), dc.contact_id))) end from document d1 left join document_contact dc  on d1.document_id=dc.document_id " & _
                  "where d1.document_id= document.document_id group by dc.document_id)as contact_name  " & _
                  "from "
            ElseIf pJoinClause = True Then
                ' user_table is joined with INNER JOIN here, unlike the other joins. A document
                ' whose created_by_id has no matching user row is dropped from the result.
                strSQL = " Left JOIN document_project  on document.document_id=document_project.document_id " & _
                         "Left Outer Join project on project.project_id=document_project.project_id " & _
                         "INNER JOIN user_table ON document.created_by_id = user_table.user_id "
            Else
                ' Keeps active documents only and excludes folders by two tests. The is_folder
                ' flag must be null, 0 or '', and clc_file_type must not be 'Folder' (a null type
                ' counts as '').
                strSQL = "WHERE document.document_status = 'active' and " & _
         "(document.is_folder is null or document.is_folder=0 OR document.is_folder='') AND " & _
         "isnull(document.clc_file_type,'')<>'Folder'"
            End If
            Case enModule.Drawing
            If pJoinClause = False Then
                ' Style 100 in CONVERT ends with the time, for example "10:05PM". Taking the
                ' rightmost 7 characters keeps just that time, with a leading space when the hour
                ' has one digit.
                strSQL = "select distinct Drawing.drawing_id,Project.project_id,Drawing.create_date,right(convert(varchar,Drawing.create_date,100),7) as create_Time," & _
                                        "Drawing.created_by_id, [user_table].clc_user_Name ,Project.project_number,Project.project_name,Drawing.drawing_nr, " & _
                                        "Drawing.title,Drawing.date_issued from "
            Else
                ' Drawing_Contact is joined, but none of its columns are selected. The extra rows
                ' it adds for drawings with several contacts are collapsed by the DISTINCT in the
                ' select fragment.
                strSQL = " LEFT JOIN Drawing_Project  on Drawing_Project.drawing_id=DRAWING.DRAWING_id " & _
                    "LEFT JOIN project ON Drawing_Project.project_id = project.project_id " & _
                    " LEFT JOIN Drawing_Contact DC ON  DC.drawing_id=DRAWING.DRAWING_id " & _
                    " Left Outer Join [user_table] on [user_table].user_id=DRAWING.created_by_id "
            End If
            Case enModule.Invoice
            If pJoinClause = False Then
                ' The leader and contact names come from project through the join fragment. A null
                ' invoice_amount is reported as 0, and a null flag_draft as 0.
                strSQL = "select distinct invoice_id,flag_fully_paid,invoice.invoice_date,project.clc_project_leader_name as clc_leader_name," &
                         "invoice.invoice_number,invoice.invoice_method, project.project_number,project.project_name," &
                         "project.clc_contact_name as contact_name,isnull(invoice_amount,0) as AMT,invoice.created_by_id, ISNULL(flag_draft, 0) AS flag_draft from "
            Else
                strSQL = " left outer join project on project.project_id = invoice.project_id"
            End If
            Case enModule.Project
            If pJoinClause = False Then
            ' The aliases C and U are defined only in the join fragment. This select list fails
            ' unless it is followed by that fragment.
            strSQL = "SELECT Project.project_id, Project.project_number,Project.project_name,Project.clc_project_type_name,Project.status,Project.project_type_display, " & _
            "C.clc_contact_name_display AS clc_contact_name, U.clc_user_name AS clc_project_leader_name FROM "
            Else
            strSQL = "LEFT JOIN contact C ON project.contact_id = C.contact_id " & _
              "LEFT JOIN user_table U ON project.project_leader_id = U.user_id"
            End If
            Case enModule.TE
            If pJoinClause = False Then
                ' A slip_type_id of 2 marks an expense. For expenses, job_code_name comes from the
                ' slip's own clc_slip_code, and the slip_type_id column is replaced by the label
                ' 'Expense' or 'Time'. The task display joins task and description with "/", so
                ' task "Design" and description "review" give "Design/review", and a null task
                ' gives just the description.
                strSQL = "SELECT time_expense.time_expense_id, " & _
                                            "time_expense.slip_date, " & _
                                            "Project.project_number as clc_project_number, " & _
                                            "Project.project_name as clc_project_name, " & _
                                            "project_phase.phase_name as clc_display_phasename, " & _
                                            "CASE WHEN time_expense.slip_type_id = 2 THEN time_expense.clc_slip_code ELSE project_job_code.job_code_name END as job_code_name, " & _
                                            "CASE when project_task.task  is null then '' else project_task.task +'/' end +isnull(time_expense.description,'') as clc_display_taskname, " & _
                                            "CASE WHEN time_expense.slip_type_id = 2 THEN 'Expense' ELSE 'Time' END As slip_type_id,  " & _
                                            "time_expense.project_id,time_expense.phase_id,time_expense.job_code_id,time_expense.task_id,time_expense.user_id, " & _
                                            "time_expense.hours, " & _
                                            "time_expense.bill_rate, " & _
                                            "time_expense.total, " & _
                                            "user_table.clc_user_name As UserName, " & _
                                            "isnull(time_expense.completion_image, '../AO_Images/slip_incomplete_sm.png') As clc_completion_image, " & _
                                            "'../TimeExpense/TimeAndExpense.aspx?id=' +  convert(varchar(40), time_expense_id) As postbackURL," & _
                                            "user_table.initials FROM "
            Else
                ' Every join is a LEFT JOIN, so a slip with no user, job code, project, phase or
                ' task still appears, with nulls in those columns.
                strSQL = " Left JOIN user_table  ON time_expense.user_id = user_table.user_id " &
"Left JOIN project_job_code  ON time_expense.job_code_id = project_job_code.project_job_code_id  " &
"left join Project on Project.project_id=time_expense.project_id " &
"left join project_phase on project_phase.project_phase_id=time_expense.phase_id " &
"left join project_task on project_task.project_task_id=time_expense.task_id "
            End If
            Case enModule.Note
            If pJoinClause = False Then
            ' note_comment is converted to nvarchar(MAX), which lets DISTINCT compare it even if
            ' the column is stored as a text or ntext type, which DISTINCT rejects. The note
            ' type's description comes from value_lists_values via the join fragment.
            strSQL = "select distinct note.created_by_id,note.note_id,note.create_date,right(convert(varchar,note.create_date,100),7) as create_Time," &
            "value_lists_values.description, project.project_number, project.project_name,convert(nvarchar(MAX),note_comment) as note_comment, [user_table].clc_user_Name,note.clc_contact_name from "
            Else
            ' note_contact is joined without any of its columns being selected. Duplicate rows
            ' from several contacts are removed by the DISTINCT in the select fragment.
            strSQL = " Left join note_project on note_project.note_id=note.note_id Left join note_contact " &
            "on note_contact.note_id=note.note_id Left join project on note_project.project_id=project.project_id " &
            "Left Outer Join [user_table] on [user_table].user_id=note.created_by_id  " &
            "Left Outer Join value_lists_values on value_lists_values.vl_values_id=note.pref_note_type_id "
            End If
            Case enModule.RFI
            If pJoinClause = False Then
                ' project_id is read from rfi_project, so it is null for an RFI with no linked
                ' project.
                strSQL = "select distinct rfi_project.project_id,rfi.created_by_id,rfi.rfi_id,rfi.clc_due_date,project.project_number,project.project_name,rfi.description from "
            Else
                strSQL = " left outer join rfi_project on rfi_project.rfi_id=rfi.rfi_id " &
                "left outer join rfi_contact rc on rc.rfi_id=rfi.rfi_id " &
                "left Outer Join Project on rfi_project.project_id=project.project_id "
            End If
            Case enModule.Submittal
            If pJoinClause = False Then
            ' value_lists_values supplies two columns here. Without an alias it gives the
            ' submittal type, and as v1 it gives the status; both joins are defined in the join
            ' fragment.
            strSQL = " select distinct  submittal.created_by_id,submittal.submittal_id,submittal.received_date,submittal.submittal_nr," & _
             "value_lists_values.description as submittal_type,submittal.clc_event_description," & _
             "v1.description as SubStatus,   project.project_number,  project.project_name, [user_table].clc_user_Name from "
            Else
            strSQL = " left Outer join submittal_project on submittal_project.submittal_id=submittal.submittal_id " & _
             "left Outer join submittal_contact sc1 on sc1.submittal_id=submittal.submittal_id " & _
             "Left Outer join project on submittal_project.project_id=project.project_id   " & _
             "Left Outer Join [user_table] on [user_table].user_id=submittal.created_by_id  " & _
             "Left Outer Join value_lists_values  on value_lists_values.vl_values_id=submittal.submittal_type_id  " & _
             "Left Outer Join value_lists_values v1 on v1.vl_values_id=submittal.status_id "
            End If
        Case enModule.Task
            If pJoinClause = False Then
                ' These column names are unqualified except project_task_id and status. They rely
                ' on no other joined table having a column with the same name.
                strSQL = " Select project_task.project_task_id, project_number, project_name, phase_name, phase_type, task, project_task.status from "
            Else
                strSQL = " LEFT JOIN project_phase ON project_task.phase_id = project_phase.project_phase_id LEFT JOIN project ON project.project_id = project_task.project_id "
            End If
        Case enModule.Events
            ' Builds a complete query, FROM clause included. E is each event joined to its
            ' project. UC gives, per event, '[None]', the single name, or '[Multiple]', depending
            ' on how many attendees carry a user_id. The same rule is applied to attendees that
            ' have a contact_id but no user_id. Events with no attendees get no UC row, so the
            ' outer CASE turns the null into '[None]'. The final join to event_attendee adds one
            ' row per attendee, and DISTINCT removes those duplicates because none of its columns
            ' are selected.
            strSQL = " SELECT DISTINCT start_dateTime, clc_eventstatus, clc_project_number, " & _
                " clc_project_name, duration, E.event_id, event_recurrence_id, E.created_by_id, End_dateTime, event_type, name, " & _
                " CASE WHEN UC.contactname IS NULL THEN '[None]' ELSE UC.contactname END AS clc_assigned_contact, " & _
                "CASE WHEN UC.username IS NULL THEN '[None]' ELSE UC.username END AS clc_assigned_user FROM " & _
                " (SELECT start_dateTime, clc_eventstatus, project.project_number AS clc_project_number, project.project_name AS clc_project_name, duration, event_id, " & _
                " event_recurrence_id, event.created_by_id, End_dateTime, event_type, name, event.ol_client_id, event.event_type_id, event.project_id " & _
                "FROM event LEFT JOIN project ON event.[project_id] = project.[project_id] )  E LEFT JOIN ( SELECT a.event_id,a.username,b.contactname FROM ( " & _
                "(SELECT a.event_id, " & _
                " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS username " & _
                "FROM event_attendee a LEFT JOIN " & _
                "(SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT " & _
                " NULL GROUP BY event_id) b " & _
                "ON a.event_id = b.event_id GROUP BY a.event_id) a " & _
                "INNER JOIN " & _
                " (SELECT a.event_id, " & _
                "CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' " & _
                "WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS contactname FROM (SELECT a.event_id,b.contact_id,b.clc_user_name as clcun FROM event_attendee a  " & _
                "LEFT JOIN (SELECT * FROM event_attendee WHERE contact_id is not null and user_id is null) b ON a.event_attendee_id=b.event_attendee_id) a " & _
                "GROUP BY a.event_id) b " & _
                "ON a.event_id = b.event_id) ) UC " & _
                "ON E.event_id=UC.event_id LEFT JOIN event_attendee EA " & _
                "ON E.event_id = EA.event_id "

        End Select
        ' The returned value is only a fragment for every module except Events, and callers
        ' concatenate the fragments themselves.
        Return strSQL
    End Function
End Class

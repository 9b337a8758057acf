Imports System.Web
Imports System.Data.SqlClient
Imports System.Security
''' <summary>
''' These are shared repair routines. Each returns True on success and False on any exception that
''' reaches it, without rethrowing. Statements are not wrapped in a transaction, so a failure leaves
''' earlier steps applied.
''' </summary>
Public Class DataRepaireUtility
    ''' <summary>
    ''' Backing cache for Tables. It stays Nothing until the first read of Tables fills it from
    ''' gs_Tables.
    ''' </summary>
    Private Shared _tables As List(Of String)
    ''' <summary>
    ''' Backing cache for SQLQueries. It stays Nothing until the first read of SQLQueries fills it
    ''' from gs_Query.
    ''' </summary>
    Private Shared _SQLQery As List(Of String)
    ''' <summary>
    ''' Runs the orphan DELETE for every name in Tables, in list order, on one connection.
    ''' </summary>
    Public Shared Function gf_RemoveOrphanedRecords(pDelDocs As Boolean) As Boolean
        ' Collects a timestamp, a start line, one line per table with its affected row count and,
        ' on failure, the exception text. Each line is separated by vbCr, which is a carriage
        ' return only.
        Dim ls_log As String
        ls_log = ""
        Try
            ' The connection string comes from a new SQLNative instance. The Using block closes
            ' the connection when the loop ends, and also when an exception leaves the block for
            ' the Catch below.
            Using cn As New SqlConnection((New SQLNative()).ConnectionString)
                ' A newly created SqlConnection starts Closed, so this test passes and the
                ' connection is opened before any command runs.
                If cn.State = ConnectionState.Closed Then cn.Open()
                ' One command object is reused for every table, and only its CommandText changes
                ' between executions. No parameters are used because each statement is fixed text
                ' from gs_Query.
                Dim cmd As SqlCommand = cn.CreateCommand()
                ' There is no transaction, so every DELETE commits on its own. An exception stops
                ' the loop with the earlier tables already cleaned.
                cmd.Transaction = Nothing
                ' The local start time becomes the first line of the log, before any statement
                ' runs.
                Dim ldtm As Date
                ldtm = Date.Now
                ls_log = ldtm.ToString() & vbCr

                ls_log = ls_log & "RemoveOrphanedRecords started" & vbCr
                ' Tables run in list order, and each DELETE sees the deletes before it. Because
                ' address runs before communications, communications rows whose address was just
                ' removed can go in the same pass.
                For Each TblName As String In Tables
                    ' Trimming removes the tab that gs_Tables puts before document_project. For
                    ' example, vbTab & "document_project" becomes "document_project", which
                    ' matches the key " document_project" once lf_GetQuery trims that key.
                    cmd.CommandText = lf_GetQuery(TblName.Trim())
                    ' A table name with no matching key comes back as an empty string. It is
                    ' skipped without running anything and without a log line.
                    If Not String.IsNullOrEmpty(cmd.CommandText) Then
                        ' ExecuteNonQuery returns the number of rows the DELETE removed, so a line
                        ' reads like "[address] (3 row(s) affected)". The + works as string
                        ' concatenation here because both of its operands are strings.
                        ls_log = ls_log & vbCr & "[" & TblName.Trim() & "] (" & (cmd.ExecuteNonQuery()).ToString() + " row(s) affected)"
                    End If
                Next
            End Using
            ' Reached only when every table in the list ran without an exception.
            Return True
        Catch ex As Exception
            ' The full exception text, including its stack trace, is appended after the per-table
            ' lines already collected. The caller gets only the False result.
            ls_log = ls_log & vbCr & "Exception:" & ex.ToString() & vbCr
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the statement for a table key, or String.Empty when none is found.
    ''' </summary>
    Public Shared Function lf_GetQuery(table As String) As String
        ' Any exception in the lookup, including the one First raises when nothing matches, falls
        ' to the Catch and gives String.Empty instead of an error.
        Try
            ' First throws when no entry matches, and the Catch turns that into String.Empty, so a
            ' table name without a query is silently skipped. Keys are trimmed because each entry
            ' after a "|" starts with a space. The table name is not trimmed here, so callers must
            ' pass it trimmed.
            Dim sqlEntry As String = SQLQueries.First(Function(s) s.Split(":"c)(0).Trim.ToUpper = table.ToUpper)
            ' The match is case-insensitive because both sides are upper-cased. For example,
            ' "PREF_JOB_CODE" matches " pref_job_code:DELETE FROM [pref_job_codes] ...". An entry
            ' that matched but is empty, such as an empty key matched by an empty table name,
            ' takes the Else branch.
            If Not String.IsNullOrEmpty(sqlEntry) Then
                ' Only the text between the first and second colon is returned, so a statement in
                ' gs_Query must not contain a colon.
                Return sqlEntry.Split(":"c)(1)
            Else
                ' Returned when the matched entry is an empty string.
                Return String.Empty
            End If
        Catch ex As Exception
            ' Returned for any failure, so callers cannot tell a missing key from another error.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The order here is the execution order of gf_RemoveOrphanedRecords. A tab sits before
    ''' document_project; the Trim in the caller removes it before lookup.
    ''' </summary>
    Public Shared gs_Tables As String = "address,communications,contact_checkbox,document,document_contact," & _
                                        vbTab & "document_project,drawing_contact,drawing_document,drawing_project,email_attachment,event_attendee,event_document," & _
                                        "home,home_elements,invoice,invoice_lineitems,note_contact,note_document,note_project,pref_document_template,pref_job_code," & _
                                        "pref_phase,pref_phases_job_codes,pref_project_team_member,pref_task,pref_task_type,pref_task_user,preferences_user," & _
                                        "project_address,project_award,project_bill,project_contact,project_custom_field,project_function_codes,project_job_code," & _
                                        "project_member,project_misc,project_phase,project_phase_job_code,project_profile_code,project_publication,project_task," & _
                                        "project_task_contact,project_task_type,project_task_user,rfi_contact,rfi_project,security_group_privilege,security_group_report," & _
                                        "submittal_contact,submittal_project,submittal_status_history,transaction_items,transaction_table,user_chart_categories,user_contact," & _
                                        "user_home_master_items,user_hr,user_security_privilege,user_security_report,user_stats"

    ''' <summary>
    ''' Each entry is "key:statement", and entries are separated by "|". Neither character may
    ''' appear inside a statement. The key is matched against gs_Tables and is not always the table
    ''' deleted from; for example, pref_job_code deletes from pref_job_codes. Where conditions are
    ''' joined by AND, a row is deleted only when every listed reference is missing or NULL. NOT IN
    ''' matches nothing when its subquery returns a NULL, so such a statement then deletes no rows.
    ''' </summary>
    Public Shared gs_Query As String = "address:DELETE FROM [address] WHERE  ( contact_id IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " communications:DELETE FROM [communications] WHERE  ( address_id IS NULL  OR address_id NOT IN( SELECT address_id FROM [address]) ) AND ( contact_id IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " contact_checkbox:DELETE FROM [contact_checkbox] WHERE  ( contact_id IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " document:DELETE FROM [document] WHERE  ( parent_id IS NOT NULL  AND parent_id NOT IN( SELECT document_id FROM [document]) )|" & _
                                        " document_contact:DELETE FROM [document_contact] WHERE  ( document_id IS NULL  OR document_id NOT IN( SELECT document_id FROM [document]) ) AND ( contact_id IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " document_project:DELETE FROM [document_project] WHERE  ( document_id IS NULL  OR document_id NOT IN( SELECT document_id FROM [document]) ) AND ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " drawing_contact:DELETE FROM [drawing_contact] WHERE  ( drawing_id IS NULL  OR drawing_id NOT IN( SELECT drawing_id FROM [drawing]) ) AND ( contact_id IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " drawing_document:DELETE FROM [drawing_document] WHERE  ( drawing_id IS NULL  OR drawing_id NOT IN( SELECT drawing_id FROM [drawing]) ) AND (document_id Is NULL  OR document_id NOT IN( SELECT document_id FROM [document]) )|" & _
                                        " drawing_project:DELETE FROM [drawing_project] WHERE  ( drawing_id IS NULL  OR drawing_id NOT IN( SELECT drawing_id FROM [drawing]) ) AND (project_id Is NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " email_attachment:DELETE FROM [email_attachment] WHERE  ( email_id IS NULL  OR email_id NOT IN( SELECT email_id FROM [email]) )|" & _
                                        " event_attendee:DELETE FROM [event_attendee] WHERE  ( event_id IS NULL  OR event_id NOT IN( SELECT event_id FROM [event]) )|" & _
                                        " event_document:DELETE FROM [event_document] WHERE  ( event_id IS NULL  OR event_id NOT IN( SELECT event_id FROM [event]) ) AND ( document_id IS NULL  OR document_id NOT IN( SELECT document_id FROM [document]) )|" & _
                                        " home:DELETE FROM [home] WHERE  ( user_id IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) ) AND ( home_master_id IS NULL  OR home_master_id NOT IN( SELECT home_master_id FROM [home_master]) )|" & _
                                        " home_elements:DELETE FROM [home_elements] WHERE  ( home_id IS NULL  OR home_id NOT IN( SELECT home_id FROM [home]) )|" & _
                                        " invoice:DELETE FROM [invoice] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " invoice_lineitems:DELETE FROM [invoice_lineitems] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) ) AND (invoice_id IS NULL  OR invoice_id NOT IN( SELECT invoice_id FROM [invoice]) )|" & _
                                        " note_contact:DELETE FROM [note_contact] WHERE  ( note_id IS NULL  OR note_id NOT IN( SELECT note_id FROM [note]) )|" & _
                                        " note_document:DELETE FROM [note_document] WHERE  ( note_id IS NULL  OR note_id NOT IN( SELECT note_id FROM [note]) ) AND (document_id IS NULL  OR document_id NOT IN( SELECT document_id FROM [document]) )|" & _
                                        " note_project:DELETE FROM [note_project] WHERE  ( note_id IS NULL  OR note_id NOT IN( SELECT note_id FROM [note]) ) AND (project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " pref_document_template:DELETE FROM [pref_document_template] WHERE  (parent_id IS NOT  NULL  AND parent_id NOT IN( SELECT pref_document_template_id FROM [pref_document_template]) )|" & _
                                        " pref_job_code:DELETE FROM [pref_job_codes] WHERE  ( parent_id IS NOT  NULL  AND parent_id NOT IN( SELECT pref_job_code_id FROM [pref_job_codes]) )|" & _
                                        " pref_phase:DELETE FROM [pref_phases] WHERE  ( parent_id IS NOT  NULL  AND parent_id NOT IN( SELECT pref_phase_id FROM [pref_phases]) )|" & _
                                        " pref_phases_job_codes:DELETE FROM [pref_phases_job_codes] WHERE  ( pref_phase_id IS NULL  OR pref_phase_id NOT IN( SELECT pref_phase_id FROM [pref_phases]) ) AND (pref_job_code_id IS NULL  OR pref_job_code_id NOT IN( SELECT pref_job_code_id FROM [pref_job_codes]) )|" & _
                                        " pref_project_team_member:DELETE FROM [pref_project_team_member] WHERE  ( pref_project_team_id  IS NULL  OR pref_project_team_id NOT IN( SELECT pref_project_team_id FROM [pref_project_team]) ) AND (user_id IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " pref_task:DELETE FROM [pref_task] WHERE  ( parent_id IS NOT  NULL  AND parent_id NOT IN( SELECT pref_task_id FROM [pref_task]) )|" & _
                                        " pref_task_type:DELETE FROM [pref_task_type] WHERE  ( pref_phase_id IS NULL  OR pref_phase_id NOT IN( SELECT pref_phase_id FROM [pref_phases]) )|" & _
                                        " pref_task_user:DELETE FROM [pref_task_user] WHERE  ( pref_task_id IS NULL  OR pref_task_id NOT IN( SELECT pref_task_id FROM [pref_task]) ) AND (user_id IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " preferences_user:DELETE FROM [preferences_user] WHERE  ( user_id IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " project_address:DELETE FROM [project_address] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_award:DELETE FROM [project_award] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_bill:DELETE FROM [project_bill] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_contact:DELETE FROM [project_contact] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_custom_field:DELETE FROM [project_custom_field] WHERE  ( pref_project_custom_field_id IS NULL  OR pref_project_custom_field_id NOT IN( SELECT pref_project_custom_field_id FROM [pref_project_custom_field]) )|" & _
                                        " project_function_codes:DELETE FROM [project_function_codes] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) ) AND (Project_function_code_id IS NULL  OR Project_function_code_id NOT IN( SELECT Project_function_code_id FROM [project_function_codes]) )|" & _
                                        " project_job_code:DELETE FROM [project_job_code] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) ) AND (parent_id IS NULL  OR parent_id NOT IN( SELECT project_job_code_id FROM [project_job_code]) )|" & _
                                        " project_member:DELETE FROM [project_member] WHERE  ( user_id IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) ) AND ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_misc:DELETE FROM [project_misc] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_phase:DELETE FROM [project_phase] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) ) AND ( parent_id IS NULL  OR parent_id NOT IN( SELECT project_phase_id FROM [project_phase]) )|" & _
                                        " project_phase_job_code:DELETE FROM [project_phase_job_code] WHERE  ( project_phase_id IS NULL  OR project_phase_id NOT IN( SELECT project_phase_id FROM [project_phase]) ) AND ( project_job_code_id  IS NULL  OR project_job_code_id NOT IN( SELECT project_job_code_id FROM [project_job_code]) )|" & _
                                        " project_profile_code:DELETE FROM [project_profile_code] WHERE  ( project_id IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) ) AND (project_profile_code_id IS NULL  OR project_profile_code_id NOT IN( SELECT project_profile_code_id FROM [project_profile_code]) )|" & _
                                        " project_publication:DELETE FROM [project_publication] WHERE  ( project_id  IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " project_task:DELETE FROM [project_task] WHERE  ( phase_id  IS NULL  OR phase_id NOT IN( SELECT phase_id FROM [project_phase]) ) AND (project_id  IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) ) AND ( parent_id IS NULL  OR parent_id NOT IN( SELECT project_task_id FROM [project_task]) )|" & _
                                        " project_task_contact:DELETE FROM [project_task_contact] WHERE  ( task_id  IS NULL  OR task_id NOT IN( SELECT task_id FROM [project_task]) ) AND ( contact_id  IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " project_task_type:DELETE FROM [project_task_type] WHERE  ( project_phase_id  IS NULL  OR project_phase_id NOT IN( SELECT project_phase_id FROM [project_phase]) )|" & _
                                        " project_task_user:DELETE FROM [project_task_user] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) ) AND (task_id  IS NULL  OR task_id NOT IN( SELECT task_id FROM [project_task]) )|" & _
                                        " rfi_contact:DELETE FROM [rfi_contact] WHERE  ( rfi_id  IS NULL  OR rfi_id NOT IN( SELECT rfi_id FROM [rfi]) ) AND (contact_id  IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " rfi_project:DELETE FROM [rfi_project] WHERE  ( rfi_id  IS NULL  OR rfi_id NOT IN( SELECT rfi_id FROM [rfi]) ) AND ( project_id  IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " security_group_privilege:DELETE FROM [security_group_privilege] WHERE  ( security_group_id  IS NULL  OR security_group_id NOT IN( SELECT security_group_id FROM [security_group]) ) AND ( security_privilege_id  IS NULL  OR security_privilege_id NOT IN( SELECT security_privilege_id FROM [security_privilege]) )|" & _
                                        " security_group_report:DELETE FROM [security_group_report] WHERE  ( report_id  IS NULL  OR report_id NOT IN( SELECT report_id FROM [report]) ) AND ( security_group_id  IS NULL  OR security_group_id NOT IN( SELECT security_group_id FROM [security_group]) )|" & _
                                        " submittal_contact:DELETE FROM [submittal_contact] WHERE  ( submittal_id  IS NULL  OR submittal_id NOT IN( SELECT submittal_id FROM [submittal]) ) AND (contact_id  IS NULL  OR contact_id NOT IN( SELECT contact_id FROM [contact]) )|" & _
                                        " submittal_project:DELETE FROM [submittal_project] WHERE  ( submittal_id  IS NULL  OR submittal_id NOT IN( SELECT submittal_id FROM [submittal]) ) AND ( project_id  IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " submittal_status_history:DELETE FROM [submittal_status_history] WHERE  (  submittal_id  IS NULL  OR submittal_id NOT IN( SELECT submittal_id FROM [submittal]) )|" & _
                                        " transaction_items:DELETE FROM [transaction_items] WHERE  ( trans_id  IS NULL  OR trans_id NOT IN( SELECT trans_id FROM [transaction_table]) )|" & _
                                        " transaction_table:DELETE FROM [transaction_table] WHERE  ( project_id  IS NULL  OR project_id NOT IN( SELECT project_id FROM [project]) )|" & _
                                        " user_chart_categories:DELETE FROM [user_chart_categories] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " user_contact:DELETE FROM [user_contact] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " user_home_master_items:DELETE FROM [user_home_master_items] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " user_hr:DELETE FROM [user_hr] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " user_security_privilege:DELETE FROM [user_security_privilege] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " user_security_report:DELETE FROM [user_security_report] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )|" & _
                                        " user_stats:DELETE FROM [user_stats] WHERE  ( user_id  IS NULL  OR user_id NOT IN( SELECT user_id FROM [user_table]) )"
    ''' <summary>
    ''' The list is split once on first read and cached for the life of the process, so later
    ''' changes to gs_Tables are not seen. Items keep their surrounding whitespace.
    ''' </summary>
    Public Shared ReadOnly Property Tables As List(Of String)
        Get
            ' The first caller to find the cache empty builds it. Every later read returns the
            ' same List instance, so a caller that changes that list changes what
            ' gf_RemoveOrphanedRecords runs.
            If _tables Is Nothing Then
                ' Splitting on commas keeps each name exactly as written, tab included. Select
                ' with an identity function followed by ToList just copies the split array into a
                ' List.
                _tables = gs_Tables.Split(","c).Select(Function(t) t).ToList()
            End If
            Return _tables
        End Get
    End Property
    ''' <summary>
    ''' Same caching rule as Tables, applied to gs_Query.
    ''' </summary>
    Public Shared ReadOnly Property SQLQueries As List(Of String)
        Get
            ' The cache is built on the first read, and every later read returns the same List
            ' instance.
            If _SQLQery Is Nothing Then
                ' Splitting on "|" leaves each entry after the first with the leading space
                ' written after each separator. lf_GetQuery trims only the key part, so the
                ' statement text after the colon keeps its own spacing.
                _SQLQery = gs_Query.Split("|"c).Select(Function(t) t).ToList()
            End If
            Return _SQLQery
        End Get
    End Property

    ''' <summary>
    ''' Gives invoice defaults to every project that has no project_bill row. Each project is passed
    ''' to ProjectAddNewProject.Add_Project_InvoiceDefaults along with its project type and the
    ''' client number held in the session.
    ''' </summary>
    Public Shared Function gf_CheckProjectBill() As Boolean
        Try
            ' Only projects with no project_bill row at all are passed to the defaults routine.
            Dim dt As DataTable = TypeHelper.gf_GetDataTable("SELECT project_id,project_type_id FROM project WHERE project_id NOT IN(SELECT project_id FROM project_bill)")
            ' Rows are read as Object, so dr("Project_id") is late-bound. DataRow column lookup
            ' falls back to a case-insensitive match, which lets "Project_id" find the selected
            ' column project_id.
            For Each dr As Object In dt.Rows
                ' CInt turns a missing session value into 0. Guid.Parse throws on a value that is
                ' not a GUID. That exception ends the loop, projects already handled keep their
                ' defaults, and False is returned.
                ProjectAddNewProject.Add_Project_InvoiceDefaults(Guid.Parse(dr("Project_id").ToString()), dr("project_type_id").ToString(), CInt(HttpContext.Current.Session("gs_ol_client")))
            Next
            ' True means every project found had defaults added with no exception. On an empty
            ' result it is returned without any call.
            Return True
        Catch ex As Exception
            ' Returned on the first exception. Projects processed before it keep their defaults
            ' because there is no transaction here.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Makes sure every user has a home row for every home_master entry. Missing pairs are inserted
    ''' with a new id, the form name as home_name, a system flag taken from ActiveList and the
    ''' session client number.
    ''' </summary>
    Public Shared Function gf_RepaireDashboardSetting() As Boolean
        Try
            ' Both lookup tables are loaded in full before the connection opens, so users or
            ' home_master rows added while this runs are not covered.
            Dim tableSource As DataTable = TypeHelper.gf_GetDataTable("SELECT User_id FROM User_table")
            Dim tablehome As DataTable = TypeHelper.gf_GetDataTable("SELECT home_master_id,form_name,home_id,description FROM home_master")
            Using cn As New SqlConnection((New SQLNative()).ConnectionString)
                ' This connection is used only for the per-pair count and insert statements. The
                ' two DataTables above were read through TypeHelper.
                cn.Open()
                Dim cmd As SqlCommand = cn.CreateCommand()
                cmd.Transaction = Nothing
                Dim ActiveList As New List(Of String)(New String() {"NEWS", "TIMEEXPENSE", "APPOINTMENTS", "TODO", "INVOICING", "PROFITABILITY"})
                ' One count query runs per user and home_master pair, so round trips grow as users
                ' times home_master rows. There is no transaction, so rows inserted before a
                ' failure stay.
                For Each userRow As Object In tableSource.Rows
                    ' dr is not typed, so dr("home_master_id") and dr("form_name") are late-bound
                    ' reads on each DataRow.
                    For Each dr In tablehome.Rows
                        ' count never returns NULL, so the result can always go through CInt.
                        cmd.CommandText = "select isnull(count(home_id),0) from home where user_id=@user_id AND home_master_id=@home_master_id"
                        ' Clear is needed because the insert adds @home_name and @ol_client_id to
                        ' this same command, and the next check would otherwise carry them over.
                        cmd.Parameters.Clear()
                        ' The ids are sent as strings, and SQL Server converts them to the column
                        ' types when it compares them.
                        cmd.Parameters.AddWithValue("@user_id", userRow("User_id").ToString())
                        cmd.Parameters.AddWithValue("@home_master_id", dr("home_master_id").ToString())
                        ' A count of 0 means this user has no home row for this home_master entry.
                        ' For example, with 3 users and 4 home_master rows, 12 checks run, and an
                        ' insert happens only where a check returns 0.
                        If CInt(cmd.ExecuteScalar()) = 0 Then
                            ' flag_system is 1 only for home_master rows whose form_name, in upper
                            ' case, is in ActiveList. It is written as a literal 1 or 0, never
                            ' taken from outside text.
                            cmd.CommandText = "INSERT INTO home(home_id,home_name,home_master_id,user_id,flag_system,ol_client_id)VALUES(newid(),@home_name,@home_master_id,@user_id ," & If(ActiveList.Contains(dr("form_name").ToString().ToUpper()), 1, 0) & ",@ol_client_id)"
                            ' The home name is a copy of the home_master form_name, not its
                            ' description.
                            cmd.Parameters.AddWithValue("@home_name", dr("form_name").ToString())
                            ' A missing session value is stored as NULL.
                            cmd.Parameters.AddWithValue("@ol_client_id", If(HttpContext.Current.Session("gs_ol_client"), DBNull.Value))
                            ' After the insert, the next pair starts by replacing CommandText with
                            ' the count query and clearing the parameters, so this insert text is
                            ' never reused by mistake.
                            cmd.ExecuteNonQuery()
                        End If
                    Next
                Next

            End Using
            ' True means every user and home_master pair was checked with no exception.
            Return True
        Catch ex As Exception
            ' Returned on the first exception. Inserts already made are kept.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resets paid, remaining and fully-paid values on invoices whose stored amount no longer
    ''' matches their transaction items. It then resets invoices that have no items, flags
    ''' zero-amount invoices as paid and clears the outstanding amount of paid invoices.
    ''' </summary>
    Public Shared Function gf_ResetInvoiceFullyPaid() As Boolean
        Try
            Using cn As New SqlConnection((New SQLNative()).ConnectionString)
                cn.Open()
                Dim cmd As SqlCommand = cn.CreateCommand()
                cmd.Transaction = Nothing
                'Prepare Invoice Fully Paid Reset
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = NULL FROM invoice INNER JOIN (SELECT invoice_id, SUM(amount) AS amount FROM transaction_items GROUP BY invoice_id) t ON invoice.invoice_id = t.invoice_id WHERE ROUND(invoice_amount,2) <> ROUND(t.amount,2); "
                ' Only invoices with at least one transaction item can match, because of the INNER
                ' JOIN on the grouped item totals.
                cmd.ExecuteNonQuery()
                ' This uses the same WHERE as the statement above, so the same invoices get paid
                ' and remaining from their item totals. For example, 100 with 90 paid gives a
                ' remaining of 10. Invoices that already balance keep their stored values.
                cmd.CommandText = "UPDATE invoice SET invoice_paid = t.amount, invoice_remaining = invoice_amount - t.amount  FROM invoice INNER JOIN (SELECT invoice_id, SUM(amount) AS amount FROM transaction_items GROUP BY invoice_id) t ON invoice.invoice_id = t.invoice_id WHERE ROUND(invoice_amount,2) <> ROUND(t.amount,2);"
                ' Runs after the flag reset, and both statements use the same item totals and
                ' filter. flag_fully_paid stays NULL for these invoices, because nothing here sets
                ' it back to 1 unless their amount is 0.
                cmd.ExecuteNonQuery()
                ' Invoices with no transaction items at all are reset to unpaid here, since the
                ' INNER JOINs above never reach them.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = NULL, invoice_paid = 0, invoice_remaining = invoice_amount WHERE invoice_id in (SELECT i.invoice_id FROM invoice i LEFT JOIN  transaction_items t on i.invoice_id = t.invoice_id WHERE t.invoice_id IS NULL)"
                ' Every invoice with no items ends with paid 0 and remaining equal to its full
                ' amount, whatever was stored before.
                cmd.ExecuteNonQuery()
                ' This runs after the reset above, so a zero-amount invoice with no items still
                ' ends flagged as paid.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = 1 where invoice_amount = 0"
                ' An invoice of amount 0 is marked fully paid whether or not it has items, and
                ' even after the reset above.
                cmd.ExecuteNonQuery()
                ' This must follow the flag updates, because it reads flag_fully_paid as they
                ' leave it.
                cmd.CommandText = "UPDATE invoice SET clc_outstanding = 0 where flag_fully_paid = 1"
                ' Paid invoices include those just flagged because their amount is 0.
                cmd.ExecuteNonQuery()
                ' The same three statements run again in the same order. Nothing between the two
                ' runs writes invoice rows, so the second run sets the same values as the first.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = NULL, invoice_paid = 0, invoice_remaining = invoice_amount WHERE invoice_id in (SELECT i.invoice_id FROM invoice i LEFT JOIN  transaction_items t on i.invoice_id = t.invoice_id WHERE t.invoice_id IS NULL)"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = 1 where invoice_amount = 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE invoice SET clc_outstanding = 0 where flag_fully_paid = 1"
                cmd.ExecuteNonQuery()
            End Using
            ' True means every statement completed. Each one has already committed on its own.
            Return True
        Catch ex As Exception
            ' Returned on the first failing statement. Statements before it stay applied.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Recomputes project totals from retainer transactions, time and expense slips, finalized
    ''' invoices and payments. It then derives profit and balance, replaces NULL amounts with 0,
    ''' recomputes invoices for projects whose stored balance is too high, and deletes transaction
    ''' headers that have no items.
    ''' </summary>
    Public Shared Function gf_ReCalculateAccSumms() As Boolean
        Try
            ' dt is replaced with the result of the unpaid-invoice query further down. The empty
            ' DataTable created here is not read.
            Dim dt As New DataTable()
            Dim ls_sql As String
            ' Only transactions flagged as retainer count. Money paid into the retainer adds and
            ' money drawn out subtracts, so 500 in and 200 out gives 300. Projects with no
            ' retainer transactions are not joined and keep their old balance.
            ls_sql = "UPDATE project SET clc_project_retainer_balance = T.Retainer_Balance" & _
                     " FROM (SELECT TI.project_id, SUM(CASE WHEN flag_payment_to_retainer = 1 THEN TI.amount ELSE 0 END - CASE WHEN flag_payment_from_retainer =  1 THEN TI.amount ELSE 0 END) AS Retainer_Balance" & _
                     " FROM transaction_items TI INNER JOIN transaction_table TT ON TI.trans_id = TT.trans_id WHERE TT.flag_retainer = 1 GROUP BY TI.project_id)T INNER JOIN project ON T.project_id = Project.project_id"

            ' This runs through the session connection "cnGlobal", not the SQLNative connection
            ' used by the other methods.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ' Time & Expense - Cost Accrued
            '==================================================================
            ls_sql = "UPDATE project SET clc_t_cost = (SELECT SUM(CASE WHEN t.slip_type_id = 1 THEN t.cost_rate * t.hours ELSE 0 END + CASE WHEN t.slip_type_id = 2 AND t.flag_reimbursable = 1 THEN t.cost_rate * t.hours ELSE 0 END) FROM time_expense t WHERE t.project_id = project.project_id GROUP BY project_id)"
            ' The correlated subquery runs once per project. Slip type 1 always counts, and slip
            ' type 2 counts only when it is reimbursable. For example, 2 hours at cost 50 on a
            ' type 1 slip adds 100. A project with no time_expense rows gets NULL, because the
            ' subquery then returns no row.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            ' Only finalized invoices with ol_client_id 1 count, and invoiced and net both get the
            ' same sum. Projects with no such invoice keep their previous values.
            ls_sql = "UPDATE project SET clc_t_invoiced =inv.RAmount,clc_t_net=inv.NAmount FROM (select i.project_id,SUM(I.invoice_amount)as RAmount, SUM(I.invoice_amount) as NAmount FROM invoice I where I.ol_client_id = 1 AND I.flag_finalized = 1  GROUP BY project_id)  Inv" & vbTab & "INNER JOIN project P ON inv.project_id = P.project_id"
            ' The vbTab inside the statement is just whitespace to SQL Server, placed between the
            ' derived table alias and INNER JOIN.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ' Total Paid (accrued and cash)
            '==================================================================
            ls_sql = "UPDATE project SET clc_t_paid = TT.payment FROM (SELECT T.project_id, SUM(ROUND(CASE WHEN T.trans_type = 'Payment' THEN T.amount" & _
                                                                " WHEN T.trans_type = 'Overpayment' THEN T.amount" & _
                                                                " WHEN T.trans_type = 'Credit' THEN T.amount" & _
                                                                " WHEN T.trans_type = 'Refund' THEN T.amount * -1" & _
                                                                " WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1 " & _
                                                                " AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL End,2)) AS Payment" & _
                                                                " FROM [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id" & _
                                                                " WHERE T.ol_client_id = 1 GROUP BY T.project_id) TT INNER JOIN project ON project.project_id = TT.project_id"
            ' Payment, Overpayment and Credit add, Refund subtracts, and Retainer counts only when
            ' it is drawn from the retainer and is not a retainer refund. Each item is rounded to
            ' 2 places before summing, and other types give NULL, which SUM ignores. For example,
            ' Payment 100 and Refund 20 give 80.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ' Profit (Accrued)
            '==================================================================
            ls_sql = "UPDATE project SET clc_t_profit_accrued = clc_t_net - clc_t_cost - clc_t_credit"
            ' Runs for every project after clc_t_net and clc_t_cost are refreshed above. For
            ' example, net 1000, cost 600 and credit 50 give 350. Any NULL operand makes the
            ' result NULL, and clc_t_credit is read as stored because no statement here sets it.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ' Profit (Cash)
            '==================================================================
            ls_sql = "UPDATE project SET  clc_t_profit_cash = clc_t_paid - clc_t_cost"
            ' Uses clc_t_paid and clc_t_cost as refreshed above. For example, paid 800 and cost
            ' 600 give a cash profit of 200.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ' UPDATE clc_t_project_balance FIELD ON PROJECT
            '==================================================================
            ls_sql = "UPDATE project SET clc_t_project_balance = clc_t_invoiced - clc_t_paid"
            ' Must run after the invoiced and paid updates. For example, invoiced 1000 and paid
            ' 800 give a balance of 200, and a NULL on either side gives NULL.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            '==================================================================
            ' replace NULL values for AMOUNT fields in TRANSACTION ITEMS and TRANSACTION TABLE
            '==================================================================
            ls_sql = "UPDATE transaction_items SET amount = COALESCE(amount, 0), amount_refund  = COALESCE(amount_refund, 0), amount_refund_retainer = COALESCE(amount_refund_retainer, 0) "
            ' Runs after the sums above, which SUM would compute the same way, since it skips
            ' NULLs. From here on, amounts read from these columns are 0 rather than NULL.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            ls_sql = "UPDATE transaction_table SET amount = COALESCE(amount,0), clc_amount_remaining = COALESCE(clc_amount_remaining,0), clc_account_balance = COALESCE(clc_account_balance,0), clc_retainer_balance = COALESCE(clc_retainer_balance,0)"
            ' Every transaction_table row is updated, including those deleted as junk at the end
            ' of this method.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ' Update Invoices That Not Paid
            '==================================================================
            ls_sql = "SELECT p.project_id,p.project_name, p.clc_t_project_balance, tp.Payment, inv.RAmount FROM project p" & _
                     " INNER JOIN (SELECT T.project_id, SUM(CASE WHEN T.trans_type = 'Payment' THEN T.amount" & _
                                                                " WHEN T.trans_type = 'Overpayment' THEN T.amount" & _
                                                                " WHEN T.trans_type = 'Credit' THEN T.amount" & _
                                                                " WHEN T.trans_type = 'Refund' THEN T.amount * -1" & _
                                                                " WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1 " & _
                                                                " AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL END) AS Payment" & _
                                                                " FROM [transaction_items] T" & vbTab & "LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id" & _
                                                                " WHERE  T.ol_client_id = 1 GROUP BY T.project_id) as TP ON p.project_id = TP.project_id INNER Join" & _
                                                                " (SELECT i.project_id,SUM(I.invoice_amount)as RAmount FROM invoice I where I.ol_client_id = 1 AND I.flag_finalized = 1 group by project_id) Inv " & _
                                                                " ON inv.project_id = P.project_id WHERE(p.clc_t_project_balance - (inv.RAmount - tp.Payment) > 0)"
            ' Picks projects that have both client-1 payments and finalized client-1 invoices, and
            ' whose stored balance exceeds invoiced minus paid. For example, balance 300, invoiced
            ' 1000 and payment 800 give 300 - 200 = 100, which is above 0, so the project is
            ' picked. This payment sum is not rounded per item, unlike clc_t_paid. CType throws if
            ' the session value is not a SqlConnection, and that leads to False.
            dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
            ' Nothing is done when the query returns no rows.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' For each selected project, the five statements below run in order. Each reads
                ' what the one before it wrote, so they must not be reordered. The project id is
                ' inserted as a quoted literal with single quotes doubled.
                For Each row As DataRow In dt.Rows
                    'Invoice - Paid
                    ls_sql = "UPDATE i SET i.invoice_paid = (SELECT ROUND(COALESCE(SUM(ti.amount),0),2) FROM transaction_items ti WHERE ti.invoice_id = i.invoice_id) FROM invoice i WHERE i.project_id = '" + row("project_id").ToString().Replace("'", "''") + "'"
                    ' Every invoice of the project gets invoice_paid from its own item total. An
                    ' invoice with no items gets 0 through COALESCE.
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    'Invoice - Remaining
                    ls_sql = "UPDATE i SET i.invoice_remaining = ROUND(i.invoice_amount - i.invoice_paid,2) FROM invoice i WHERE i.project_id = '" + row("project_id").ToString().Replace("'", "''") + "'"
                    ' Reads the invoice_paid value just written. For example, amount 500 and paid
                    ' 450 give a remaining of 50.
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    'Invoice - Fully Paid
                    ls_sql = "UPDATE i SET i.flag_fully_paid = CASE WHEN ROUND(i.invoice_remaining,2) = 0 THEN 1 WHEN i.flag_fully_paid = 1 THEN 1 ELSE 0 END FROM invoice i WHERE i.project_id = '" + row("project_id").ToString().Replace("'", "''") + "'"
                    ' A rounded remaining of 0 sets the flag, and a flag already at 1 stays at 1.
                    ' For example, a remaining of 0.004 rounds to 0.00 and marks the invoice paid.
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    'Invoice - Balance Due
                    ls_sql = "UPDATE i SET i.clc_balance_due = ROUND(i.invoice_remaining, 2) FROM invoice i WHERE i.project_id = '" + row("project_id").ToString().Replace("'", "''") + "'"
                    ' Copies the rounded remaining just computed, so the balance due matches
                    ' remaining to 2 places.
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    'Transaction Table

                    ls_sql = "UPDATE t SET clc_amount_remaining = 0, amount = s.amount FROM transaction_table t INNER JOIN (SELECT ti.trans_id, COALESCE(SUM(ti.amount),0) AS amount FROM transaction_items ti WHERE ti.project_id = '" + row("project_id").ToString().Replace("'", "''") + "' GROUP BY ti.trans_id) s ON s.trans_id = t.trans_id WHERE t.clc_amount_remaining <> 0"
                    ' Only transaction headers whose remaining is not 0 and that have items on
                    ' this project are changed. Their amount becomes the sum of this project's
                    ' items under that header, and their remaining becomes 0.
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                Next
            End If
            '==================================================================
            ' Delete Junk records
            '==================================================================
            ls_sql = "DELETE FROM transaction_table WHERE trans_id IN " & "(SELECT t.trans_id FROM [transaction_table] t WHERE (SELECT COUNT(*) FROM transaction_items ti WHERE ti.trans_id = t.trans_id) = 0)"
            ' Runs after the per-project loop, so a header keeps any changes from the loop before
            ' it is removed. Only headers with no transaction_items rows at all are deleted, and
            ' their project totals were already computed without them.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            ' True means every statement completed. Each executed separately, so all of them stay
            ' applied.
            Return True
        Catch ex As Exception
            ' Returned on the first exception. Statements that already ran are not undone.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills missing phase and job code display names from the stored names, then marks time slips
    ''' (type 1) and expense slips (type 2) as incomplete when a required value is missing or zero.
    ''' </summary>
    Public Shared Function gf_RepairTimeEntries() As Boolean
        Dim ls_sql As String
        Dim table As New DataTable
        Try

            'Repair Time & Expense
            ls_sql = "UPDATE project_job_code SET clc_display_jobcodename = job_code_name WHERE clc_display_jobcodename IS NULL"
            ' Only NULL display names are filled, so names already set, including empty ones, are
            ' kept.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            ls_sql = "UPDATE project_phase SET clc_display_phasename = phase_name WHERE clc_display_phasename IS NULL"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ls_sql = "UPDATE time_expense SET completion_image = '../AO_Images/slip_incomplete.png', clc_completion_image = '../AO_Images/slip_incomplete_sm.png' WHERE slip_type_id = 1 AND (ISNULL(user_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(project_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' " & _
                     " OR ISNULL(phase_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(job_code_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR slip_date IS NULL OR ISNULL(bill_rate,0) = 0 OR ISNULL(hours,0) = 0)"
            ' ISNULL maps a NULL id to the same GUID literal it is then compared to, so a NULL id
            ' and that literal are treated alike. Dates must be present, and bill rate and hours
            ' must be non-zero. The statement only ever sets the incomplete images and never sets
            ' a slip back to complete.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            '==================================================================
            ls_sql = "UPDATE time_expense SET completion_image = '../AO_Images/slip_incomplete.png', clc_completion_image = '../AO_Images/slip_incomplete_sm.png' WHERE slip_type_id = 2 AND (ISNULL(user_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(project_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' " & _
                     " OR ISNULL(phase_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(job_code_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR slip_date IS NULL OR ISNULL(bill_rate,0) = 0 OR ISNULL(hours,0) = 0 OR ISNULL(account_code_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000')"
            ' Uses the same tests as type 1, plus a required account_code_id.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            ' True means all four updates completed. Each commits on its own.
            Return True
        Catch ex As Exception
            ' Returned on the first exception. Updates already run stay applied.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Points invoice_options rows with an unknown invoice report back to the template named
    ''' 'Invoice Type B'.
    ''' </summary>
    Public Shared Function gf_SetDefaultInvoiceTemplates() As Boolean
        Dim ls_sql As String
        Dim table As New DataTable
        Try
            'Repair Invoice Template Code
            ls_sql = "UPDATE invoice_options SET invoice_report = (SELECT pref_document_template_id FROM pref_document_template WHERE file_name = 'Invoice Type B') WHERE invoice_report NOT IN (SELECT pref_document_template_id FROM pref_document_template)"
            ' Only rows whose invoice_report is not among the template ids are updated. A NULL
            ' invoice_report is not matched by NOT IN, so it is left as it is. If no template has
            ' that file_name, the subquery gives NULL. If more than one has it, the statement
            ' fails and False is returned.
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            ' True is returned even when no row needed changing.
            Return True
        Catch ex As Exception
            ' Returned when the update throws.
            Return False
        End Try
    End Function
End Class

' Reads and writes invoice rows in SQL Server for the billing screens and reports. Most functions
' build a fresh SqlCommand on the connection the caller passes, enlist it in the caller's
' transaction and bind values as typed parameters. They then either fill a named DataTable or
' return ExecuteNonQuery's row count, so opening the connection and committing or rolling back
' stay with the caller. Updates use a reflection pair: lf_BuildUpdateQuery writes the SET clause
' from the Invoice's non-empty properties and returns their names, and lf_AddInvoiceParameters
' turns those names into parameters typed by lf_SetPrmSQlTypeAndValue. gf_DeleteInvoice and
' fp_UpdatePhaseCals instead take their connection from the web session and go through mdlData.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Text
Imports System.Data
Imports ArchiOffice.TypeHelper
Imports System.Reflection

''' <summary>
''' Holds only Shared members, so it is used through the class name. A command whose Transaction is
''' set must belong to the same connection as that transaction. When the connection has a pending
''' local transaction, ADO.NET rejects commands that do not carry it. Callers should therefore pass
''' the transaction they opened on _con, or Nothing when none is open.
''' </summary>
Public Class InvoiceDAL
    ''' <summary>
    ''' Not used by the methods below; each builds its own local command from the connection it is given.
    ''' </summary>
    Private Shared _cmd As SqlCommand
    ''' <summary>
    ''' The private constructor stops code outside the class from creating instances, so every
    ''' member is reached as InvoiceDAL.member.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Returns the non-draft invoices of one project and client whose invoice_date falls in the
    ''' given range, with the amount columns a project invoice grid shows. The overload with the
    ''' same name that takes no dates returns a different column set and looks for invoices still
    ''' owing money. Choosing one or the other by argument list therefore changes the shape of the
    ''' result.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal invoiceFromDate As Date, ByVal invoiceToDate As Date, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        ' This local command hides the shared _cmd field, so each call works on its own command
        ' object.
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' Every amount is COALESCEd to 0 so columns add up without NULL gaps. EXP joins the
            ' expense amount and its markup into one figure, so 150 plus 15 gives 165. FLAG turns
            ' a NULL fully-paid flag into a bit 0. Lock Icon is '1' for invoices exported to
            ' accounting and NULL otherwise, because the CASE has no ELSE. Rows are kept only when
            ' flag_draft is NULL or 0, so drafts never appear.
            .CommandText = "SELECT I.invoice_id, CAST(COALESCE (flag_fully_paid, 0) AS bit) AS FLAG, I.invoice_date, I.invoice_number, I.invoice_method, " & _
                           " COALESCE(I.cap_amount,0) AS CAP, COALESCE(I.no_cap_amount,0) AS NOCAP, COALESCE(I.expense_amount,0) + COALESCE(I.expense_markup_amount,0) AS EXP, COALESCE(I.clc_total_adjustment,0) AS ADJUST, COALESCE(I.interest,0) AS INTEREST, COALESCE(I.clc_total_tax,0) AS TAX, COALESCE(I.invoice_amount,0) AS TOTAL, CASE " & _
                           "	        WHEN I.flag_accounting_export = 1 THEN '1' END AS 'Lock Icon' " & _
                           " FROM " & _
                           "		invoice I WHERE " & _
                           " I.project_id = @project_id AND " & _
                           " I.ol_client_id = @ol_client_id AND " & _
                           " (I.flag_draft IS NULL OR I.flag_draft = 0)  AND" & _
                           "	I.invoice_date BETWEEN @fromdate AND @todate"
            .CommandType = CommandType.Text
            ' Setting Transaction ties the read to the caller's transaction, so it sees rows the
            ' caller has already written in that transaction but not yet committed.
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
            ' @fromdate is typed Date, so any time of day on invoiceFromDate is dropped and the
            ' range starts at that day's midnight. @todate keeps the full DateTime. BETWEEN
            ' includes both ends.
            .Parameters.Add(New SqlParameter("@fromdate", SqlDbType.Date)).Value = invoiceFromDate
            .Parameters.Add(New SqlParameter("@todate", SqlDbType.DateTime)).Value = invoiceToDate
        End With
        ' SqlDataAdapter.Fill opens a closed connection and closes it again afterward, but with a
        ' transaction the connection must already be open. An empty result still yields a table
        ' with the query's columns and no rows.
        Dim pt As New DataTable("project invoices")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Loads one invoice by id together with its payment-terms value-list row. Zero rows come back
    ''' when the id does not exist.
    ''' </summary>
    Public Shared Function gf_GetInvoiceDetail(ByVal _invoiceid As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' The LEFT JOIN keeps invoices whose payment_terms is NULL or matches no value-list
            ' entry; those rows get NULL in the joined columns and in TermDays. Because * expands
            ' both tables, the value list's description column is returned under its own name as
            ' well as under the alias TermDays.
            .CommandText = "SELECT *, description As TermDays " & _
                           " FROM invoice I LEFT JOIN value_lists_values VLV ON I.payment_terms = VLV.vl_values_id " & _
                           " WHERE " & _
                           " I.invoice_id=@invoice_id "
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = _invoiceid
        End With
        Dim pt As New DataTable("Invoices_Detail")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Counts the invoices for one contact whose flag_fully_paid is NULL or 0. Callers can test the
    ''' result against zero to see whether any unpaid invoice exists.
    ''' </summary>
    Public Shared Function gf_CheckForUnpaidInvoicesForContact(ByVal contact_id As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Short
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "SELECT count( i.invoice_id ) " & _
                           "	FROM " & _
                           " invoice i" & _
                           "	WHERE " & _
                           " i.contact_id = @contact_id AND " & _
                           " (i.flag_fully_paid IS NULL OR i.flag_fully_paid = 0) "
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id
        End With
        Dim _retnum As Short
        ' ExecuteScalar returns the COUNT as an object, which is converted to text for
        ' Short.TryParse. When parsing fails, as with a count above 32767, TryParse leaves _retnum
        ' at 0 and the method returns 0.
        Short.TryParse(_cmd.ExecuteScalar(), _retnum)
        Return _retnum
    End Function
    ''' <summary>
    ''' Returns the invoice rows whose ids appear in a comma-separated id string. Entries that do
    ''' not parse as a Guid are skipped. A Nothing or entirely unparsable string gives an empty
    ''' table.
    ''' </summary>
    Public Shared Function gf_GetInvoicesDetailbyIDs(ByVal ids As String, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim idValues As New List(Of Guid)
        If ids IsNot Nothing Then
            For Each idPart As String In ids.Split(","c)
                Dim parsedId As Guid
                ' Each piece is trimmed of spaces, then single quotes, then spaces again, so plain
                ' lists and SQL-quoted lists both work. Two quoted Guids separated by a comma and
                ' a space yield both Guids, while an entry such as x fails TryParse and is
                ' dropped.
                If Guid.TryParse(idPart.Trim().Trim("'"c).Trim(), parsedId) Then idValues.Add(parsedId)
            Next
        End If
        Dim idNames As New List(Of String)
        ' Builds one placeholder per parsed id, named @id0, @id1 and so on, in the same order as
        ' idValues. The binding loop below depends on this index alignment.
        For idx As Integer = 0 To idValues.Count - 1
            idNames.Add("@id" & idx)
        Next
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "SELECT *" & _
                           " " & _
                           " FROM " & _
                           "		invoice I WHERE " & _
                           " I.invoice_id in( " + If(idNames.Count > 0, String.Join(",", idNames), "NULL") + " )"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            For idx As Integer = 0 To idValues.Count - 1
                ' Binds idValues(idx) to idNames(idx). With three ids the command carries @id0,
                ' @id1 and @id2, matching the three placeholders in the IN list.
                .Parameters.Add(New SqlParameter(idNames(idx), SqlDbType.UniqueIdentifier)).Value = idValues(idx)
            Next
        End With
        Dim pt As New DataTable("Invoices_Detail")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Returns the project's invoices that still have money owing, joined to the project for its
    ''' number and name. A row needs invoice_remaining above zero after rounding, and a fully-paid
    ''' flag that is NULL or 0. Rounding to two places means a remaining of 0.004 counts as 0.00 and
    ''' is left out, while 0.01 is kept.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByProjectID(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction, Optional ByVal pIncludeDrafts As Boolean = False) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "SELECT invoice_number, invoice_date, invoice_amount, p.project_number as clc_project_number,p.project_name as clc_project_name,invoice_method, invoice_paid, invoice_remaining,payment_received, invoice_id, invoice.project_id FROM invoice inner join project p on p.project_id=invoice.project_id" & _
                        " WHERE " & _
                           " invoice.project_id = @project_id AND " & _
                           " invoice.ol_client_id = @ol_client_id AND " & _
                           " ROUND(invoice_remaining,2)  > 0 " & _
                           "AND (flag_fully_paid IS NULL OR flag_fully_paid = 0)"
            ' By default only finalized invoices (flag_finalized = 1) are returned. With
            ' pIncludeDrafts the finalized test is left out, so drafts and rows with a NULL
            ' flag_finalized also qualify. Both branches end with the ORDER BY, which must follow
            ' the last WHERE condition.
            If Not pIncludeDrafts Then
                .CommandText += " AND flag_finalized = 1 order by invoice.create_date  "
            Else
                .CommandText += "  order by invoice.create_date  "
            End If
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID

        End With

        Dim pt As New DataTable("project invoices")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Lists draft invoices dated in the range, joined to their project and contact, for a drafts
    ''' screen. Each optional argument that holds a value narrows the list with one more AND
    ''' condition. Nothing or an empty string leaves that filter off.
    ''' </summary>
    Public Shared Function gf_GetDraftInvoices(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date, ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String, ByVal _department As String, ByVal _clientCompany As String, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction, ByVal _leaderID As Guid?) As DataTable

        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' LEFT JOINs keep drafts that have no project or contact, with NULLs in those columns.
            ' Any later filter on P or C columns drops such rows, since NULL never equals a
            ' parameter. The WHERE clause fixes ol_client_id to 1 and flag_draft to 1, and FLAG
            ' turns a NULL flag_selected_invoice into 0.
            .CommandText = "SELECT P.project_id as PID, " & _
                                " I.invoice_id, I.invoice_date, I.invoice_number, I.invoice_method, " & _
                                "     P.project_number, P.project_name, C.contact_name, I.invoice_amount, " & _
                                "	COALESCE(I.flag_selected_invoice,0) AS FLAG, C.contact_id, " & _
                                " I.alt_invoice_number ,P.project_leader_id , P.principle_id  " & _
                                " FROM " & _
                                " invoice I " & _
                                " LEFT JOIN project P " & _
                                "  ON I.project_id = P.project_id " & _
                                " LEFT JOIN contact C " & _
                                "  ON I.contact_id = C.contact_id  " & _
                                "   WHERE " & _
                                " I.ol_client_id = 1 AND  " & _
                                " I.flag_draft = 1 AND" & _
                                "	I.invoice_date BETWEEN @frmDate AND @toDate"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            ' Both bounds are sent as DateTime with their time of day, and BETWEEN includes rows
            ' that fall exactly on either bound.
            .Parameters.Add(New SqlParameter("@frmDate", SqlDbType.DateTime)).Value = _fromdate
            .Parameters.Add(New SqlParameter("@toDate", SqlDbType.DateTime)).Value = _todate
            ' Each optional filter appends its SQL text and adds its parameter in the same step.
            ' The name in the text and the parameter name must stay identical, or SQL Server
            ' reports an undeclared variable when the command runs.
            If clientid.HasValue Then
                _cmd.CommandText &= " AND	I.contact_id = @contact_id"
                .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid
            End If
            If Not String.IsNullOrEmpty(_invmethod) Then
                _cmd.CommandText &= " AND	I.invoice_method = @invoice_method"
                .Parameters.Add(New SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = _invmethod
            End If
            ' This filter tests the invoice's own principle_id column, whereas the principle_id in
            ' the select list comes from the joined project.
            If _principlaid.HasValue Then
                _cmd.CommandText &= " AND	I.principle_id = @principle_id"
                .Parameters.Add(New SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = _principlaid
            End If
            ' The leader filter reads the joined project, so drafts without a matching project
            ' drop out whenever a leader is given.
            If _leaderID.HasValue Then
                _cmd.CommandText &= " AND	P.project_leader_id = @leader_id"
                .Parameters.Add(New SqlParameter("@leader_id", SqlDbType.UniqueIdentifier)).Value = _leaderID
            End If
            If _projectID.HasValue Then
                _cmd.CommandText &= " AND	I.project_id = @project_id"
                .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = _projectID
            End If
            ' Company matching is exact equality on the contact's company_name, with no wildcard
            ' or partial match.
            If Not String.IsNullOrEmpty(_clientCompany) Then
                _cmd.CommandText &= " AND	C.company_name = @Company"
                .Parameters.Add(New SqlParameter("@Company", SqlDbType.VarChar)).Value = _clientCompany
            End If
            If Not String.IsNullOrEmpty(_department) Then
                _cmd.CommandText &= " AND	P.department = @department"
                .Parameters.Add(New SqlParameter("@department", SqlDbType.VarChar)).Value = _department
            End If
        End With
        ' The ORDER BY is appended after all optional filters because SQL needs every WHERE
        ' condition before it. Moving it above any filter would produce invalid SQL. Newest
        ' invoice dates come first.
        _cmd.CommandText &= " ORDER BY I.invoice_date DESC  "
        Dim pt As New DataTable("Drafts invoices")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Lists finalized invoices in the date range that are not marked fully paid and have a
    ''' positive amount. Each row shows how many days old the invoice is and what is left to pay.
    ''' The list can be narrowed by optional contact, method, principle, project, aging, leader,
    ''' department and company filters.
    ''' </summary>
    Public Shared Function gf_GetBillingOutstandings(ByVal _projectID As Guid?, ByVal _fromdate As Date, ByVal _todate As Date, ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String, ByVal _aging As Short, ByVal _leaderId As Guid?, ByVal _department As String, ByVal _clientCompany As String, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' PAID counts only positive invoice_paid values; zero, negative and NULL all become 0,
            ' since NULL fails the > 0 test and falls to ELSE. REMAINING is AMT minus that figure.
            ' An invoice of 500 with invoice_paid 120 gives PAID 120 and REMAINING 380, and with
            ' invoice_paid -20 it gives PAID 0 and REMAINING 500. DAYSDUE counts whole days from
            ' invoice_date to the server's current date.
            .CommandText = "SELECT I.project_id as PID, " & _
                                " I.invoice_id,P.principle_id,P.project_leader_id, I.invoice_date,I.contact_id, I.invoice_number, I.invoice_method, " & _
                                " P.project_number, P.project_name, C.contact_name, DATEDIFF(DAY,i.invoice_date, GETDATE()) AS DAYSDUE, " & _
                                " I.invoice_amount AS 'AMT', " & _
                                " CASE WHEN I.invoice_paid > 0 THEN I.invoice_paid WHEN I.invoice_paid = -0 THEN 0 ELSE 0 END AS 'PAID', " & _
                                " (I.invoice_amount - (case WHEN I.invoice_paid > 0 THEN I.invoice_paid WHEN I.invoice_paid = -0 THEN 0 ELSE 0 END)) AS 'REMAINING', " & _
                                " I.flag_fully_paid, I.clc_leader_name, I.created_by_id FROM " & _
                                " invoice I " & _
                                " LEFT OUTER JOIN project P " & _
                                " ON I.project_id = P.project_id " & _
                                " LEFT OUTER JOIN contact C " & _
                                " ON I.contact_id = C.contact_id " & _
                                " WHERE " & _
                                " I.ol_client_id = 1 AND " & _
                                " I.flag_finalized = 1 AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0)  AND I.invoice_amount > 0 AND I.invoice_date BETWEEN @frmDate AND @toDate"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@frmDate", SqlDbType.DateTime)).Value = _fromdate
            .Parameters.Add(New SqlParameter("@toDate", SqlDbType.DateTime)).Value = _todate
            ' The contact test runs against the joined contact row, so an invoice whose contact_id
            ' has no contact record is excluded when a contact is given.
            If clientid.HasValue Then
                _cmd.CommandText &= " AND	c.contact_id = @contact_id"
                .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid
            End If
            If Not String.IsNullOrEmpty(_invmethod) Then
                _cmd.CommandText &= " AND	I.invoice_method = @invoice_method"
                .Parameters.Add(New SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = _invmethod
            End If
            ' As in the drafts list, this tests the invoice's principle_id, while the select list
            ' returns the project's principle_id.
            If _principlaid.HasValue Then
                _cmd.CommandText &= " AND	I.principle_id = @principle_id"
                .Parameters.Add(New SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = _principlaid
            End If
            If _projectID.HasValue Then
                _cmd.CommandText &= " AND	P.project_id = @project_id"
                .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = _projectID
            End If
            ' Aging buckets use the same DAYSDUE arithmetic. Bucket 1 keeps invoices up to 30 days
            ' old, 2 keeps 31 to 60, 3 keeps 61 to 90, and 4 keeps anything older than 90. An
            ' invoice 45 days old passes only bucket 2. A value of 0, or any value outside 1 to 4,
            ' adds no aging condition.
            If _aging <> 0 Then
                Select Case _aging
                    Case 1
                        .CommandText &= "	AND	(DATEDIFF(DAY,i.invoice_date, GETDATE()) <= 30) "
                    Case 2
                        .CommandText &= "	AND	(DATEDIFF(DAY,i.invoice_date, GETDATE()) > 30 AND DATEDIFF(DAY,i.invoice_date, GETDATE()) <= 60) "
                    Case 3
                        .CommandText &= " AND (DATEDIFF(DAY,i.invoice_date, GETDATE()) > 60 AND DATEDIFF(DAY,i.invoice_date, GETDATE()) <= 90) "
                    Case 4
                        .CommandText &= "	AND (DATEDIFF(DAY,i.invoice_date, GETDATE()) > 90) "
                End Select
            End If
            If _leaderId.HasValue Then
                _cmd.CommandText &= " AND	P.project_leader_id = @leader_id"
                .Parameters.Add(New SqlParameter("@leader_id", SqlDbType.UniqueIdentifier)).Value = _leaderId
            End If
            If Not String.IsNullOrEmpty(_department) Then
                _cmd.CommandText &= " AND	P.department = @department"
                .Parameters.Add(New SqlParameter("@department", SqlDbType.VarChar)).Value = _department
            End If
            If Not String.IsNullOrEmpty(_clientCompany) Then
                _cmd.CommandText &= " AND	C.company_name = @Company"
                .Parameters.Add(New SqlParameter("@Company", SqlDbType.VarChar)).Value = _clientCompany
            End If
        End With
        ' As in the drafts list, ORDER BY goes last so that every filter appended above lands
        ' inside the WHERE clause.
        _cmd.CommandText &= " ORDER BY I.invoice_date DESC  "
        Dim pt As New DataTable("Project Outstanding")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Returns one summary row per billable project with its client, invoicing totals, balance,
    ''' last invoice and slip counts, sorted by the client's contact name. The query groups by
    ''' project_id, so every other column is wrapped in MAX. Uniqueidentifier columns are converted
    ''' to varchar(37) first because SQL Server does not allow MAX on that type. Slip counts come
    ''' from time_expense: hold counts charge_status_id -1, Unbilled counts slips whose image is not
    ''' the billed one, incomplete matches the incomplete image, and UnApproved counts non-approved,
    ''' non-billed slips on projects with flag_slip_approval set.
    ''' </summary>
    Public Shared Function gf_GetBillingProjects(ByVal _status As String, ByVal _sliptype As Int16, ByVal _fromdate As Date?, ByVal _todate As Date?, ByVal clientid As Guid?, ByVal _principlaid As Guid?, ByVal _invmethod As String, ByVal _clientCompany As String, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        ' final1 finds each project's latest invoice date among non-draft invoices and joins back
        ' to take the largest amount on that date as LASTINVAMNT. Two invoices on the same latest
        ' date therefore give the larger amount. final3 adds all non-draft invoice amounts per
        ' project as TINV. tt lists payments, credits and refunds tied to invoices, with refund
        ' lines negated.
        With _cmd
            ' BAL is TINV minus applied payments (ptd from tt) and unapplied payments and credits
            ' (OP, items with no invoice_id), rounded to two places. TPAID is those two payment
            ' sums added together. For invoices of 1000 and 500, payments of 900 against them and
            ' an unapplied 100, TPAID is 1000 and BAL is 500. The last join to invoice repeats a
            ' project's rows once per invoice, which the MAX aggregates absorb. flag_draft is 1
            ' when any of the project's invoices is a draft, and flag_show_retainer is the
            ' constant 0.
            _cmd.CommandText = "select 0 As flag_show_retainer, MAX(ISNULL(flag_draft,0)) As flag_draft, MAX(p.status) As status, p.project_id as p_id,Max(P.department) AS Department,Max(C.company_name) as company_name, " & _
                " max(convert(varchar(37),p.contact_id))as contact_id, max(convert(varchar(37),p.principle_id))as principle_id, " & _
                "max(convert(varchar(37),p.project_leader_id)) as project_leader_id, MAX(ISNULL(c.contact_name, ''))as Client_name," & _
                "max(p.project_number)as project_number, max(te_date.max_slip_date)as max_slip_date,max(te_date.min_slip_date)as min_slip_date," & _
                "max(th.holdcount)as hold, MAX(tub.unbilledcount)as Unbilled,MAX(teu.unapprovedcount)as UnApproved, " & _
                "MAX(tinc.incompletecount) as incomplete,MAX(c.contact_name)as Contact_Name, max(p.project_name)as project_name, " & _
                "ROUND(MAX(ISNULL(final4.inv_amt, 0)) - (MAX(ISNULL(final4.ptd,0))+ MAX(ISNULL(OP, 0))), 2) BAL, " & _
                "MAX(ISNULL(OP, 0)) + MAX(ISNULL(final4.ptd,0)) as TPAID,MAX(final4.lstinv_amt)as LASTINVAMNT, MAX(final4.inv_amt)as TINV," & _
                "MAX(PB.invoice_method)as invoice_method, MAX(PB.billing_note) AS billing_note, MAX(final4.inv_date)as LASTINVDATE, CONVERT(VARCHAR(40), p.project_id) As PROJID " & _
                " from project p " & _
                "left join (select( max(final3.inv_amt)-SUM(tt.amount)) as bd, final3.project_id,SUM(tt.amount)as ptd,MAX(final3.inv_amt)as inv_amt, MAX(final3.inv_date)as inv_date,MAX(final3.inv_mthd)as inv_mtd,MAX(final3.lstinv_amt)as lstinv_amt from (select SUM(i3.invoice_amount)as inv_amt,max(final1.LastInvoice_Amount)as lstinv_amt, max(final1.invoice_method)as inv_mthd,max(final1.last_invoice_date)as inv_date, i3.project_id as project_id from invoice i3 inner join " & _
                "(Select MAX(I1.Invoice_Amount)  as LastInvoice_Amount, " & _
                " I1.Project_ID,mAX(i2.Invoice_Date)AS last_invoice_date ,min(i1.invoice_method) as invoice_method, isnull(MAX(I1.flag_draft),0) as flag_Draft From (Select * from invoice where isnull(flag_draft,0)<>1) I1 " & _
                " INNER JOIN (Select MAX(I.Invoice_Date)  as Invoice_Date ,Project_ID, isnull(MAX(flag_draft),0) as flag_Draft " & _
                "from  (Select * from invoice where isnull(flag_draft,0)<>1) I Group By Project_ID)I2 " & _
                "ON I1.Invoice_Date=I2.Invoice_Date AND I1.Project_ID=I2.Project_ID  group by i1.project_id)as final1 on final1.project_id=i3.project_id where isnull(i3.flag_draft,0)<>1  group by i3.project_id)final3 left join " & _
                "(select TI.amount * CASE WHEN TI.flag_refund = 1 THEN -1 ELSE 1 END As amount, TI.project_id from transaction_items TI INNER JOIN transaction_table TT ON TT.trans_id = TI.trans_id" & _
                " WHERE " & _
                " (ISNULL(TI.flag_retainer_refund,0) = 0 ) AND (TT.flag_payment = 1 OR TT.flag_payment_from_retainer=1 OR TT.flag_credit=1 OR TT.flag_refund = 1) AND (TI.invoice_id IS NOT NULL OR TI.flag_refund = 1)) tt on final3.project_id=tt.project_id" & _
                "  group by final3.project_id  )final4 on final4.project_id=p.project_id LEFT join contact c on c.contact_id=p.contact_id  " & _
                " left join (select COUNT(*)as unapprovedcount,p.project_id from project p inner join time_expense t on p.project_id=t.project_id where (t.completion_image <> '../AO_Images/slip_approved.png' AND t.completion_image <> '../AO_Images/slip_billed.png') and p.flag_slip_approval=1 group by p.project_id)teu on teu.project_id= p.project_id left join (select COUNT(*)as incompletecount,t.project_id from time_expense t where t.completion_image like'%/slip_incomplete.png' group by t.project_id)tinc on tinc.project_id=p.project_id left join" & _
                " (select COUNT(*)as unbilledcount,t.project_id from time_expense t where t.completion_image <>'../AO_Images/slip_billed.png' group by t.project_id)tub on tub.project_id=p.project_id left join (select COUNT(*)as holdcount,t.project_id from time_expense t where t.charge_status_id = -1 group by t.project_id)th on th.project_id=p.project_id left join (select max(slip_date)as max_slip_date,min(slip_date)as min_slip_date,t.project_id from time_expense t  group by t.project_id)te_date on te_date.project_id=p.project_id" & _
                " LEFT JOIN (select SUM(ISNULL(TI.amount,0)) As OP, TI.project_id from transaction_items TI WHERE ISNULL(ti.flag_retainer_refund, 0) = 0  and (TI.flag_payment = 1 OR flag_credit =1 OR trans_type = 'Overpayment') AND TI.invoice_id is NULL GROUP BY ti.project_id) OPTbl ON optbl.project_id = P.project_id" & _
                " LEFT JOIN (SELECT invoice_method, project_id, billing_note FROM project_bill PB) PB ON PB.project_id = P.project_id" & _
                " LEFT JOIN (SELECT ISNULL(flag_draft,0) AS flag_draft, project_id FROM invoice) I ON p.project_id = I.project_id" & _
                " WHERE p.project_type_display = 'Billable'" & _
                " group by p.project_id order by MAX(c.contact_name) ASC "
            .CommandType = CommandType.Text
            .Transaction = _trn
        End With

        ' The command carries no parameters. Fill runs it as built, and the table columns take the
        ' aliases given in the select list.
        Dim pt As New DataTable("billing projects")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt

    End Function

    ''' <summary>
    ''' Loads the full invoice row for one id, and the table is empty when no invoice matches.
    ''' Unlike gf_GetInvoiceDetail, it does not join the payment-terms value list.
    ''' </summary>
    Public Shared Function gf_GetInvoicesByID(ByVal _invoiceID As Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            .CommandText = "SELECT 	* from invoice" & _
                            " where invoice_id=@invoice_id"
            .CommandType = CommandType.Text
            .Transaction = _trn

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = _invoiceID
        End With
        Dim pt As New DataTable("invoice Detail")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function

    ''' <summary>
    ''' Returns a single row that sums the amount columns of a project's non-draft invoices in a
    ''' date range, plus the balance left after transaction items. SUM over zero rows yields NULL,
    ''' so when no invoice matches, the one row holds NULLs rather than zeros.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesTotalDetail(ByVal projectId As Guid, ByVal olclientID As Integer, ByVal fromDate As Date, ByVal toDate As Date, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' Subquery T sums every transaction_items amount per invoice regardless of its type
            ' flags. Balance subtracts that sum from each invoice's amount before adding up:
            ' invoices of 1000 and 400, with items of 250 against the first and none against the
            ' second, give Balance 1150. Tax here adds tax_amount1 and tax_amount2, while the
            ' per-invoice list reads clc_total_tax instead.
            .CommandText = "SELECT " &
            " SUM(COALESCE(I.cap_amount,0)) as Cap," &
            " SUM(COALESCE(I.no_cap_amount,0)) as noCap," &
            " SUM(COALESCE(I.expense_amount,0))  +" &
            " SUM(COALESCE(I.expense_markup_amount,0)) as expenseAmount," &
            " SUM(COALESCE(I.clc_total_adjustment,0)) as Adjustment, " &
            " SUM(COALESCE(I.interest,0)) as Intrest," &
            " SUM(COALESCE(I.tax_amount1,0) + COALESCE(I.tax_amount2,0)) as Tax," &
            " SUM(COALESCE(I.invoice_amount,0)) as total, " &
            " SUM(COALESCE(I.invoice_amount,0) - COALESCE(Payments,0)) As Balance" &
            " FROM " &
            " invoice I" &
            " LEFT JOIN (SELECT invoice_id, SUM(ISNULL(amount, 0)) AS Payments" &
            " FROM transaction_items" &
            " GROUP BY invoice_id) T ON I.invoice_id = T.invoice_id " &
            " WHERE " &
            " I.project_id = @project_id AND " &
            " I.ol_client_id = @ol_client_id AND " &
            " I.invoice_date >= @fromDate AND " &
            " I.invoice_date <= @toDate AND " &
            " (I.flag_draft IS NULL OR I.flag_draft = 0)"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
            ' A Date argument left as Nothing is Date.MinValue in VB, which lies outside the range
            ' SqlDbType.DateTime accepts, so an unset start becomes a hundred years before now.
            ' Date.MaxValue as the end is likewise replaced with a hundred years ahead, so either
            ' open bound becomes effectively unlimited.
            If fromDate = Nothing Then
                fromDate = Date.Now.AddYears(-100)
            End If
            If toDate = Date.MaxValue Then
                toDate = Date.Now.AddYears(100)
            End If
            .Parameters.Add(New SqlParameter("@fromDate", SqlDbType.DateTime)).Value = fromDate
            .Parameters.Add(New SqlParameter("@toDate", SqlDbType.DateTime)).Value = toDate
        End With
        Dim pt As New DataTable("project invoices_total")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Inserts one invoice row from an Invoice object and returns ExecuteNonQuery's count of
    ''' affected rows, which is 1 when the insert succeeds. A rejected insert raises a SqlException
    ''' rather than returning 0.
    ''' </summary>
    Public Shared Function gf_CreateNewInvoice(ByVal newInvoice As Invoice, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' The column list and the VALUES list are positional. Adding a column means adding it
            ' at the same place in both lists and adding a matching parameter below. A placeholder
            ' with no parameter makes SQL Server demand that the variable be declared.
            .CommandText = "INSERT INTO invoice(invoice_id, project_id, contact_id, ol_client_id, create_date, modify_date, " & _
                                        "account_balance, flag_accounting_export, adjust_credit_payments, adjust_payments_received, adjust_refund_amount," & _
                                        " adjust_total_charges, cap_amount, credit_payment, expense_amount, expense_markup_amount, expense_tax_percent," & _
                                        " flag_finalized, flag_fully_paid, interest, invoice_amount, invoice_date, invoice_filename," & _
                                        " invoice_number, invoice_system_message, no_cap_amount, " & _
                                        " retainer_payment_from, payment_received, payment_terms," & _
                                        " retainer_payment_to, previous_balance, refund_amount," & _
                                        " remit_date, retainer_balance, retainer_refund," & _
                                        " tax_amount1, tax_amount2, terms, user_id, adjust_previous_balance, invoice_paid, " & _
                                        " invoice_remaining, principle_id, project_number, time_amount, service_tax_percent, created_by_id, modified_by_id," & _
                                        " clc_contact_name, clc_leader_name, clc_principle_name, clc_project_number, clc_project_name, invoice_method, " & _
                                        " clc_project_name_full, clc_total_adjustment, clc_total_tax, flag_draft, clc_balance_due, cutoff_date, clc_last_invoice_date, clc_last_invoice_amount, clc_due_date, clc_days_past_due, flag_selected_invoice, clc_total_adjustments," & _
                                        " qb_id, billoptexpmarkuptype, billoptexpmarkupvalue, qblinkid, clc_outstanding, invoice_title," & _
                                        " alt_invoice_number, flag_detaileddraft, flag_show_basic, flag_show_additional) " & _
                                        " VALUES ( @invoice_id, @project_id, @contact_id, @ol_client_id, @create_date, @modify_date, " & _
                                        "@account_balance, @flag_accounting_export, @adjust_credit_payments, @adjust_payments_received, @adjust_refund_amount," & _
                                        " @adjust_total_charges, @cap_amount, @credit_payment, @expense_amount, " & _
                                        "@expense_markup_amount, @expense_tax_percent," & _
                                        " @flag_finalized, @flag_fully_paid, @interest, @invoice_amount, @invoice_date, @invoice_filename," & _
                                        " @invoice_number, @invoice_system_message, @no_cap_amount, " & _
                                        " @retainer_payment_from, @payment_received," & _
                                        " @payment_terms, @retainer_payment_to, @previous_balance," & _
                                        " @refund_amount, @remit_date, @retainer_balance, @retainer_refund," & _
                                        " @tax_amount1, @tax_amount2, @terms, @user_id, @adjust_previous_balance, @invoice_paid, " & _
                                        " @invoice_remaining, @principle_id, @project_number, @time_amount, @service_tax_percent, @created_by_id, @modified_by_id," & _
                                        " @clc_contact_name, @clc_leader_name, @clc_principle_name, @clc_project_number, @clc_project_name," & _
                                        " @invoice_method, " & _
                                        " @clc_project_name_full, @clc_total_adjustment, @clc_total_tax, @flag_draft, @clc_balance_due, @cutoff_date, @clc_last_invoice_date, @clc_last_invoice_amount, @clc_due_date, @clc_days_past_due, @flag_selected_invoice, @clc_total_adjustments, @qb_id, @billoptexpmarkuptype, @billoptexpmarkupvalue, @qblinkid, @clc_outstanding, @invoice_title, @alt_invoice_number, @flag_detaileddraft, @flag_show_basic, @flag_show_additional)"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            ' invoice_id is the only value bound without a HasValue or empty check, so the Invoice
            ' must carry its id before this call.
            .Parameters.Add(New SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = newInvoice.invoice_id
            ' Each nullable property is sent as DBNull when it has no value and as its boxed value
            ' otherwise, so Nothing becomes SQL NULL rather than a default such as 0.
            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.project_id.HasValue, newInvoice.project_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.contact_id.HasValue, newInvoice.contact_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = If(newInvoice.ol_client_id.HasValue, newInvoice.ol_client_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = If(newInvoice.create_date.HasValue, newInvoice.create_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = If(newInvoice.modify_date.HasValue, newInvoice.modify_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@account_balance", SqlDbType.Decimal)).Value = If(newInvoice.account_balance.HasValue, newInvoice.account_balance, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_accounting_export", SqlDbType.Int)).Value = If(newInvoice.flag_accounting_export.HasValue, newInvoice.flag_accounting_export, DBNull.Value)
            .Parameters.Add(New SqlParameter("@adjust_credit_payments", SqlDbType.Decimal)).Value = If(newInvoice.adjust_credit_payments.HasValue, newInvoice.adjust_credit_payments, DBNull.Value)
            .Parameters.Add(New SqlParameter("@adjust_payments_received", SqlDbType.Decimal)).Value = If(newInvoice.adjust_credit_payments.HasValue, newInvoice.adjust_credit_payments, DBNull.Value)
            .Parameters.Add(New SqlParameter("@adjust_refund_amount", SqlDbType.Decimal)).Value = If(newInvoice.adjust_refund_amount.HasValue, newInvoice.adjust_refund_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@adjust_total_charges", SqlDbType.Decimal)).Value = If(newInvoice.adjust_total_charges.HasValue, newInvoice.adjust_total_charges, DBNull.Value)
            .Parameters.Add(New SqlParameter("@cap_amount", SqlDbType.Decimal)).Value = If(newInvoice.cap_amount.HasValue, newInvoice.cap_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@credit_payment", SqlDbType.Decimal)).Value = If(newInvoice.credit_payment.HasValue, newInvoice.credit_payment, DBNull.Value)
            .Parameters.Add(New SqlParameter("@expense_amount", SqlDbType.Decimal)).Value = If(newInvoice.expense_amount.HasValue, newInvoice.expense_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@expense_markup_amount", SqlDbType.Decimal)).Value = If(newInvoice.expense_markup_amount.HasValue, newInvoice.expense_markup_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@expense_tax_percent", SqlDbType.Decimal)).Value = If(newInvoice.expense_tax_percent.HasValue, newInvoice.expense_tax_percent, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_finalized", SqlDbType.Int)).Value = If(newInvoice.flag_finalized.HasValue, newInvoice.flag_finalized, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_fully_paid", SqlDbType.Int)).Value = If(newInvoice.flag_fully_paid.HasValue, newInvoice.flag_fully_paid, DBNull.Value)
            .Parameters.Add(New SqlParameter("@interest", SqlDbType.Decimal)).Value = If(newInvoice.interest.HasValue, newInvoice.interest, DBNull.Value)
            .Parameters.Add(New SqlParameter("@invoice_amount", SqlDbType.Decimal)).Value = If(newInvoice.invoice_amount.HasValue, newInvoice.invoice_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@invoice_date", SqlDbType.DateTime)).Value = If(newInvoice.invoice_date.HasValue, newInvoice.invoice_date, DBNull.Value)
            ' String properties treat Nothing and the empty string alike and store NULL, so an
            ' empty text is never written to these columns.
            .Parameters.Add(New SqlParameter("@invoice_filename", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.invoice_filename), DBNull.Value, newInvoice.invoice_filename)
            .Parameters.Add(New SqlParameter("@invoice_number", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.invoice_number), DBNull.Value, newInvoice.invoice_number)
            .Parameters.Add(New SqlParameter("@invoice_system_message", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.invoice_system_message), DBNull.Value, newInvoice.invoice_system_message)
            .Parameters.Add(New SqlParameter("@no_cap_amount", SqlDbType.Decimal)).Value = If(newInvoice.no_cap_amount.HasValue, newInvoice.no_cap_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@retainer_payment_from", SqlDbType.Decimal)).Value = If(newInvoice.retainer_payment_from.HasValue, newInvoice.retainer_payment_from, DBNull.Value)
            .Parameters.Add(New SqlParameter("@payment_received", SqlDbType.Decimal)).Value = If(newInvoice.payment_received.HasValue, newInvoice.payment_received, DBNull.Value)
            .Parameters.Add(New SqlParameter("@payment_terms", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.payment_terms.HasValue, newInvoice.payment_terms, DBNull.Value)
            .Parameters.Add(New SqlParameter("@retainer_payment_to", SqlDbType.Decimal)).Value = If(newInvoice.retainer_payment_to.HasValue, newInvoice.retainer_payment_to, DBNull.Value)
            .Parameters.Add(New SqlParameter("@previous_balance", SqlDbType.Decimal)).Value = If(newInvoice.previous_balance.HasValue, newInvoice.previous_balance, DBNull.Value)
            .Parameters.Add(New SqlParameter("@refund_amount", SqlDbType.Decimal)).Value = If(newInvoice.refund_amount.HasValue, newInvoice.refund_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@remit_date", SqlDbType.DateTime)).Value = If(newInvoice.remit_date.HasValue, newInvoice.remit_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@retainer_balance", SqlDbType.Decimal)).Value = If(newInvoice.retainer_balance.HasValue, newInvoice.retainer_balance, DBNull.Value)
            .Parameters.Add(New SqlParameter("@retainer_refund", SqlDbType.Decimal)).Value = If(newInvoice.retainer_refund.HasValue, newInvoice.retainer_refund, DBNull.Value)
            .Parameters.Add(New SqlParameter("@tax_amount1", SqlDbType.Decimal)).Value = If(newInvoice.tax_amount1.HasValue, newInvoice.tax_amount1, DBNull.Value)
            .Parameters.Add(New SqlParameter("@tax_amount2", SqlDbType.Decimal)).Value = If(newInvoice.tax_amount2.HasValue, newInvoice.tax_amount2, DBNull.Value)
            .Parameters.Add(New SqlParameter("@terms", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.terms.HasValue, newInvoice.terms, DBNull.Value)
            .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.user_id.HasValue, newInvoice.user_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@adjust_previous_balance", SqlDbType.Decimal)).Value = If(newInvoice.adjust_previous_balance.HasValue, newInvoice.adjust_previous_balance, DBNull.Value)
            .Parameters.Add(New SqlParameter("@invoice_paid", SqlDbType.Decimal)).Value = If(newInvoice.invoice_paid.HasValue, newInvoice.invoice_paid, DBNull.Value)
            .Parameters.Add(New SqlParameter("@invoice_remaining", SqlDbType.Decimal)).Value = If(newInvoice.invoice_remaining.HasValue, newInvoice.invoice_remaining, DBNull.Value)
            .Parameters.Add(New SqlParameter("@project_number", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.project_number), DBNull.Value, newInvoice.project_number)
            .Parameters.Add(New SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.principle_id.HasValue, newInvoice.principle_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@time_amount", SqlDbType.Decimal)).Value = If(newInvoice.time_amount.HasValue, newInvoice.time_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@service_tax_percent", SqlDbType.Decimal)).Value = If(newInvoice.service_tax_percent.HasValue, newInvoice.service_tax_percent, DBNull.Value)
            .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.created_by_id.HasValue, newInvoice.created_by_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = If(newInvoice.modified_by_id.HasValue, newInvoice.modified_by_id, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_contact_name", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.clc_contact_name), DBNull.Value, newInvoice.clc_contact_name)
            .Parameters.Add(New SqlParameter("@clc_leader_name", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.clc_leader_name), DBNull.Value, newInvoice.clc_leader_name)
            .Parameters.Add(New SqlParameter("@clc_principle_name", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.clc_principle_name), DBNull.Value, newInvoice.clc_principle_name)
            .Parameters.Add(New SqlParameter("@clc_project_number", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.clc_project_number), DBNull.Value, newInvoice.clc_project_number)
            .Parameters.Add(New SqlParameter("@clc_project_name", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.clc_project_name), DBNull.Value, newInvoice.clc_project_name)
            .Parameters.Add(New SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = If(String.IsNullOrEmpty(newInvoice.invoice_method), DBNull.Value, newInvoice.invoice_method)
            .Parameters.Add(New SqlParameter("@clc_project_name_full", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.clc_project_name_full), DBNull.Value, newInvoice.clc_project_name_full)
            .Parameters.Add(New SqlParameter("@clc_total_adjustment", SqlDbType.Decimal)).Value = If(newInvoice.clc_total_adjustment.HasValue, newInvoice.clc_total_adjustment, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_total_tax", SqlDbType.Decimal)).Value = If(newInvoice.clc_total_tax.HasValue, newInvoice.clc_total_tax, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_draft", SqlDbType.Int)).Value = If(newInvoice.flag_draft.HasValue, newInvoice.flag_draft, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_balance_due", SqlDbType.Decimal)).Value = If(newInvoice.clc_balance_due.HasValue, newInvoice.clc_balance_due, DBNull.Value)
            .Parameters.Add(New SqlParameter("@cutoff_date", SqlDbType.DateTime)).Value = If(newInvoice.cutoff_date.HasValue, newInvoice.cutoff_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_last_invoice_date", SqlDbType.DateTime)).Value = If(newInvoice.clc_last_invoice_date.HasValue, newInvoice.clc_last_invoice_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_last_invoice_amount", SqlDbType.Decimal)).Value = If(newInvoice.clc_last_invoice_amount.HasValue, newInvoice.clc_last_invoice_amount, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_due_date", SqlDbType.DateTime)).Value = If(newInvoice.clc_due_date.HasValue, newInvoice.clc_due_date, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_days_past_due", SqlDbType.Int)).Value = If(newInvoice.clc_days_past_due.HasValue, newInvoice.clc_days_past_due, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_selected_invoice", SqlDbType.Int)).Value = If(newInvoice.flag_selected_invoice.HasValue, newInvoice.flag_selected_invoice, DBNull.Value)
            .Parameters.Add(New SqlParameter("@clc_total_adjustments", SqlDbType.Decimal)).Value = If(newInvoice.clc_total_adjustments.HasValue, newInvoice.clc_total_adjustments, DBNull.Value)
            .Parameters.Add(New SqlParameter("@qb_id", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.qb_id), DBNull.Value, newInvoice.qb_id)
            .Parameters.Add(New SqlParameter("@billoptexpmarkuptype", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.billoptexpmarkuptype), DBNull.Value, newInvoice.billoptexpmarkuptype)
            .Parameters.Add(New SqlParameter("@billoptexpmarkupvalue", SqlDbType.NVarChar)).Value = If(newInvoice.billoptexpmarkupvalue.HasValue, newInvoice.billoptexpmarkupvalue, DBNull.Value)
            .Parameters.Add(New SqlParameter("@qblinkid", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.qblinkid), DBNull.Value, newInvoice.qblinkid)
            .Parameters.Add(New SqlParameter("@clc_outstanding", SqlDbType.Decimal)).Value = If(newInvoice.clc_outstanding.HasValue, newInvoice.clc_outstanding, DBNull.Value)
            .Parameters.Add(New SqlParameter("@invoice_title", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.invoice_title), DBNull.Value, newInvoice.invoice_title)
            .Parameters.Add(New SqlParameter("@alt_invoice_number", SqlDbType.NVarChar)).Value = If(String.IsNullOrEmpty(newInvoice.alt_invoice_number), DBNull.Value, newInvoice.alt_invoice_number)
            .Parameters.Add(New SqlParameter("@flag_detaileddraft", SqlDbType.Int)).Value = If(newInvoice.flag_detaileddraft.HasValue, newInvoice.flag_detaileddraft, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_show_basic", SqlDbType.Int)).Value = If(newInvoice.flag_show_basic.HasValue, newInvoice.flag_show_basic, DBNull.Value)
            .Parameters.Add(New SqlParameter("@flag_show_additional", SqlDbType.Int)).Value = If(newInvoice.flag_show_additional.HasValue, newInvoice.flag_show_additional, DBNull.Value)
            ' The command runs inside _trn, so a rollback of the caller's transaction also undoes
            ' this insert.
            Return .ExecuteNonQuery()
        End With
    End Function
    ''' <summary>
    ''' Updates one invoice row matched by invoice_id and returns the number of rows affected, which
    ''' is 0 when no invoice has that id. With updatefields empty, the SET clause and parameters are
    ''' built by reflection from the Invoice's non-empty properties. With a field list, the command
    ''' is handed to TypeHelper.gf_InitilizeUpdateCommand along with the table name, that list, the
    ''' key column name and the invoice.
    ''' </summary>
    Public Shared Function gf_UpdateInvoice(ByVal _inv As Invoice, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction, Optional ByVal updatefields As String = "") As Integer
        Dim _cmd As SqlCommand = _con.CreateCommand
        _cmd.Parameters.Clear()
        _cmd.CommandType = CommandType.Text
        _cmd.Transaction = _trn
        If updatefields = "" Then
            ' lf_BuildUpdateQuery must run first. It sets the command text and returns the names
            ' of the columns it put in SET, and lf_AddInvoiceParameters creates parameters for
            ' exactly those names, so placeholders and parameters match. Properties that are
            ' Nothing or empty are left out, so this path leaves such columns unchanged rather
            ' than clearing them.
            Dim fields As String = lf_BuildUpdateQuery(_cmd, _inv)
            lf_AddInvoiceParameters(_cmd, _inv, fields)
        Else
            TypeHelper.gf_InitilizeUpdateCommand(_cmd, "invoice", updatefields, "invoice_id", _inv)
        End If
        ' ExecuteNonQuery returns the affected row count. The command runs in _trn, so a rollback
        ' by the caller undoes the update.
        Return _cmd.ExecuteNonQuery()
    End Function
    ''' <summary>
    ''' Builds an UPDATE statement for the invoice table into _cmd.CommandText and returns the
    ''' comma-separated names of the columns it included. Each listed name is looked up as a public
    ''' property of the Invoice. A name with no matching property is skipped, and so is a property
    ''' whose value is Nothing or whose text is empty.
    ''' </summary>
    Public Shared Function lf_BuildUpdateQuery(ByRef _cmd As SqlCommand, ByVal _inv As Invoice) As String
        Dim aType As Type = _inv.GetType()
        Dim pTempValue As Object
        ' Splitting on commas leaves leading spaces on most names, which is why every use below
        ' calls Trim. This list ends at invoice_title, so alt_invoice_number, flag_detaileddraft,
        ' flag_show_basic and flag_show_additional, which the insert writes, are not set by this
        ' path.
        Dim strArrayFields As String() = ("invoice_id, project_id, contact_id, ol_client_id, create_date, modify_date, account_balance, flag_accounting_export, adjust_credit_payments, adjust_payments_received, adjust_refund_amount, adjust_total_charges, cap_amount, credit_payment, expense_amount, expense_markup_amount, expense_tax_percent, flag_finalized, flag_fully_paid, interest, invoice_amount, invoice_date, invoice_filename, invoice_number, invoice_system_message, no_cap_amount, " & _
                                        " retainer_payment_from, payment_received, payment_terms," & _
                                        " retainer_payment_to, previous_balance, refund_amount," & _
                                        " remit_date, retainer_balance, retainer_refund," & _
                                        " tax_amount1, tax_amount2, terms, user_id, adjust_previous_balance, invoice_paid, " & _
                                        " invoice_remaining, principle_id, project_number, time_amount, service_tax_percent, created_by_id, modified_by_id," & _
                                        " clc_contact_name, clc_leader_name, clc_principle_name, clc_project_number, clc_project_name, invoice_method, " & _
                                        " clc_project_name_full, clc_total_adjustment, clc_total_tax, flag_draft, clc_balance_due, cutoff_date, clc_last_invoice_date, clc_last_invoice_amount, clc_due_date, clc_days_past_due, flag_selected_invoice, clc_total_adjustments," & _
                                        " qb_id, billoptexpmarkuptype, billoptexpmarkupvalue, qblinkid, clc_outstanding,invoice_title").Split(","c)
        Dim pTempQuery As New StringBuilder("Update invoice set ")
        Dim strFields As New StringBuilder("")
        Dim cnt As Integer = 0
        For Each pName As String In strArrayFields
            cnt += 1
            Dim propery As PropertyInfo = aType.GetProperty(pName.Trim())
            If propery IsNot Nothing Then
                pTempValue = propery.GetValue(_inv, Nothing)
                ' A value is included when it is not Nothing and its ToString is not empty.
                ' Numeric zero ("0") and False are therefore written, while an unset nullable or
                ' an empty string leaves the column as stored.
                If Not pTempValue Is Nothing AndAlso Not String.IsNullOrEmpty(pTempValue.ToString()) Then
                    ' Tracing a case where only invoice_id and invoice_amount are set: the builder
                    ' holds "Update invoice set invoice_id=@invoice_id
                    ' ,invoice_amount=@invoice_amount ," and strFields holds
                    ' "invoice_id,invoice_amount,". invoice_id itself lands in the SET list,
                    ' assigning the key its own value.
                    pTempQuery.Append(pName.Trim() & "=@" & pName.Trim() & " ,")
                    strFields.Append(pName.Trim() & ",")
                End If
            End If
        Next
        ' Only the last character is examined, and a trailing comma there becomes a space. Once
        ' the WHERE clause is added, the example above ends "...,invoice_amount=@invoice_amount
        ' where invoice_id=@invoice_id", and the field list likewise ends in a space instead of a
        ' comma.
        pTempQuery.Replace(",", " ", pTempQuery.Length - 1, 1)
        strFields.Replace(",", " ", strFields.Length - 1, 1)
        ' The WHERE placeholder depends on invoice_id being among the returned fields, since
        ' lf_AddInvoiceParameters creates parameters only for the names passed to it.
        pTempQuery.Append(" where invoice_id=@invoice_id")
        _cmd.CommandText = pTempQuery.ToString
        ' The returned string is passed as _fields to lf_AddInvoiceParameters, and it controls
        ' which parameters that method creates.
        Return strFields.ToString

    End Function
    ''' <summary>
    ''' Adds one typed parameter per listed Invoice property to _cmd, named @ followed by the
    ''' property name, after clearing any parameters the command already had. It returns 1 whatever
    ''' it added.
    ''' </summary>
    Public Shared Function lf_AddInvoiceParameters(ByRef _cmd As SqlCommand, ByVal _inv As Invoice, ByVal _fields As String) As Integer
        Dim _fi As Reflection.PropertyInfo

        Dim aType As Type = _inv.GetType()
        Dim strArrayFields As String = "invoice_id, project_id, contact_id, ol_client_id, create_date, modify_date, account_balance, flag_accounting_export, adjust_credit_payments, adjust_payments_received, adjust_refund_amount, adjust_total_charges, cap_amount, credit_payment, expense_amount, expense_markup_amount, expense_tax_percent, flag_finalized, flag_fully_paid, interest, invoice_amount, invoice_date, invoice_filename, invoice_number, invoice_system_message, no_cap_amount, " & _
                                        " retainer_payment_from, payment_received, payment_terms," & _
                                        " retainer_payment_to, previous_balance, refund_amount," & _
                                        " remit_date, retainer_balance, retainer_refund," & _
                                        " tax_amount1, tax_amount2, terms, user_id, adjust_previous_balance, invoice_paid, " & _
                                        " invoice_remaining, principle_id, project_number, time_amount, service_tax_percent, created_by_id, modified_by_id," & _
                                        " clc_contact_name, clc_leader_name, clc_principle_name, clc_project_number, clc_project_name, invoice_method, " & _
                                        " clc_project_name_full, clc_total_adjustment, clc_total_tax, flag_draft, clc_balance_due, cutoff_date, clc_last_invoice_date, clc_last_invoice_amount, clc_due_date, clc_days_past_due, flag_selected_invoice, clc_total_adjustments," & _
                                        " qb_id, billoptexpmarkuptype, billoptexpmarkupvalue, qblinkid, clc_outstanding,invoice_title"
        ' When a field list is given, it replaces the full default list, so only those names get
        ' parameters. An empty or Nothing list falls back to every column the update builder
        ' knows.
        If Not String.IsNullOrEmpty(_fields) Then
            strArrayFields = _fields
        End If
        Dim _prfields As String() = strArrayFields.Split(","c)
        ' _prmsqltype and tempvalue live outside the loop and are passed ByRef, so whatever one
        ' property leaves in them is what the next property starts from.
        Dim _prmsqltype As SqlDbType = SqlDbType.Variant
        _cmd.Parameters.Clear()
        Dim tempvalue As Object = Nothing
        Dim parm As New SqlParameter
        For Each pName2 As String In _prfields
            ' Names are trimmed before lookup because the list carries spaces after the commas.
            ' GetProperty matches case-sensitively, so a name that differs from the property only
            ' in case gets no parameter.
            _fi = aType.GetProperty(pName2.Trim())
            If Not _fi Is Nothing Then
                lf_SetPrmSQlTypeAndValue(_inv, _fi, _prmsqltype, tempvalue)
                parm = New SqlParameter
                parm.SqlDbType = _prmsqltype
                parm.ParameterName = "@" & pName2.Trim()
                parm.Value = tempvalue
                _cmd.Parameters.Add(parm)
            End If
        Next

        Return 1
    End Function
    ''' <summary>
    ''' Picks a SqlDbType from the property's declared type and reads its value from the Invoice,
    ''' turning Nothing and empty strings into DBNull. When no branch matches, the type keeps what
    ''' the caller passed in, which in lf_AddInvoiceParameters is the previous property's type. The
    ''' value is still read from the current property. Only when that carried-over type is still
    ''' Variant is the value left unchanged.
    ''' </summary>
    Private Shared Sub lf_SetPrmSQlTypeAndValue(ByVal _inv As Invoice, ByVal _pr As PropertyInfo, ByRef _prmsqltype As SqlDbType, ByRef _prmvalue As Object)
        Dim _temp As Object
        ' Testing FullName with Contains also catches nullable types, whose full name embeds the
        ' underlying type, so an Integer? property maps to Int just as an Integer does.
        If _pr.PropertyType.FullName.Contains("System.Int32") Then
            _prmsqltype = SqlDbType.Int
            _temp = _pr.GetValue(_inv, Nothing)
        ElseIf _pr.PropertyType.FullName.Contains("System.Guid") Then
            _prmsqltype = SqlDbType.UniqueIdentifier
        ElseIf _pr.PropertyType.FullName.Contains("System.DateTime") Then
            _prmsqltype = SqlDbType.DateTime

        ElseIf _pr.PropertyType.FullName.Contains("System.Double") Then
            _prmsqltype = SqlDbType.Decimal
        ElseIf _pr.PropertyType.FullName.Contains("System.String") Then
            _prmsqltype = SqlDbType.NVarChar
        End If
        ' The value is read for every property, whichever branch chose the type.
        _temp = _pr.GetValue(_inv, Nothing)
        ' Strings follow the insert's rule, so Nothing or empty text becomes DBNull.
        If _prmsqltype = SqlDbType.NVarChar Then
            If _temp Is Nothing OrElse String.IsNullOrEmpty(_temp.ToString()) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _temp
            End If
        ElseIf _prmsqltype <> SqlDbType.Variant Then
            If _temp Is Nothing Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _temp
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lists finalized invoices in the date range for a billing history screen, with the remaining
    ''' amount and the paid and export flags. Optional filters narrow it by contact, method,
    ''' principle, project, leader, invoice number, company, department, amount range, payment state
    ''' and export state. ol_client_id is fixed to 1 in the SQL.
    ''' </summary>
    Public Shared Function gf_GetBillingHistory(ByVal projectID As Guid?, ByVal fromdate As Date, ByVal todate As Date, ByVal clientid As Guid?, ByVal principleid As Guid?, ByVal invmethod As String, ByVal exported As Int16, ByVal paymentType As Int16, ByVal valueFrom As Int64, ByVal valueTo As Int64, ByVal leaderId As Guid?, ByVal department As String, ByVal _invoiceNumber As String, ByVal _clientCompany As String, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        Dim _cmd As SqlCommand = _con.CreateCommand
        With _cmd
            ' INVREM keeps invoice_remaining when it is positive and shows 0 for zero, negative or
            ' NULL, so an overpaid invoice shows nothing left to pay. FLAG turns a NULL fully-paid
            ' flag into 0, while the raw flag_fully_paid is also returned. Lock Icon is the text
            ' 'Locked' for exported invoices and an empty string otherwise, unlike the '1' or NULL
            ' of the project invoice list.
            .CommandText = "SELECT " & _
                                " I.invoice_id, I.invoice_date, I.invoice_number, I.invoice_method, " & _
                                " P.project_number, P.project_name, P.project_id,P.principle_id,P.project_leader_id, C.contact_id, C.contact_name, I.invoice_amount AS 'AMT', " & _
                                " CASE WHEN I.invoice_remaining > 0 THEN I.invoice_remaining WHEN I.invoice_remaining = -0 THEN 0 ELSE 0 END AS 'INVREM', " & _
                                " COALESCE(I.flag_fully_paid,0) AS FLAG, " & _
                                " CASE WHEN I.flag_accounting_export = 1 THEN 'Locked' ELSE '' END AS 'Lock Icon', " & _
                                " I.flag_fully_paid, I.clc_leader_name " & _
                                " FROM " & _
                                " invoice I " & _
                                " LEFT  JOIN project P " & _
                                " ON I.project_id = P.project_id " & _
                                " LEFT  JOIN contact C " & _
                                " ON I.contact_id = C.contact_id " & _
                                " WHERE " & _
                                " I.ol_client_id = 1 AND " & _
                                " I.flag_finalized = 1 AND " & _
                                " I.invoice_date BETWEEN @frmDate AND @toDate"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@frmDate", SqlDbType.DateTime)).Value = fromdate
            .Parameters.Add(New SqlParameter("@toDate", SqlDbType.DateTime)).Value = todate
            If clientid.HasValue Then
                _cmd.CommandText &= " AND	c.contact_id = @contact_id"
                .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid
            End If
            If Not String.IsNullOrEmpty(invmethod) Then
                _cmd.CommandText &= " AND	I.invoice_method = @invoice_method"
                .Parameters.Add(New SqlParameter("@invoice_method", SqlDbType.VarChar)).Value = invmethod
            End If

            If principleid.HasValue Then
                _cmd.CommandText &= " AND	I.principle_id = @principle_id"
                .Parameters.Add(New SqlParameter("@principle_id", SqlDbType.UniqueIdentifier)).Value = principleid
            End If
            If projectID.HasValue Then
                _cmd.CommandText &= " AND	P.project_id = @project_id"
                .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectID
            End If
            If leaderId.HasValue Then
                _cmd.CommandText &= " AND	P.project_leader_id = @leader_id"
                .Parameters.Add(New SqlParameter("@leader_id", SqlDbType.UniqueIdentifier)).Value = leaderId
            End If
            ' The invoice number must match exactly, so a partial number finds nothing.
            If Not String.IsNullOrEmpty(_invoiceNumber) Then
                _cmd.CommandText &= " AND	I.invoice_number = @invoice_number"
                .Parameters.Add(New SqlParameter("@invoice_number", SqlDbType.VarChar)).Value = _invoiceNumber
            End If
            If Not String.IsNullOrEmpty(_clientCompany) Then
                _cmd.CommandText &= " AND	C.company_name = @company_name"
                .Parameters.Add(New SqlParameter("@company_name", SqlDbType.VarChar)).Value = _clientCompany
            End If
            If Not String.IsNullOrEmpty(department) Then
                _cmd.CommandText &= " AND	P.department = @department"
                .Parameters.Add(New SqlParameter("@department", SqlDbType.VarChar)).Value = department
            End If
            ' The amount range applies only when valueTo is at least 1 and valueFrom is not
            ' negative, and both bounds are inclusive. valueFrom 100 with valueTo 500 keeps
            ' invoices from 100 to 500, while valueTo 0 turns the filter off, so passing 0 and 0
            ' means no limit. The Int64 arguments are bound as Int parameters.
            If valueTo >= 1 And valueFrom >= 0 And valueFrom.ToString IsNot Nothing Then
                _cmd.CommandText &= " AND	I.invoice_amount >= @valueFrom AND I.invoice_amount <= @valueTo"
                .Parameters.Add(New SqlParameter("@valueFrom", SqlDbType.Int)).Value = valueFrom
                .Parameters.Add(New SqlParameter("@valueTo", SqlDbType.Int)).Value = valueTo
            End If
            ' paymentType 1 keeps invoices not fully paid (flag NULL or 0), and 2 keeps fully paid
            ' ones. A value of 0, or any other value, keeps both.
            Select Case paymentType
                Case 1
                    _cmd.CommandText &= " AND	(I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) "
                Case 2
                    _cmd.CommandText &= " AND	I.flag_fully_paid = 1 "
                Case 0
                    'case for In invoice page history_all
            End Select
            ' exported works the same way on flag_accounting_export. 1 keeps exported invoices,
            ' and 2 keeps unexported ones, including those with a NULL flag. A value of 0, or any
            ' other value, applies no condition.
            Select Case exported
                Case 1
                    _cmd.CommandText &= "	AND	I.flag_accounting_export = 1 "
                Case 2
                    _cmd.CommandText &= "	AND	(I.flag_accounting_export IS NULL OR I.flag_accounting_export = 0) "
                Case 0

            End Select
        End With
        ' ORDER BY is added after the With block so it follows every condition appended above.
        _cmd.CommandText &= " ORDER BY I.invoice_date DESC  "
        Dim pt As New DataTable("Project History")
        Dim _da As New SqlDataAdapter(_cmd)
        _da.Fill(pt)
        Return pt
    End Function
    ''' <summary>
    ''' Deletes an invoice only when no payments or credits are tied to it. It returns False after
    ''' showing a message when one is found, and True after calling Invoice.deleteAnyInvoice. Its
    ''' connection comes from the session's cnGlobal entry rather than a passed connection, and no
    ''' transaction spans the checks, the unlinking and the delete.
    ''' </summary>
    Public Shared Function gf_DeleteInvoice(ByVal pInvID As String, ByVal pProjID As String)
        'Check to see whether any payments have been applied against this invoice.
        '            If so, return and give a warning.
        Dim safeInvID As String = If(pInvID, "").Replace("'", "''")
        ' First check: any transaction item applied directly to the invoice through invoice_id.
        Dim strSql As String = "SELECT COUNT(TI.trans_id) FROM transaction_items ti WHERE ti.invoice_id = '" & safeInvID & "'"
        Dim _return As Double
        Dim result As String = mdlData.gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
        ' The scalar comes back as a string and is compared numerically. Each later check runs
        ' only when the previous one found nothing.
        If result = 0 Then
            ' Second check: positive items that point at this invoice only through invoice_id_on,
            ' have no invoice_id, and are not retainer payments-to. A NULL
            ' flag_retainer_payment_to fails the <> 1 test under SQL's NULL rules, so such rows
            ' are not counted.
            strSql = "SELECT COUNT(TI.trans_id) FROM transaction_items ti WHERE ti.invoice_id_on = '" & safeInvID & "' AND ti.invoice_id IS NULL "
            strSql &= "AND flag_retainer_payment_to <> 1 AND amount > 0;"
            result = mdlData.gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
        End If
        If result = 0 Then
            ' Third check: the invoice's credit_payment, negated, when any transaction item points
            ' at it through invoice_id_on. A credit_payment of -50 yields 50, which blocks the
            ' delete. A credit_payment of 0, NULL or a positive value yields 0 or less and lets
            ' the delete go ahead. With no matching item the query returns no row.
            strSql = "SELECT ISNULL(credit_payment, 0) * -1 AS CP FROM invoice I INNER JOIN transaction_items TT ON I.invoice_id = TT.invoice_id_on WHERE invoice_id = '" & safeInvID & "'"
            result = mdlData.gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
        End If
        ' An empty scalar result, as when the third query finds no row, is treated as 0.
        If result = String.Empty Then result = 0
        ' A positive result from whichever query ran last means something is applied to the
        ' invoice.
        If result > 0 Then
            _return = 1
        Else
            'No payments applied. But ensure er remove any credits that have been applied against this invoice.
            'so clear anything in transaction_item.invoice_id_on that is pointing to this invoice 
            strSql = "UPDATE transaction_items SET invoice_id_on = NULL WHERE invoice_id_on = '" & safeInvID & "'"
            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSql)
            _return = 0
        End If
        ' Alert.Show receives the warning text and the method returns False without deleting.
        ' Nothing was changed in this case, because the unlinking runs only in the other branch.
        If _return > 0 Then
            Alert.Show("Payments have been applied against this invoice." & vbCr & "You must first delete the payments before this invoice can be deleted.")
            Return False
        End If

        ' The delete itself goes to Invoice.deleteAnyInvoice with the ids as passed in and the
        ' session's gs_ol_client value converted to text.
        Invoice.deleteAnyInvoice(pInvID, pProjID, HttpContext.Current.Session("gs_ol_client").ToString, False)
        Return True
    End Function
    ''' <summary>
    ''' Recomputes the invoiced and actual totals of each phase of a project and saves each phase
    ''' through project_phase.Update_project_phase, with the pending invoice_bill fee and percent
    ''' set to 0. It reads through mdlData on the session connection and returns True on every path.
    ''' </summary>
    Public Shared Function fp_UpdatePhaseCals(ByVal pProjID As String) As Boolean
        Dim _nat As New SQLNative
        Dim dt As New DataTable
        Dim strSQL As String
        Dim pPhaseObject As New project_phase

        ' The subquery adds time_expense totals per phase for slips whose completion image
        ' contains slip_billed. The LEFT JOIN keeps phases with no billed slips, and ISNULL gives
        ' them a total of 0. The project id is embedded as text with single quotes doubled.
        strSQL = "SELECT ISNULL(t.total, 0) as total, pp.* " & _
                 "From project_phase pp LEFT JOIN (SELECT SUM(ISNULL(total,0)) as total, phase_id from time_expense where completion_image LIKE '%slip_billed%' group by phase_id) t ON pp.project_phase_id = t.phase_id " & _
                 "where pp.project_id = '" & If(pProjID, "").Replace("'", "''") & "'"
        dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        ' A Nothing table from the helper ends the method with True and no updates.
        If dt Is Nothing Then Return True
        For Each dr As DataRow In dt.Rows
            ' The invoiced amount starts from the phase's stored clc_invoiced_fees_fixed and then
            ' adds the pending invoice_bill_fees, so a stored 1000 plus a pending 250 gives 1250.
            ' When the stored value is not numeric but the pending one is, the running value is
            ' set to 0 first so the addition has a number to start from.
            If IsNumeric(dr.Item("clc_invoiced_fees_fixed")) Then
                pPhaseObject.clc_invoiced_fees_fixed = dr.Item("clc_invoiced_fees_fixed")
            End If
            If IsNumeric(dr.Item("invoice_bill_fees")) Then
                If Not IsNumeric(pPhaseObject.clc_invoiced_fees_fixed) Then pPhaseObject.clc_invoiced_fees_fixed = 0
                pPhaseObject.clc_invoiced_fees_fixed += dr.Item("invoice_bill_fees")
            End If
            '2)Invoiced % = Invoiced $ / Budgeted $
            If IsNumeric(dr.Item("budget_fees_fixed") & "") Then
                ' The percent is a fraction, not a value times 100, so 1250 invoiced against a
                ' budget of 5000 stores 0.25. It is computed only when budget_fees_fixed is
                ' numeric.
                pPhaseObject.clc_invoiced_percent = pPhaseObject.clc_invoiced_fees_fixed / dr.Item("budget_fees_fixed")
            End If
            If IsNumeric(dr.Item("total") & "") Then
                ' The billed slip total is added to the stored clc_actual_percent_cap, which
                ' counts as 0 when it is not numeric, so a stored 200 and billed slips of 300 give
                ' 500. IIf evaluates both branches, and here both are plain column reads.
                pPhaseObject.clc_actual_percent_cap = IIf(IsNumeric(dr.Item("clc_actual_percent_cap") & ""), dr.Item("clc_actual_percent_cap"), 0) + dr.Item("total")
            End If
            ' The update is handed 0 for the pending fee and percent after their values were
            ' folded into the invoiced figures above.
            pPhaseObject.invoice_bill_fees = 0
            pPhaseObject.invoice_bill_percent = 0
            ' One project_phase object is reused for every row, and the save passes the row's own
            ' project_phase_id, so the target phase comes from the data row rather than from the
            ' object.
            pPhaseObject.Update_project_phase(dr.Item("project_phase_id"), False)

            ' The three computed fields are reset to 0 so the next phase does not start from this
            ' phase's figures. Without the reset, a phase whose stored invoiced value is not
            ' numeric would inherit the previous phase's total.
            pPhaseObject.clc_invoiced_fees_fixed = 0
            pPhaseObject.clc_invoiced_percent = 0
            pPhaseObject.clc_actual_percent_cap = 0
        Next

        Return True

    End Function

End Class

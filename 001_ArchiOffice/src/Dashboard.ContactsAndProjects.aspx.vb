' Fills the dashboard's contacts, projects and project-performance grids for the user in
' Session("gs_user_id"), each from a SQL string built in the shared field f_sql. Every loader
' passes its requested order through fp_SortExpression and stores the unordered query in Session
' under its own key, with the first column aliased as ID. It then appends ORDER BY, binds the
' paged result and appends "grid:order" to hndGrdSortExp. The two performance loaders add
' principal, department and status filters by repeatedly rewriting WHERECLAUSE and INNERJOIN
' markers in the query text before the markers are finally resolved.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Dashboard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns orderBy only when the whole string is a comma-separated list of terms made of word
    ''' characters, dots and square brackets, each optionally followed by ASC or DESC (any case);
    ''' Nothing or anything else yields defaultOrder. For example "P.project_name desc, [x]" passes
    ''' unchanged, while "name; x" or "name)" falls back to the default.
    ''' </summary>
    Private Shared Function fp_SortExpression(ByVal orderBy As String, ByVal defaultOrder As String) As String
        Const sortTerm As String = "[\w\.\[\]]+(\s+(ASC|DESC))?"
        ' The ^ and $ anchors make the pattern cover the entire string, so a valid term followed
        ' by any other text still fails the match.
        If orderBy Is Nothing OrElse Not Regex.IsMatch(orderBy, "^\s*" & sortTerm & "(\s*,\s*" & sortTerm & ")*\s*$", RegexOptions.IgnoreCase) Then
            Return defaultOrder
        End If
        Return orderBy
    End Function

    ''' <summary>
    ''' Loads the contacts linked to the current user through user_contact into grid_Contacts and
    ''' shows divInfoContacts only when no rows come back.
    ''' </summary>
    Private Sub fp_GetContacts(Optional ByVal orderBy As String = "contact_name ASC")
        orderBy = fp_SortExpression(orderBy, "contact_name ASC")
        Dim ld_Table As New DataTable
        Try

            ' DISTINCT collapses the duplicate contact rows that appear when the user has more
            ' than one user_contact row for the same contact; quotes in the user id are doubled so
            ' they stay inside the SQL literal.
            f_sql = "SELECT DISTINCT contact.contact_id, contact.contact_name,contact.company_name " _
                        & "FROM contact INNER JOIN user_contact ON contact.contact_id= user_contact.contact_id " _
                        & "WHERE  user_contact.user_id='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "'"

            ' The Session copy is taken before ORDER BY is appended, and its first column is
            ' renamed to ID by an exact text match on the SELECT clause.
            System.Web.HttpContext.Current.Session("grid_Contacts_SQL") = f_sql.Replace("SELECT DISTINCT contact.contact_id", "SELECT DISTINCT contact.contact_id as ID")

            f_sql &= " ORDER BY " & orderBy

            grid_Contacts.DataSource = Nothing
            ' Rebinding from the grid's current PageIndex shows the requested page, and DataSource
            ' is cleared first so that a failed query does not rebind the previous table.
            ld_Table = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), f_sql, grid_Contacts.PageIndex, 4, Session("MaximumRecords"), True)
            grid_Contacts.DataSource = ld_Table
            grid_Contacts.DataBind()

            If ld_Table.Rows.Count > 0 Then
                divInfoContacts.Style.Add("display", "none")
            Else
                divInfoContacts.Style.Add("display", "block")
            End If
            ' Each call appends another entry rather than replacing one, so the hidden field
            ' accumulates every grid's sort order for the request.
            hndGrdSortExp.Value &= ",grid_Contacts:" & orderBy
        Catch ex As Exception
        Finally
            ld_Table = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lists active projects in which the user is an active member (ol_client_id 1), with the type
    ''' description; the LEFT JOIN keeps projects that have no matching type row, showing an empty
    ''' description.
    ''' </summary>
    Private Sub fp_GetProjects(Optional ByVal orderBy As String = "P.project_number ASC")
        orderBy = fp_SortExpression(orderBy, "P.project_number ASC")
        Dim ld_Table As New DataTable

        Try

            f_sql = "SELECT P.project_id,P.project_number, P.project_name,v.description " _
                & "FROM Project P LEFT JOIN value_lists_values V on P.project_type_id=V.vl_values_id " _
                & "INNER JOIN project_member PM ON PM.project_id = P.project_id " _
                & "WHERE 	PM.user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND " _
                & "PM.ol_client_id = 1 AND " _
                & "PM.flag_active =1 AND P.status = 'Active'"


            ' Saved before "order By" is added, with project_id aliased to ID by replacing the
            ' exact SELECT text.
            Session("grid_Projects_SQL") = f_sql.Replace("SELECT P.project_id", "SELECT P.project_id as ID")

            f_sql &= "order By " & orderBy

            grid_Projects.DataSource = Nothing
            ld_Table = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), f_sql, grid_Projects.PageIndex, 4, Session("MaximumRecords"), True)
            grid_Projects.DataSource = ld_Table
            grid_Projects.DataBind()
            ' Unlike the contacts loader, this entry is recorded before the empty-result message
            ' is toggled; the order has no effect on the result.
            hndGrdSortExp.Value &= ",grid_Projects:" & orderBy

            If ld_Table.Rows.Count > 0 Then
                divInfoProjects.Style.Add("display", "none")
            Else
                divInfoProjects.Style.Add("display", "block")
            End If

        Catch ex As Exception
        Finally
            ld_Table = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Computes cash profitability per active billable project and fills grid_project_performance
    ''' plus the cost, payment, profit and margin total labels. It runs only for the ENTERPRISE
    ''' product flavor, and only when the user holds the projects quick-view right.
    ''' </summary>
    Private Sub fp_GetProjectsPerformance(Optional ByVal orderBy As String = "iProfitCash")
        orderBy = fp_SortExpression(orderBy, "iProfitCash")


        Dim ls_Selected As String 'Contact
        Dim ls_SelectedDept As String
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "ENTERPRISE" Then   'If enterprise
            ' Without the right, the checkbox is unchecked and its client click shows the security
            ' message and returns false, which cancels the click in the browser, so the grid is
            ' never loaded.
            If Not Security.gf_GetOneSecurity(Security.SecModules.Projects, "access_general_quickview") Then
                chkProjectsPerformance.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Access General Tab / Quick View','Project'); return false;")
                chkProjectsPerformance.Checked = False
                Exit Sub
            Else
                If Page.IsPostBack Then  'Redraw the chart based on the selected Head Client
                End If
            End If
        Else
            ' Every other product flavor leaves the grid and labels untouched.
            Exit Sub
        End If

        Dim ld_Table As New DataTable
        Try

            ' Per project, tax is the sum of both invoice tax fields, cost is cost_rate times
            ' hours over time entries not marked INCOMPLETE, and cash sums Payment and
            ' Overpayment, subtracts Refund, and counts Retainer when it is flagged as paid from a
            ' retainer and is not a retainer refund. Profit is cash minus cost minus tax, and
            ' iPctProfitCash is 1 minus cost/(cash minus tax), or 0 when cash is 0. For example,
            ' cash 1000, tax 100 and cost 450 give a profit of 450 and 1 - 450/900 = 0.5.
            ' INNERJOIN and WHERECLAUSE are markers that are rewritten later.
            f_sql = "Select  * from (  select p.project_id, " _
 & " p.project_name,isnull(a.ld_taxamount,0) as ld_taxamount,isnull(b.iTotalCost,0)as iTotalCost,isnull(c.iNetAmountCash,0) as iNetAmountCash" _
 & " ,(isnull(c.iNetAmountCash,0)-isnull(b.iTotalCost,0)-isnull(a.ld_taxamount,0))as iProfitCash ," _
& " (((case when isnull(c.iNetAmountCash,0)=0 then 1 else isnull(b.iTotalCost,0) / ( isnull(c.iNetAmountCash,0) - isnull(a.ld_taxamount,0))  end)-1)*-1) as iPctProfitCash" _
& " from project p" _
  & "             Left Join (SELECT project_id as projectID, SUM(ISNULL(tax_amount1, 0))+ SUM(ISNULL(tax_amount2, 0)) As ld_taxamount from invoice " _
  & " group by project_id) " _
  & " a  on p.project_id=a.projectID" _
  & "             Left Join  (SELECT project_id as projectID, SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) as iTotalCost from time_expense where completion_image not like '%INCOMPLETE%' group by project_id ) b" _
  & " on p.project_id=b.projectID" _
  & "            Left Join (SELECT T.project_id as projectID,SUM (ROUND( CASE WHEN T.trans_type = 'Payment' THEN T.amount WHEN T.trans_type = 'Overpayment' THEN T.amount WHEN T.trans_type = 'Refund' THEN T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL END ,2)) AS iNetAmountCash FROM  [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE   T.ol_client_id = 1 " _
  & "group by t.project_id ) c" _
  & " on p.project_id=c.projectID INNERJOIN WHERECLAUSE P.status = 'Active' AND ISNULL(flag_billable,0) = 1) t "


            'Filter query
            If (Request(postEventSourceID) IsNot Nothing AndAlso (Request(postEventSourceID).Equals("btnSaveFilters"))) _
        OrElse ViewState("DashBoard_HasFiltersSaved") Then

                'Principal
                If chkPrincipalPP.SelectedItem IsNot Nothing Then
                    ' Builds a quoted, comma-separated IN list from the checked principals'
                    ' values, for example "'3','8'", doubling any embedded quotes.
                    ls_Selected = ""
                    For Each item In chkPrincipalPP.Items
                        If item.Selected = True Then
                            If ls_Selected = "" Then
                                ls_Selected &= "'" & Replace(item.Value, "'", "''") & "'"
                            Else
                                ls_Selected &= ",'" & Replace(item.Value, "'", "''") & "'"
                            End If
                        End If
                    Next
                    ' The replacement puts WHERECLAUSE back in front of the new condition, so
                    ' later filters can be chained the same way and the conditions stay joined by
                    ' AND ahead of the status test.
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.principle_id  IN(" & ls_Selected & " ) AND")

                End If
                'Department
                If chkDepartment.SelectedItem IsNot Nothing Then
                    ls_SelectedDept = ""
                    For Each item In chkDepartment.Items
                        If item.Selected = True Then
                            If ls_SelectedDept = "" Then
                                ' The department filter uses each item's Text rather than its
                                ' Value, because it matches against P.department.
                                ls_SelectedDept &= "'" & Replace(item.text, "'", "''") & "'"
                            Else
                                ls_SelectedDept &= ",'" & Replace(item.text, "'", "''") & "'"
                            End If
                        End If
                    Next
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.department  IN(" & ls_SelectedDept & " ) AND")

                End If
                'Active Projects
                If chkActiveProjects.Checked = False Then

                    ' A LIKE '%%' test matches every non-null status, which removes the
                    ' Active-only restriction while keeping the AND chain intact.
                    f_sql = f_sql.Replace("P.status = 'Active' AND", "P.status like '%%' AND ")
                End If
            Else
                ' When filters were neither just saved nor flagged in ViewState, the user's stored
                ' Dashboard row in ChartFilters for the fixed chart id supplies them instead.
                Dim leStrSQL As String
                leStrSQL = "SELECT * FROM ChartFilters where user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND " _
                               & " form_name='Dashboard' AND " _
                               & " chart_id = '00000000-0000-0000-0000-000000000000'"
                'Execute the sql 
                Dim leTableSQL As New DataTable
                Dim leConnSQL As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
                ' With no saved row, no saved filter is applied.
                leTableSQL = gf_GetDataTable2(leConnSQL, leStrSQL)
                If leTableSQL.Rows.Count > 0 Then

                'Principal
                If leTableSQL.Rows(0).Item("userfilter") <> Nothing Then
                    ls_Selected = ""
                    ' A stored list such as "5,7" is split on commas and becomes "'5','7'," and
                    ' then "'5','7'" once the trailing comma is trimmed below.
                    Dim miSplit() As String = leTableSQL.Rows(0).Item("userfilter").Split(",")
                    For Each mstring As String In miSplit


                        ls_Selected &= "'" & Replace(mstring, "'", "''") & "',"
                    Next
                    If ls_Selected <> Nothing Then

                        ' The split always yields at least one element, so the string ends with a
                        ' comma here and dropping the last character removes it.
                        ls_Selected = ls_Selected.Substring(0, ls_Selected.Length - 1)

                    End If
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.principle_id  IN(" & ls_Selected & " ) AND")

                End If
                'Department
                If leTableSQL.Rows(0).Item("departmentfilter") <> Nothing Then
                    ls_Selected = ""
                    Dim miSplit() As String = leTableSQL.Rows(0).Item("departmentfilter").Split(",")
                    For Each mstring As String In miSplit


                        ls_Selected &= "'" & Replace(mstring, "'", "''") & "',"
                    Next
                    If ls_Selected <> Nothing Then

                        ls_Selected = ls_Selected.Substring(0, ls_Selected.Length - 1)

                    End If
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.department  IN(" & ls_Selected & " ) AND")

                End If
                'Active Project
                If leTableSQL.Rows(0).Item("flagActiveProjects") = 0 Then
                    ' A stored flagActiveProjects of 0 widens the query to projects of any status,
                    ' just as unchecking chkActiveProjects does.
                    f_sql = f_sql.Replace("P.status = 'Active' AND", "P.status like '%%' AND ")
                End If
                End If

            End If
            ' Every chained filter has left exactly one WHERECLAUSE at the front of the
            ' conditions; turning it into WHERE completes the clause.
            f_sql = f_sql.Replace("WHERECLAUSE", "WHERE")
            ' The INNERJOIN marker is simply blanked out here, so no join is added through it.
            f_sql = f_sql.Replace("INNERJOIN", " ")
            ' The text "Select  * from" (with two spaces) must match the query start exactly, or
            ' the Session copy keeps * instead of project_id as ID.
            Session("grid_project_performance_SQL") = f_sql.Replace("Select  * from", "Select  project_id as ID from")
            ' The sort terms refer to columns of the outer derived table t, such as iProfitCash,
            ' rather than to the inner aliases.
            f_sql &= "order By " & orderBy
            grid_project_performance.DataSource = Nothing
            ld_Table = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), f_sql, grid_project_performance.PageIndex, 4, Session("MaximumRecords"), True)
            grid_project_performance.DataSource = ld_Table
            ' The totals cover only the rows in the returned table, as computed by
            ' DataTable.Compute over that page.
            lblCost.Text = AOCulture.gf_ApplyCurrencyFormat(ld_Table.Compute("Sum(iTotalCost)", ""), 0)
            lblPayment.Text = AOCulture.gf_ApplyCurrencyFormat(ld_Table.Compute("Sum(iNetAmountCash)", ""), 0)
            lblProfit.Text = AOCulture.gf_ApplyCurrencyFormat(ld_Table.Compute("Sum(iProfitCash)", ""), 0)
            If ld_Table.Rows.Count > 0 AndAlso ld_Table.Compute("Sum(iNetAmountCash)", "") <> 0 Then
                ' The margin divides total profit by total cash rather than by cash minus tax, so
                ' with the figures above it reads 450 / 1000 * 100 = 45.00 %, while the row shows
                ' 0.5.
                lblProfitPercnt.Text = AOCulture.gf_ApplyDecimalFormat(((ld_Table.Compute("Sum(iProfitCash)", "")) / (ld_Table.Compute("Sum(iNetAmountCash)", "")) * 100), 2) & " %"
            Else
                ' With no rows or no payments the margin is shown as 0 % rather than dividing by zero.
                lblProfitPercnt.Text = "0 %"
            End If

            grid_project_performance.DataBind()
            ' The entry is recorded under this grid's name so that the page can restore each
            ' grid's order from the hidden field.
            hndGrdSortExp.Value &= ",grid_project_performance:" & orderBy
            ' This loader, the accrued loader and fp_GetProjects all set divInfoProjects, so
            ' whichever of them runs last decides whether the message is shown.
            If ld_Table.Rows.Count > 0 Then
                divInfoProjects.Style.Add("display", "none")
            Else
                divInfoProjects.Style.Add("display", "block")
            End If

        Catch ex As Exception
        Finally
            ld_Table = Nothing
        End Try


    End Sub
    'Accured

    Private Sub fp_GetProjectsPerformanceAccured(Optional ByVal orderBy As String = "iProfitCash")
        ' This is the accrued counterpart of fp_GetProjectsPerformance and keeps the same license,
        ' security and filter flow. Income is invoiced amounts net of tax rather than cash
        ' received.
        orderBy = fp_SortExpression(orderBy, "iProfitCash")
        Dim ls_Selected As String 'Contact
        Dim ls_SelectedDept As String
        ' Same gate as the cash version, without its empty postback branch.
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "ENTERPRISE" Then   'If enterprise
            If Not Security.gf_GetOneSecurity(Security.SecModules.Projects, "access_general_quickview") Then
                chkProjectsPerformance.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Access General Tab / Quick View','Project'); return false;")
                chkProjectsPerformance.Checked = False
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        Dim ld_Table As New DataTable
        Try

            ' NetAccurued is total invoice_amount minus both tax fields, so profit is accrued
            ' minus cost with no further tax deduction. For example, invoices of 1100 with tax 100
            ' give 1000 accrued; with a cost of 600 the profit is 400 and iPctProfitCash is 1 -
            ' 600/1000 = 0.4, or 0 when accrued is 0.
            f_sql = "Select * from (SELECT p.project_id " _
                & ",p.project_name " _
                & ",isnull(a.ld_taxamount, 0) AS ld_taxamount " _
                & ",isnull(c.NetAccurued,0) AS iNetAccured " _
                & ",isnull(b.iTotalCost, 0) AS iTotalCost " _
                & ",isnull(c.NetAccurued,0) - isnull(b.iTotalCost,0) as iProfitCash " _
                & ",(((CASE" _
                & "	WHEN isnull(c.NetAccurued,0) = 0" _
                & "		Then 1" _
                & "	ELSE isnull(b.iTotalCost,0) / isnull(c.NetAccurued,0)   " _
                & " End" _
                & "	) - 1) * -1)  as iPctProfitCash" _
                & " FROM project p" _
                & " LEFT JOIN (" _
                & "	SELECT project_id AS projectID" _
                & "		,SUM(ISNULL(tax_amount1, 0)) + SUM(ISNULL(tax_amount2, 0)) AS ld_taxamount" _
                & "	FROM invoice" _
                & "	GROUP BY project_id" _
                & "	) a ON p.project_id = a.projectID" _
                & " LEFT JOIN (" _
                & "	SELECT project_id AS projectID" _
                & "		,SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) AS iTotalCost" _
                & "	FROM time_expense" _
                & "	WHERE completion_image NOT LIKE '%INCOMPLETE%'" _
                & "	GROUP BY project_id" _
                & "	) b ON p.project_id = b.projectID" _
                & " LEFT JOIN(" _
                & "	SELECT project_id AS projectID, " _
                & "	SUM(ISNULL(invoice_amount,0)) - SUM(ISNULL(tax_amount1, 0))- SUM(ISNULL(tax_amount2, 0)) As NetAccurued" _
                & "	FROM invoice" _
                & "	GROUP BY project_id ) c ON p.project_id = c.projectID" _
                & " INNERJOIN" _
                & " WHERECLAUSE  P.STATUS = 'Active'" _
                & "	AND ISNULL(flag_billable, 0) = 1) t   "

            'Filter query
            If (Request(postEventSourceID) IsNot Nothing AndAlso (Request(postEventSourceID).Equals("btnSaveFilters"))) _
        OrElse ViewState("DashBoard_HasFiltersSaved") Then

                'Principal
                If chkPrincipalPP.SelectedItem IsNot Nothing Then
                    ls_Selected = ""
                    For Each item In chkPrincipalPP.Items
                        If item.Selected = True Then
                            If ls_Selected = "" Then
                                ls_Selected &= "'" & Replace(item.Value, "'", "''") & "'"
                            Else
                                ls_Selected &= ",'" & Replace(item.Value, "'", "''") & "'"
                            End If
                        End If
                    Next
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.principle_id  IN(" & ls_Selected & " ) AND")

                End If
                'Department
                If chkDepartment.SelectedItem IsNot Nothing Then
                    ls_SelectedDept = ""
                    For Each item In chkDepartment.Items
                        If item.Selected = True Then
                            If ls_SelectedDept = "" Then
                                ls_SelectedDept &= "'" & Replace(item.text, "'", "''") & "'"
                            Else
                                ls_SelectedDept &= ",'" & Replace(item.text, "'", "''") & "'"
                            End If
                        End If
                    Next
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.department  IN(" & ls_SelectedDept & " ) AND")

                End If
                'Active Projects
                If chkActiveProjects.Checked = False Then

                    ' The search text is "P.STATUS" in upper case because String.Replace is
                    ' case-sensitive and must match this query's own text, which carries no
                    ' trailing AND.
                    f_sql = f_sql.Replace("P.STATUS = 'Active'", "P.status like '%%' ")
                End If
            Else
                Dim leStrSQL As String
                leStrSQL = "SELECT * FROM ChartFilters where user_id = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND " _
                               & " form_name='Dashboard' AND " _
                               & " chart_id = '00000000-0000-0000-0000-000000000000'"
                'Execute the sql 
                Dim leTableSQL As New DataTable
                Dim leConnSQL As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
                ' The saved row is read from Rows(0) directly below.
                leTableSQL = gf_GetDataTable2(leConnSQL, leStrSQL)

                'Principal
                If leTableSQL.Rows(0).Item("userfilter") <> Nothing Then
                    ls_Selected = ""
                    Dim miSplit() As String = leTableSQL.Rows(0).Item("userfilter").Split(",")
                    For Each mstring As String In miSplit


                        ls_Selected &= "'" & Replace(mstring, "'", "''") & "',"
                    Next
                    If ls_Selected <> Nothing Then

                        ls_Selected = ls_Selected.Substring(0, ls_Selected.Length - 1)

                    End If
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.principle_id  IN(" & ls_Selected & " ) AND")

                End If
                'Department
                If leTableSQL.Rows(0).Item("departmentfilter") <> Nothing Then
                    ls_Selected = ""
                    Dim miSplit() As String = leTableSQL.Rows(0).Item("departmentfilter").Split(",")
                    For Each mstring As String In miSplit


                        ls_Selected &= "'" & Replace(mstring, "'", "''") & "',"
                    Next
                    If ls_Selected <> Nothing Then

                        ls_Selected = ls_Selected.Substring(0, ls_Selected.Length - 1)

                    End If
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.department  IN(" & ls_Selected & " ) AND")

                End If
                'Active Project
                If leTableSQL.Rows(0).Item("flagActiveProjects") = 0 Then
                    f_sql = f_sql.Replace("P.STATUS = 'Active'", "P.status like '%%' ")
                End If

            End If
            ' Turns the remaining marker into a WHERE keyword, as in the cash version.
            f_sql = f_sql.Replace("WHERECLAUSE", "Where")
            f_sql = f_sql.Replace("INNERJOIN", " ")
            ' The search text here has a single space and a trailing space, matching this query's
            ' opening "Select * from ", so that project_id is aliased to ID in the Session copy.
            Session("gridProjectPerformanceAccured_SQL") = f_sql.Replace("Select * from ", "Select  project_id as ID from")
            f_sql &= "order By " & orderBy
            gridProjectPerformanceAccured.DataSource = Nothing
            ld_Table = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), f_sql, gridProjectPerformanceAccured.PageIndex, 4, Session("MaximumRecords"), True)
            gridProjectPerformanceAccured.DataSource = ld_Table
            lblCostAccured.Text = AOCulture.gf_ApplyCurrencyFormat(ld_Table.Compute("Sum(iTotalCost)", ""), 0)
            ' The payment total sums the accrued column, so these labels report invoiced net
            ' income rather than cash.
            lblPaymentAccured.Text = AOCulture.gf_ApplyCurrencyFormat(ld_Table.Compute("Sum(iNetAccured)", ""), 0)
            lblProfitAccured.Text = AOCulture.gf_ApplyCurrencyFormat(ld_Table.Compute("Sum(iProfitCash)", ""), 0)
            If ld_Table.Rows.Count > 0 AndAlso ld_Table.Compute("Sum(iNetAccured)", "") <> 0 Then
                ' With totals of 400 profit and 1000 accrued this shows 40.00 %; when there are no
                ' rows or the accrued total is 0, the margin is set to 0 % below instead of
                ' dividing.
                lblProfitPercntAccured.Text = AOCulture.gf_ApplyDecimalFormat(((ld_Table.Compute("Sum(iProfitCash)", "")) / (ld_Table.Compute("Sum(iNetAccured)", "")) * 100), 2) & " %"

            Else
                lblProfitPercntAccured.Text = "0 %"
            End If

            gridProjectPerformanceAccured.DataBind()
            hndGrdSortExp.Value &= ",gridProjectPerformanceAccured:" & orderBy
            ' Shares divInfoProjects with the other project loaders, so its visibility reflects
            ' whichever of them ran last.
            If ld_Table.Rows.Count > 0 Then
                divInfoProjects.Style.Add("display", "none")
            Else
                divInfoProjects.Style.Add("display", "block")
            End If

        Catch ex As Exception
        Finally
            ld_Table = Nothing
        End Try

    End Sub


End Class

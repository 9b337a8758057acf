' Builds the project slips page, which shows time and expense totals for the project whose id is
' in Session("pid"). The page shows three views: time per team member, expenses per account code,
' and budget versus actual per phase. Page_Load binds all three on the first request, and each
' paging handler rebinds only its own data. bindGridHours loads every phase into the shared
' PhaseTable and rolls child totals up into parent rows. The row-bound handlers then pull each
' parent's children from that table through ff_GridSource to fill nested grids, and hide money or
' hour labels the user's Time/Expense security does not allow.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Math
Imports ArchiOffice.AOCulture

Partial Public Class ProjectSlips
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Filled only by bindGridHours, and read by ff_GridSource while the phase grids bind in the
    ''' same request, so nested grids can only be bound after bindGridHours has reloaded it.
    ''' </summary>
    Dim PhaseTable As New DataTable

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session's stored ID does not match the current session, the page writes the
        ' expiry message and Response.End stops the request before any grid is bound.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Grids are bound only on the first request; postbacks rely on view state unless a
            ' handler below rebinds.
            If Not IsPostBack Then
                bindGridEmployee()
                bindGridHours()
                bindGridExpense()
                gf_AddDateFormatAndCurrencyInfo(Me)
                Session("EmpName") = Nothing

                gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectSlips", Session("pid"))
            End If
            ' Currency info is added on every request, unlike the date format info added above.
            gf_AddSystemCurrencyInfo(Me)

            If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = False) Then
                hdnviewslipvalue.Value = "false"
            End If
        Catch ex As Exception
            Throw

        End Try
    End Sub

#End Region
#Region "Time Expense Grid"
    Protected Sub bindGridEmployee()
        Dim basicSQL As String
        Dim projectId As String
        Try
            ' Single quotes are doubled so the project id stays inside the quoted SQL literal.
            projectId = Session("pid").ToString.Replace("'", "''")
            ' Per project member, sums hours and totals of time slips (slip_type_id 1). A slip
            ' whose completion_image contains "incomplete" still counts in SLIPCOUNT but adds 0 to
            ' hours and total. Only members with at least one such slip are kept. Grouping by
            ' user_id merges several member rows of one user, so MAX picks a single sort order and
            ' name.
            basicSQL = "SELECT MAX(PM.sort_order) AS sort_order, PM.user_id, MAX(U.clc_user_name) As clc_user_name, " _
            + "COALESCE(SUM(T.hours),0) AS hours, " _
            + "COALESCE(SUM(T.total),0) AS total, MAX(SLIPCOUNT) AS SLIPCOUNT " _
            + "FROM project_member PM " _
            + "INNER JOIN user_table u ON PM.user_id = u.user_id " _
            + "LEFT JOIN (SELECT project_member_id, SUM(hours) As hours, SUM(total) As total, COUNT(time_expense_id) AS SLIPCOUNT FROM project_member PM " _
            + "LEFT JOIN (SELECT time_expense_id, CASE WHEN completion_image NOT LIKE '%incomplete%' THEN hours ELSE 0 END AS  hours, user_id," _
            + "slip_type_id, project_id,CASE WHEN completion_image NOT LIKE '%incomplete%' THEN total ELSE 0 END AS total FROM Time_Expense " _
            + " WHERE project_id='" + projectId + "')  TE ON PM.user_id = TE.user_id " _
            + "AND te.project_id = pm.project_id " _
            + "WHERE te.slip_type_id = 1 " _
            + "GROUP BY PM.project_member_id) t ON PM.project_member_id = t.project_member_id " _
            + "WHERE PM.project_id='" + projectId + "' AND SLIPCOUNT > 0  " _
            + "GROUP BY PM.user_id ORDER BY sort_order DESC"

            gridEmployee.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), basicSQL)
            gridEmployee.DataBind()

        Catch ex As Exception
        End Try
    End Sub
#End Region


    Protected Sub bindGridExpense()
        Dim basicSQL As String
        Dim projectId As String
        Try
            projectId = Session("pid").ToString.Replace("'", "''")
            ' Sums expense slips (slip_type_id 2, ol_client_id 1) of the project per account code,
            ' with incomplete slips adding 0. The left join keeps slips with no matching account
            ' code, which get a null name.
            basicSQL = "SELECT AC.name as clc_slip_code, TE.account_code_id,"
            basicSQL = basicSQL + "COALESCE(SUM(CASE WHEN completion_image NOT LIKE '%incomplete%' THEN TE.hours ELSE 0 END),0) AS hours, COALESCE(SUM(CASE WHEN completion_image NOT LIKE '%incomplete%' THEN TE.total ELSE 0 END),0) AS total"
            basicSQL = basicSQL + " FROM time_expense TE"
            basicSQL = basicSQL + " LEFT OUTER JOIN account_code AC "
            basicSQL = basicSQL + "ON AC.account_code_id = TE.account_code_id"
            basicSQL = basicSQL + " where TE.slip_type_id = 2 AND TE.ol_client_id =1" _
       + " AND  TE.project_id='" + projectId + "' " _
       + "AND TE.slip_type_id = '2' "
            basicSQL = basicSQL + " GROUP BY TE.clc_slip_code, TE.account_code_id,AC.name  ORDER BY TE.clc_slip_code;"
            gridexpense.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), basicSQL)
            gridexpense.DataBind()

        Catch ex As Exception
        End Try
    End Sub
	Protected Sub bindGridHours()
        Dim sql As String
        Try
            ' One row per phase. Budget fees come from the hourly or the fixed column according to
            ' flag_hourly_fee. Actual hours and time totals count only non-expense slips whose
            ' project job code has flag_cap = 1, and time totals also need flag_reimbursable to be
            ' 0 or null. Expenses are totals of type 2 slips. Because of the inner join to
            ' project_job_code, slips without a matching job code add to none of these columns.
            ' Variances subtract actuals from budget, with a missing actual treated as 0.
            sql = "SELECT project_phase_id, phase_name, budget_hours AS clc_budget_hours, CASE WHEN flag_hourly_fee = 1 THEN budget_fees_hourly ELSE  budget_fees_fixed END As clc_budget_fees_total, " _
                + "TE.clc_expenses, TE.clc_actual_hours, TE.clc_actual_fees_total, " _
                + "parent_id, node_has_children, budget_hours - IsNull(TE.clc_actual_hours, 0) AS clc_variance_hours, " _
                + "CASE WHEN flag_hourly_fee = 1 THEN budget_fees_hourly - IsNull(TE.clc_actual_fees_total,0) ELSE IsNull(budget_fees_fixed,0) - IsNull(TE.clc_actual_fees_total,0) END AS clc_variance_fees_total " _
                + "FROM project_phase PP " _
                + "LEFT JOIN (SELECT phase_id, SUM(TimeHrs) AS clc_actual_hours, SUM(TimeTot) As clc_actual_fees_total,SUM(ExpenseTot) As clc_expenses FROM (SELECT phase_id, CASE WHEN slip_type_id <> 2 AND PJC.flag_cap = 1 THEN hours ELSE 0 END As TimeHrs, " _
                + "CASE WHEN slip_type_id = 2 THEN total ELSE 0 END As ExpenseTot, " _
                + "CASE WHEN slip_type_id <> 2  THEN CASE WHEN  ISNULL(flag_reimbursable, 0) = 0 AND PJC.flag_cap = 1 THEN total ELSE 0 END ELSE 0 END As TimeTot " _
                + "FROM (SELECT hours,phase_id,slip_type_id,flag_reimbursable,total,job_code_id FROM Time_Expense " _
                + " WHERE Project_ID='" + Session("pid").ToString.Replace("'", "''") + "')  TE INNER JOIN project_job_code PJC ON TE.job_code_id = PJC.project_job_code_id)time_expense GROUP BY phase_id) TE ON TE.phase_id = PP.project_phase_id" _
                + " where project_id= '" + Session("pid").ToString.Replace("'", "''") + "' ORDER BY PP.sort_order, node_level DESC;"

            PhaseTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
            ' Overwrites each parent row's figures with the sums of its direct children. For
            ' example, children with 10 and 15 budget hours give the parent 25, whatever its own
            ' budget was. Children are summed with the values they hold when the parent is
            ' reached, so a child that is itself a parent adds its rolled-up totals only if it
            ' came earlier in the row order.
            For Each dr As DataRow In PhaseTable.Rows
                If dr("node_has_children").ToString = "1" Then
                    dr("clc_budget_hours") = PhaseTable.Compute("SUM(clc_budget_hours)", "parent_id='" + dr("project_phase_id").ToString + "'")
                    dr("clc_budget_fees_total") = PhaseTable.Compute("SUM(clc_budget_fees_total)", "parent_id='" + dr("project_phase_id").ToString + "'")
                    dr("clc_expenses") = PhaseTable.Compute("SUM(clc_expenses)", "parent_id='" + dr("project_phase_id").ToString + "'")
                    dr("clc_actual_hours") = PhaseTable.Compute("SUM(clc_actual_hours)", "parent_id='" + dr("project_phase_id").ToString + "'")
                    dr("clc_variance_hours") = PhaseTable.Compute("SUM(clc_variance_hours)", "parent_id='" + dr("project_phase_id").ToString + "'")
                    dr("clc_actual_fees_total") = PhaseTable.Compute("SUM(clc_actual_fees_total)", "parent_id='" + dr("project_phase_id").ToString + "'")
                    dr("clc_variance_fees_total") = PhaseTable.Compute("SUM(clc_variance_fees_total)", "parent_id='" + dr("project_phase_id").ToString + "'")
                End If
            Next
            If PhaseTable IsNot Nothing Then
                ' Both phase grids start from top-level phases only; deeper levels are bound in
                ' the row-bound handlers.
                gridHours.DataSource = ff_GridSource("parent_id IS NULL")
                gridHours.DataBind()

                gridphaseexpense.DataSource = ff_GridSource("parent_id IS NULL")
                gridphaseexpense.DataBind()
            End If


            ' The sql variable is reused to hold the scalar result. No row or a value of "0"
            ' leaves approval unchecked, and any other value checks it.
            sql = "select " & "flag_slip_approval " & "from project " & "Where project_id= '" + Session("pid").ToString.Replace("'", "''") + "';"
            sql = gf_ExecuteQueryScalar(sql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If sql = "" Or sql = "0" Then
                chkSlipRequireApproval.Checked = False
            Else
                chkSlipRequireApproval.Checked = True
            End If
        Catch ex As Exception
            Throw


        End Try
    End Sub
    ''' <summary>
    ''' Returns a new table with PhaseTable's schema and copies of the rows matching pFilter, a
    ''' DataTable filter expression. The copies keep the rolled-up parent values computed in
    ''' bindGridHours.
    ''' </summary>
    Private Function ff_GridSource(ByVal pFilter As String) As DataTable
        Dim dtSource As New DataTable
        dtSource = PhaseTable.Clone
        Dim drs As DataRow() = PhaseTable.Select(pFilter)
        For Each row As DataRow In drs
            dtSource.ImportRow(row)
        Next
        Return dtSource
    End Function
#Region "RowBound"
    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)

        ' Header and footer items have no phase data, so only data items are processed.
        If (Not ((e.Item.ItemType = ListItemType.Header) Or _
        (e.Item.ItemType = ListItemType.Footer))) Then
            Dim item As DataGridItem
            item = e.Item
            If Not (item Is Nothing) Then
                Dim dg As DataGrid
                Dim idname As String
                Dim Index As String
                Dim flg_Parent_ph As String

                ' The nested grid's ID is the sender's ID with its last character raised by one.
                ' For example, "gridHours1" gives "2" and so "gridHours2". That character is
                ' converted to a number for the addition, so this works only for a one-digit
                ' suffix.
                idname = CType(sender, DataGrid).ID()
                Index = idname.Substring(idname.Length() - 1, 1)
                idname = idname.Replace(Index, Index + 1)

                ' The fourth cell's text is taken as the has-children flag; only "1" binds a
                ' nested grid.
                flg_Parent_ph = item.Cells(3).Text.Trim()

                If flg_Parent_ph = "1" Then
                    dg = CType(item.FindControl(idname), DataGrid)
                    ' The child grid receives the rows whose parent_id equals this phase's id.
                    dg.DataSource = ff_GridSource("parent_id = '" + item.DataItem("project_phase_id").ToString() + "'")
                    dg.DataBind()
                End If
            End If
        End If

    End Sub
    Protected Sub gridphaseexpenseN_RowBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim item As GridViewRow

        item = e.Row
        If Not item.DataItem Is Nothing Then


            ' A result of "0" hides the budget, actual and remaining labels of the row.
            If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = "0") Then
                CType(e.Row.FindControl("lblHoursTimeBudget"), Label).Style.Add("display", "none")

                CType(e.Row.FindControl("lblHoursTimeActual"), Label).Style.Add("display", "none")

                CType(e.Row.FindControl("lblHoursTimeRem"), Label).Style.Add("display", "none")
            End If
            Dim dg As GridView
            Dim idname As String
            Dim Index As String


            ' Same suffix step as above, for GridView levels: "gridphaseexpense1" leads to
            ' "gridphaseexpense2".
            idname = CType(sender, GridView).ID()
            Index = idname.Substring(idname.Length() - 1, 1)
            idname = idname.Replace(Index, Index + 1)

            ' Appending "" turns a DBNull flag into an empty string, so the comparison fails
            ' instead of throwing.
            If (e.Row.DataItem)("node_has_children") & "" = "1" Then
                dg = CType(item.FindControl(idname), GridView)
                dg.DataSource = ff_GridSource("parent_id = '" + e.Row.DataItem("project_phase_id").ToString() + "'")
                dg.DataBind()
            End If
        End If

    End Sub
    Private Sub gridEmployee_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridEmployee.PageIndexChanging
        ' The whole employee query runs again for the new page, and RefreshbottomGrid is then
        ' called on the client.
        gridEmployee.PageIndex = e.NewPageIndex
        bindGridEmployee()
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "go", "RefreshbottomGrid()", True)
    End Sub
    Private Sub gridHours_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridHours.PageIndexChanging
        gridHours.PageIndex = e.NewPageIndex
        ' bindGridHours reloads PhaseTable, rebinds both phase grids and rereads the approval
        ' flag, not only gridHours.
        bindGridHours()
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "go", "RefreshbottomGrid()", True)
    End Sub
    Protected Sub gridEmployee_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridEmployee.SelectedIndexChanged
        Dim userName As LinkButton = CType(gridEmployee.SelectedRow.FindControl("userName"), LinkButton)
        ' The chosen member's name goes into the session and the second cell's text (the user id)
        ' into hdnuserid. The client refresh then reads them.
        Session("EmpName") = userName.Text
        hdnuserid.Value = gridEmployee.SelectedRow.Cells(1).Text
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "go", "RefreshbottomGrid()", True)
    End Sub

    Private Sub gridphaseexpense_ItemDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridphaseexpense.RowDataBound
        Dim item As GridViewRow

        item = e.Row
        If Not item.DataItem Is Nothing Then
            If (e.Row.DataItem)("node_has_children") & "" = "1" Then

                ' Top-level rows bind the fixed first nested level, gridphaseexpense1.
                Dim dg1 As GridView = CType(item.FindControl("gridphaseexpense1"), GridView)

                dg1.DataSource = ff_GridSource("parent_id = '" + item.DataItem("project_phase_id").ToString() + "'")
                dg1.DataBind()

            End If
            If (e.Row.RowType = DataControlRowType.DataRow) Then
                If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = "0") Then

                    CType(e.Row.FindControl("lblTETotal"), Label).Style.Add("display", "none")
                End If
            End If
        End If
    End Sub



    Private Sub gridphaseexpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridphaseexpense.PageIndexChanging
        gridphaseexpense.PageIndex = e.NewPageIndex
        ' Paging this grid rebuilds it through bindGridHours, which also rebinds gridHours.
        bindGridHours()
    End Sub
    Protected Sub gridphaseexpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridphaseexpense.SelectedIndexChanged
        ' The second cell's text is taken as the phase id for the client refresh.
        hdnphaseid.Value = gridphaseexpense.SelectedRow.Cells(1).Text
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "go", "RefreshbottomGrid()", True)
    End Sub
#End Region
    Protected Sub gridexpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridexpense.PageIndexChanging
        gridexpense.PageIndex = e.NewPageIndex
        bindGridExpense()
    End Sub
    Protected Sub chkSlipRequireApproval_CheckedChanged(sender As Object, e As EventArgs) Handles chkSlipRequireApproval.CheckedChanged

        Dim iFlagSlipApproval As Short
        Dim projectbo As New Project

        Dim projectId As Guid
        ' Guid.Parse throws when Session("pid") does not hold a GUID, and then nothing is saved.
        projectId = Guid.Parse(Session("pid"))


        If chkSlipRequireApproval.Checked = True Then
            iFlagSlipApproval = 1
        Else
            iFlagSlipApproval = 0
        End If

        projectbo.project_id = projectId
        ' The checkbox state is stored as 1 or 0.
        projectbo.flag_slip_approval = iFlagSlipApproval

        ' The Project object is given only the id and the flag before Update_project is called
        ' with the id and False.
        projectbo.Update_project(projectId, False)
        ' The script block is registered under GetType(ContactEdit) and the key "Alert Message",
        ' and shows the success message at the top of the page.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense updated successfully.','TOP'); </script>")

    End Sub
    Private Sub gridexpense_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridexpense.RowDataBound
        If (e.Row.RowType = DataControlRowType.DataRow) Then
            If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = "0") Then
                CType(e.Row.FindControl("lblEmployeeExpenseAmount"), Label).Style.Add("display", "none")
            End If
        End If
    End Sub
    Private Sub gridexpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridexpense.SelectedIndexChanged
        ' This writes the same hdnuserid field as the employee grid, so the most recent selection
        ' in either grid is what the client refresh sees.
        hdnuserid.Value = gridexpense.SelectedRow.Cells(1).Text
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "go", "RefreshbottomGrid()", True)
    End Sub
    ''' <summary>
    ''' The result is maxLength + 1 characters long: maxLength - 3 characters plus " ...". For
    ''' example, a 22-character name with a limit of 10 gives 7 characters plus " ...", 11 in all. A
    ''' limit below 3 throws.
    ''' </summary>
    Public Function TruncateString(strText As String, maxLength As Integer) As String
        ' Strings of at most maxLength characters are returned unchanged; a null strText throws on
        ' Length.
        If strText.Length > maxLength Then
            Return strText.Substring(0, maxLength - 3) + " ..."
        Else
            Return strText
        End If

    End Function
    Protected Sub gridEmployee_ItemDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridEmployee.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ''Time slip value hide based on user security
            If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = "0") Then
                ' Amount labels are hidden only when the security call returns "0".
                CType(e.Row.FindControl("lblEmployeeTimeAmount"), Label).Style.Add("display", "none")
            End If

            ''hide the hour field based on Security
            If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") Then
                ' Without the view_hours_all right, hours stay visible only on the row of the
                ' signed-in user, matched by the row's user id label.
                If CType(e.Row.FindControl("lblUser_ID"), Label).Text <> Session("gs_user_id").ToString() Then
                    CType(e.Row.FindControl("lblHours"), Label).Style.Add("display", "none")
                End If
            End If
        End If
    End Sub

    Protected Sub gridHours_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridHours.RowDataBound
        Dim item As GridViewRow

        item = e.Row
        If e.Row.RowType = DataControlRowType.DataRow Then
            If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = "0") Then
                CType(e.Row.FindControl("lblHoursTimeBudget"), Label).Style.Add("display", "none")

                CType(e.Row.FindControl("lblHoursTimeActual"), Label).Style.Add("display", "none")

                CType(e.Row.FindControl("lblHoursTimeRem"), Label).Style.Add("display", "none")
            End If

            If (e.Row.DataItem)("node_has_children") & "" = "1" Then

                ' Top-level rows bind the fixed first nested level, gridHours1; deeper levels go
                ' through gridHoursN_RowBound.
                Dim dg1 As GridView = CType(item.FindControl("gridHours1"), GridView)

                dg1.DataSource = ff_GridSource("parent_id = '" + e.Row.DataItem("project_phase_id").ToString() + "'")
                dg1.DataBind()

            End If

        End If

    End Sub
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' The project name is URL-encoded and then JavaScript-string-encoded so it fits inside the
        ' single-quoted URL. "return false" stops the link's own postback after the parent window
        ' is sent to the slip entry page.
        lnknew.Attributes.Add("onclick", "javascript:parent.window.location = '../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TEDetail&ProjectId=" & Session("pid") & "&slipType=TESLIP&pName=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(Convert.ToString(Session("pname")))) & "'; " & _
        "return false;")

    End Sub

    ''' <summary>
    ''' Handles nested hours levels. It hides value labels like gridHours_RowDataBound, then binds
    ''' the next level found by the same ID suffix step.
    ''' </summary>
    Protected Sub gridHoursN_RowBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim item As GridViewRow

        item = e.Row
        If Not item.DataItem Is Nothing Then


            If (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_values") = "0") Then
                CType(e.Row.FindControl("lblHoursTimeBudget"), Label).Style.Add("display", "none")

                CType(e.Row.FindControl("lblHoursTimeActual"), Label).Style.Add("display", "none")

                CType(e.Row.FindControl("lblHoursTimeRem"), Label).Style.Add("display", "none")
            End If
            Dim dg As GridView
            Dim idname As String
            Dim Index As String


            idname = CType(sender, GridView).ID()
            Index = idname.Substring(idname.Length() - 1, 1)
            idname = idname.Replace(Index, Index + 1)

            If (e.Row.DataItem)("node_has_children") & "" = "1" Then
                dg = CType(item.FindControl(idname), GridView)
                dg.DataSource = ff_GridSource("parent_id = '" + e.Row.DataItem("project_phase_id").ToString() + "'")
                dg.DataBind()
            End If
        End If

    End Sub
    Private Sub lnkclearfilterleft_Click(sender As Object, e As EventArgs) Handles lnkclearfilterleft.Click

        ' The session name filter is reset to the all-members label, and the client
        ' clearFilters('FL') call clears the left-side filters.
        Session("EmpName") = "All Team Members"


        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "ClearLeftFilters", "javascript:clearFilters('FL');", True)

    End Sub

End Class

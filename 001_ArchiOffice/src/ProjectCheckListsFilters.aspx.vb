Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class ProjectCheckListsFilters
    Inherits System.Web.UI.Page
#Region " Events "
    ''' <summary>
    ''' Runs on every request, first load and postback alike. A session whose stored "ID" does not
    ''' match the current SessionID gets the expiry message, and the response is ended there. On
    ''' first load it fills the dropdowns, restores the saved filter choices and binds the task
    ''' grid. On postback it handles only the client-raised "Tasks" and "UI" event targets. The
    ''' task-type grid is then rebound. Any exception inside the Try is discarded, so the culture
    ''' scripts at the end are still added.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is the marker this check expects to equal the live session id; when it
        ' differs, Response.End stops the request so none of the binding below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields carry the product flavour name and product mode for client script on
        ' the rendered page.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Page.IsPostBack = False Then
                ' The phase name comes from the query string and is HTML-encoded before it reaches
                ' the label and link text; a missing parameter becomes an empty string through
                ' If().
                Me.lblPhase.Text = HttpUtility.HtmlEncode(If(Request.QueryString("phase_name"), ""))
                Me.lnkPhaseName.Text = "Phase: " + HttpUtility.HtmlEncode(If(Request.QueryString("phase_name"), ""))
                ' hdnPhaseId keeps the phase id across postbacks. The grid query, the roll-up of
                ' hours and the add and move handlers all read it from here rather than from the
                ' query string.
                Me.hdnPhaseId.Value = If(Request.QueryString("pid"), "")
                ' The dropdowns must be filled before the saved selections are restored, because
                ' FindByText only finds items that are already bound.
                fp_MarkParent()
                fp_FloodDD()
                ff_LoadTaskTypes()
                Dim dtFrom = Session("dtfrom")

                ' Session("TypeIdx") holds the display text of the last chosen type, saved by
                ' cmbType_SelectedIndexChanged. Setting SelectedIndex to -1 first clears the
                ' current selection, since a DropDownList may not end up with two selected items.
                If Not Session("TypeIdx") = Nothing Then
                    If Not Me.cmbType.Items.FindByText(CType(Session("TypeIdx"), String)) Is Nothing Then
                        Me.cmbType.SelectedIndex = -1
                        Me.cmbType.Items.FindByText(CType(Session("TypeIdx"), String)).Selected = True
                    End If
                End If
                ' Status is restored the same way from Session("StsIdx"), which holds the status
                ' text.
                If Not Session("StsIdx") = Nothing Then
                    If Not Me.cmbStatus.Items.FindByText(CType(Session("StsIdx"), String)) Is Nothing Then
                        Me.cmbStatus.SelectedIndex = -1
                        Me.cmbStatus.Items.FindByText(CType(Session("StsIdx"), String)).Selected = True
                    End If
                End If
                ' The responsible person is restored by display name from Session("RespIdx"). If
                ' no item has that name, the dropdown keeps its default blank entry.
                If Not Session("RespIdx") = Nothing Then
                    If Not Me.cmbResp.Items.FindByText(CType(Session("RespIdx"), String)) Is Nothing Then
                        Me.cmbResp.SelectedIndex = -1
                        Me.cmbResp.Items.FindByText(CType(Session("RespIdx"), String)).Selected = True
                    End If
                End If
                ' The grid is bound last so its query sees the restored filter values.
                fp_bindGridCheckListsBottom()
            Else
                ' postEventSourceID is the name of the __EVENTTARGET form field. Client script
                ' posts back with "Tasks" or "UI" as the target to ask for the refreshes below.
                Dim controlName As String = Page.Request.Params.Get(postEventSourceID)
                ' For "Tasks", the parent totals are rolled up and all three dropdowns are
                ' refilled, since statuses and responsible users may have changed. The saved
                ' filters are re-applied and the grid is rebound.
                If controlName = "Tasks" Then
                    'Update the actual and budget hours on the ProjectCheckList page
                    fp_UpdateParentTaskBudgetHoursAndAmounts(Guid.Parse(hdnPhaseId.Value.Trim), True)
                    fp_FloodDD()
                    If Not Session("TypeIdx") = Nothing Then
                        If Not Me.cmbType.Items.FindByText(CType(Session("TypeIdx"), String)) Is Nothing Then
                            Me.cmbType.SelectedIndex = -1
                            Me.cmbType.Items.FindByText(CType(Session("TypeIdx"), String)).Selected = True
                        End If
                    End If
                    If Not Session("StsIdx") = Nothing Then
                        If Not Me.cmbStatus.Items.FindByText(CType(Session("StsIdx"), String)) Is Nothing Then
                            Me.cmbStatus.SelectedIndex = -1
                            Me.cmbStatus.Items.FindByText(CType(Session("StsIdx"), String)).Selected = True
                        End If
                    End If
                    If Not Session("RespIdx") = Nothing Then
                        If Not Me.cmbResp.Items.FindByText(CType(Session("RespIdx"), String)) Is Nothing Then
                            Me.cmbResp.SelectedIndex = -1
                            Me.cmbResp.Items.FindByText(CType(Session("RespIdx"), String)).Selected = True
                        End If
                    End If
                    fp_bindGridCheckListsBottom()
                End If
                ' For "UI", fp_FloodDD(True) refills only the type dropdown and leaves the status
                ' and responsible lists as they were.
                If controlName = "UI" Then
                    fp_FloodDD(True)
                End If
                ff_LoadTaskTypes()
            End If
        Catch ex As Exception

        End Try
        ' Date-format and currency information is added for client script after the Try, so it is
        ' present even when binding failed.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_AddSystemCurrencyInfo(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Convert.ToString turns Nothing or DBNull into an empty string, and each apostrophe is
    ''' doubled so the value fits inside a single-quoted SQL literal; O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function fs_SqlText(ByVal pValue As Object) As String
        Return Convert.ToString(pValue).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the value as invariant-culture number text, or the SQL word NULL when it is not
    ''' numeric. In a culture with a decimal comma, "1,5" gives "1.5". "abc" gives NULL, and a
    ''' comparison such as "sort_order &lt; NULL" then matches no row.
    ''' </summary>
    Private Shared Function fs_SqlNumber(ByVal pValue As String) As String
        If IsNumeric(pValue) Then
            Return CDbl(pValue).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return "NULL"
    End Function

    ''' <summary>
    ''' Counts the phases whose parent_id is the pid from the query string. A result of "" or "0"
    ''' sets hdnPhaseHasChild to "False"; any other count sets it to "True".
    ''' </summary>
    Private Sub fp_MarkParent()
        Dim sSQL As String = "SELECT count(project_phase_id) FROM project_phase WHERE parent_id = '" & fs_SqlText(Request.QueryString("pid")) & "'"
        sSQL = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal")).ToString()
        If sSQL = "" Or sSQL = "0" Then
            hdnPhaseHasChild.Value = "False"
        Else
            hdnPhaseHasChild.Value = "True"
        End If
    End Sub

#Region " Grid Data Binding "
    ''' <summary>
    ''' Builds one query returning a single row per task of the current phase, with the type and
    ''' status filters applied inside the grouping and the responsible filter applied outside it.
    ''' The result is cached in ViewState("TaskTable"), and only root tasks are bound to the top
    ''' grid. Nested grids are filled later during row binding from that same cache, so this must
    ''' run before any of them bind. Errors are discarded, which leaves the grid with its previous
    ''' data.
    ''' </summary>
    Protected Sub fp_bindGridCheckListsBottom()

        Try
            Dim td As New DataTable()
            Dim sSQL = String.Empty
            Dim oCon As SqlClient.SqlConnection
            Dim SqlString As String = ""
            ' An empty phase id is replaced with the empty GUID so the quoted literal in the WHERE
            ' clause stays well formed.
            If hdnPhaseId.Value = String.Empty Then
                hdnPhaseId.Value = Guid.Empty.ToString()
            End If
            SqlString = "SELECT *  FROM ("

            ' Every column is wrapped in MAX because rows are grouped by project_task_id: a task
            ' joined to several responsible rows would otherwise appear once per row. GUIDs are
            ' converted to CHAR(40) text because SQL Server's MAX does not accept
            ' uniqueidentifier.
            SqlString &= "SELECT MAX(CONVERT(CHAR(40), phase_id)) As phase_id, MAX(CONVERT(CHAR(40), project_task_id)) As project_task_id, MAX(sort_order) As sort_order, "
            SqlString &= "MAX(CONVERT(CHAR(40),parent_id)) As parent_id, MAX(node_has_children) As node_has_children, MAX(task) As task, MAX(budget_start_date) As budget_start_date, MAX(budget_hours) As budget_hours, "
            SqlString &= "MAX(hours) As clc_actual_hours, MAX(clc_actual_complete_date) As clc_actual_complete_date, MAX(CONVERT(CHAR(40),project_task_type_id)) As project_task_type_id, "
            SqlString &= "MAX(status) As status, MAX(id) As responsible_id, MAX(CONVERT(CHAR(40), pref_task_id)) AS pref_task_id, "
            SqlString &= "ISNULL(MAX(node_expanded), 0) AS node_expanded, MAX(modify_date) As modify_date, MAX(budget_complete_date) As budget_end_date "
            SqlString &= "from project_task PT "
            ' The derived table tbl gives task-to-person pairs from project_task_contact together
            ' with one user per task from project_task_user. MAX(id) then becomes responsible_id,
            ' so only one person shows per task.
            SqlString &= "LEFT JOIN (SELECT CONVERT(CHAR(40),task_id) As task_id, CONVERT(CHAR(40),contact_id) as ID from project_task_contact "
            SqlString &= "UNION SELECT MAX(CONVERT(CHAR(40),ptu.task_id)) As task_id,  MAX(CONVERT(CHAR(40), USER_ID)) As ID from project_task_user PTU "
            SqlString &= "LEFT JOIN project_task_contact PTC ON ptu.task_id<>ptc.task_id GROUP BY PTU.task_id) tbl ON PT.project_task_id = tbl.task_id "
            ' TE adds up the hours of time_expense rows with slip_type_id 1 for each task, exposed
            ' as clc_actual_hours. A task with no such rows gets NULL.
            SqlString &= "LEFT JOIN (SELECT task_id, SUM(ISNULL(hours,0)) AS hours FROM time_expense WHERE slip_type_id=1 group by task_id) TE ON te.task_id=PT.project_task_id "
            SqlString &= "Where phase_id= '" & fs_SqlText(hdnPhaseId.Value) & "'"
            ' An empty SelectedValue is the blank first item that fp_FloodDD inserts, and it means
            ' no filter on that column.
            If Not cmbType.SelectedValue = String.Empty Then SqlString += " AND project_task_type_id = '" & fs_SqlText(cmbType.SelectedValue) & "'"
            If Not cmbStatus.SelectedValue = String.Empty Then SqlString += " AND status = '" & fs_SqlText(cmbStatus.SelectedValue) & "' "
            SqlString &= " GROUP BY project_task_id  ) ProjectTask"
            ' The responsible filter is an inner join on project_task_user outside the grouped
            ' subquery. Only tasks that have that user in project_task_user remain, whatever
            ' responsible_id the MAX produced.
            If Not cmbResp.SelectedValue = String.Empty Then
                SqlString &= " INNER JOIN (SELECT task_id  FROM Project_task_user   WHERE user_id= '" & fs_SqlText(cmbResp.SelectedValue) & "') TU "
                SqlString &= "ON TU.task_id=ProjectTask.Project_Task_id "
                SqlString &= " ORDER BY sort_order, project_task_type_id, modify_date;"
            Else
                SqlString += " ORDER BY sort_order, project_task_type_id, modify_date;"
            End If
            oCon = HttpContext.Current.Session("cnGlobal")
            td = gf_GetDataTable2(oCon, SqlString)
            If Not td Is Nothing Then
                ' The DataTable is kept in ViewState so the sorting handler and nested-grid
                ' binding can filter it on later steps without querying again.
                Me.ViewState.Add("TaskTable", td)

                ' Only root rows (parent_id IS NULL) bind to the top grid. Each parent row binds
                ' its own children in gridCheckListBottom_RowDataBound.
                Me.gridCheckListBottom.DataSource = ff_GridSource("parent_id IS NULL")
                Me.gridCheckListBottom.DataBind()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Paging re-runs the full query with the current filters instead of reusing the cached table.
    ''' </summary>
    Private Sub gridCheckListBottom_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles gridCheckListBottom.PageIndexChanging
        Me.gridCheckListBottom.PageIndex = e.NewPageIndex
        fp_bindGridCheckListsBottom()
    End Sub

    ''' <summary>
    ''' Deletes only when the command is "deleterow", the argument is present and delete permission
    ''' flag 15 of Session("ProjectSec") is not "0". The nested IN subqueries gather the task and
    ''' its descendants down to three levels: children, grandchildren and great-grandchildren. Any
    ''' time_expense row on any of them blocks the delete.
    ''' </summary>
    Private Sub gridCheckListBottom_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles gridCheckListBottom.RowCommand
        If (e.CommandName = "deleterow") And e.CommandArgument <> "" AndAlso Session("ProjectSec")(15) <> "0" Then
            Dim SelectedTaskId As Guid = Guid.Parse(CType(e.CommandArgument, String))
            Dim sSQL As String
            sSQL = "select count(task_id) from time_expense where task_id in(SELECT project_task_id FROM project_task WHERE project_task_id IN( SELECT project_task_id FROM project_task WHERE project_task_id IN ( select project_task_id from project_task WHERE project_task_id = '" & SelectedTaskId.ToString() & "' OR parent_id = '" & SelectedTaskId.ToString() & "') OR parent_id IN (select project_task_id from project_task WHERE project_task_id = '" & SelectedTaskId.ToString() & "' OR parent_id = '" & SelectedTaskId.ToString() & "') OR parent_id IN (SELECT project_task_id FROM project_task WHERE project_task_id IN ( select project_task_id from project_task WHERE project_task_id = '" & SelectedTaskId.ToString() & "'  OR parent_id = '" & SelectedTaskId.ToString() & "') OR parent_id IN (select project_task_id from project_task WHERE project_task_id = '" & SelectedTaskId.ToString() & "'  OR parent_id = '" & SelectedTaskId.ToString() & "'))))"
            sSQL = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
            ' No time entries were found. The contact and user link rows are removed, then the
            ' task itself. Phase budget hours and progress are recomputed, and a startup script
            ' sends the parent frame back to ProjectCheckLists for this phase.
            If sSQL = "0" Then
                Dim oPT As New project_task
                Dim pTaskContact As New project_task_contact
                Dim pTaskUser As New project_task_user
                pTaskContact.DeletePTCUsingTask(SelectedTaskId.ToString())
                pTaskUser.DeletePTUUsingTask(SelectedTaskId.ToString())
                oPT.Delete_project_task(SelectedTaskId)
                project_phase.gf_SetPhaseTaskBudHours(Guid.Parse(hdnPhaseId.Value))
                project_phase.fp_CalcProgress(hdnPhaseId.Value.ToString())
                Dim url As String = "../Project/ProjectCheckLists.aspx?PhaseId=" & Uri.EscapeDataString(If(Request.QueryString("pid"), "")) + "&Page=Project"
                ' The URL is escaped as a query value and again as a JavaScript string before it
                ' goes into the script.
                ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script>parent.window.document.location='" + HttpUtility.JavaScriptStringEncode(url) + "';</script>")
                project_task.fp_RecalcTasks(hdnPhaseId.Value.Trim())
                fp_bindGridCheckListsBottom()
            Else
                ' hdnUsedinTE = "1" tells client script the delete was refused because time
                ' entries exist.
                hdnUsedinTE.Value = "1"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets up each data row of the top grid. If nothing is selected yet, the first row becomes the
    ''' selection. Parent rows get read-only hours, date and status and bind their nested grid. The
    ''' delete and edit buttons get client handlers that depend on the permission flags.
    ''' </summary>
    Private Sub gridCheckListBottom_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridCheckListBottom.RowDataBound
        Dim gRow As GridViewRow = e.Row
        If Not gRow.DataItem Is Nothing Then
            ' This gives the move and add-subtask buttons a target when the user has not clicked a
            ' row yet.
            If gRow.RowIndex = 0 And hdnSelectedTaskId.Value = String.Empty Then
                hdnSelectedTaskId.Value = DirectCast(gRow.FindControl("hdntaskid"), HiddenField).Value
            End If

            ' Appending "" turns a DBNull flag into an empty string so the text comparison does
            ' not fail. The inputs are disabled because a parent's hours are rolled up from its
            ' children by fp_UpdateParentTaskBudgetHoursAndAmounts.
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                DirectCast(gRow.FindControl("txtStartDate"), TextBox).Enabled = False
                DirectCast(gRow.FindControl("txtBudHours"), TextBox).Enabled = False
                DirectCast(gRow.FindControl("txtStatus"), Label).Enabled = False
                Dim g As GridView = DirectCast(gRow.FindControl("gridCheckListBottom1"), GridView)
                ' Children are taken from the cached task table by parent_id. Their rows are then
                ' bound by whichever handler the nested grid gridCheckListBottom1 uses.
                g.DataSource = ff_GridSource("parent_id = '" + e.Row.DataItem("project_task_id").ToString + "'")
                g.DataBind()
            End If

            ' Flag 15 of Session("ProjectSec") controls delete and flag 22 controls edit. "0"
            ' swaps the normal action for a security message and returns false so no postback
            ' happens.
            If Session("ProjectSec")(15) = "0" Then
                DirectCast(gRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Delete','Project');return false;")
            Else
                DirectCast(gRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            End If
            If Session("ProjectSec")(22) = "0" Then
                DirectCast(gRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Edit','Project');return false;")
                DirectCast(gRow.FindControl("txtStartDate"), TextBox).Enabled = False
                DirectCast(gRow.FindControl("txtBudHours"), TextBox).Enabled = False
            Else
                ' Only leaf tasks get the popup that opens ProjectCheckListTaskview.aspx. Parent
                ' rows keep the button without that handler.
                If e.Row.DataItem("node_has_children") & "" <> "1" Then
                    DirectCast(gRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('ProjectCheckListTaskview.aspx?Task_Id=" & e.Row.DataItem("project_task_id").ToString & "&PhaseId=" & hdnPhaseId.Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clone copies only the schema of the cached table. Select applies the DataTable filter
    ''' expression, and ImportRow copies each match into the new table. When nothing matches, the
    ''' result is an empty table with the same columns. ViewState("TaskTable") must already exist,
    ''' so fp_bindGridCheckListsBottom has to run earlier.
    ''' </summary>
    Private Function ff_GridSource(ByVal pFilter As String) As DataTable
        Dim tbl As New DataTable
        'Get a clone of the original task table
        tbl = CType(Me.ViewState("TaskTable"), DataTable).Clone
        Dim rows() As DataRow = CType(Me.ViewState("TaskTable"), DataTable).Select(pFilter)
        For Each row As DataRow In rows
            'Import the filtered row into the table
            tbl.ImportRow(row)
        Next

        Return tbl
    End Function
#End Region

#Region "Flood dropdowns"
    ''' <summary>
    ''' Fills the type, responsible and status dropdowns from queries on the Pid query-string value.
    ''' QueryString keys ignore case, so "Pid" reads the same value as "pid", and it must be present
    ''' for ToString to succeed. With pTypeCombo True, only the type list is refilled.
    ''' </summary>
    Private Sub fp_FloodDD(Optional pTypeCombo As Boolean = False)
        Dim SqlString As String
        Dim Pid As String = Request.QueryString("Pid").ToString()
        Dim oCon As SqlClient.SqlConnection
        Dim td As New DataTable()
        'Type==========================================================================================
        SqlString = "SELECT DISTINCT PTT.description, PTT.project_task_type_id FROM project_task_type PTT WHERE PTT.project_phase_id = '" & fs_SqlText(Pid) & "' ORDER BY PTT.description Asc;"
        oCon = HttpContext.Current.Session("cnGlobal")
        td = gf_GetDataTable2(oCon, SqlString)
        If Not td Is Nothing Then
            ' A blank row is inserted at index 0 of each list. Its empty value is what
            ' fp_bindGridCheckListsBottom treats as "no filter".
            td.Rows.InsertAt(td.NewRow(), 0)
            Me.cmbType.DataSource = td
            Me.cmbType.DataTextField = "description"
            Me.cmbType.DataValueField = "project_task_type_id"
            Me.cmbType.DataBind()
        End If
        If Not pTypeCombo Then
            'Responsible=======================================================================================
            SqlString = "SELECT DISTINCT clc_user_name as responsible, user_table.user_id as responsible_id FROM user_table INNER JOIN project_task_user ON user_table.user_id = project_task_user.user_id INNER JOIN project_task ON project_task_user.task_id = project_task.project_task_id  WHERE phase_id = '" & fs_SqlText(Pid) & "'"
            oCon = HttpContext.Current.Session("cnGlobal")
            td = gf_GetDataTable2(oCon, SqlString)
            If Not td Is Nothing Then
                td.Rows.InsertAt(td.NewRow(), 0)
                Me.cmbResp.DataSource = td
                Me.cmbResp.DataTextField = "responsible"
                Me.cmbResp.DataValueField = "responsible_id"
                Me.cmbResp.DataBind()
            End If
            'Status===========================================================================================
            SqlString = "SELECT DISTINCT PT.status FROM project_task PT WHERE PT.phase_id = '" & fs_SqlText(Pid) & "'"
            oCon = HttpContext.Current.Session("cnGlobal")
            td = gf_GetDataTable2(oCon, SqlString)
            If Not td Is Nothing Then
                td.Rows.InsertAt(td.NewRow(), 0)
                Me.cmbStatus.DataSource = td
                Me.cmbStatus.DataTextField = "status"
                Me.cmbStatus.DataBind()
            End If
        End If
    End Sub

    Private Sub fp_CalcProgress()
        Dim sSQL As String
        Dim oCon As SqlClient.SqlConnection
        Dim td As New DataTable()
        oCon = HttpContext.Current.Session("cnGlobal")
        td = gf_GetDataTable2(oCon, sSQL)
        Dim dblTotalComp As Decimal = td.Compute("budget_hours", "status='Completed'")
        Dim dblTotalRows As Decimal = td.Compute("budget_hours", "1=2")
    End Sub
#End Region

    ''' <summary>
    ''' Save clears hdnBufferState, writes every row of the grid tree back to project_task and
    ''' recomputes parent totals from the saved children, then rebinds.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        hdnBufferState.Value = "0"
        fp_UpdateGridVals(Me.gridCheckListBottom)
        fp_UpdateParentTaskBudgetHoursAndAmounts(Guid.Parse(hdnPhaseId.Value.Trim), True)
        fp_bindGridCheckListsBottom()
    End Sub

    ''' <summary>
    ''' Row binding for nested grids. It applies the same permission handlers as the top grid. It
    ''' finds the next level's grid by incrementing the last character of the sender's ID: in
    ''' "gridCheckListBottom1", "1" + 1 evaluates to 2 under late binding, which gives
    ''' "gridCheckListBottom2".
    ''' </summary>
    Public Sub gridCheckListBottomN_RowBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)
        Dim gRow As GridViewRow = e.Row
        If Not gRow.DataItem Is Nothing Then
            If Session("ProjectSec")(15) = "0" Then
                DirectCast(gRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Delete','Project');return false;")
            Else
                DirectCast(gRow.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            End If
            If Session("ProjectSec")(22) = "0" Then
                DirectCast(gRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Tasks - Edit','Project');return false;")
            Else
                If e.Row.DataItem("node_has_children") & "" <> "1" Then
                    DirectCast(gRow.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('ProjectCheckListTaskview.aspx?Task_Id=" & e.Row.DataItem("project_task_id").ToString & "&PhaseId=" & hdnPhaseId.Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")
                End If
            End If
            Dim id As String = CType(sender, GridView).ID
            Dim charValue As String = id.Substring(id.Length - 1, 1)
            ' Replace swaps every occurrence of that character in the ID, not only the last one.
            id = id.Replace(charValue, charValue + 1)

            ' A parent row binds its children from the cached table into the next-level grid found
            ' above, and this handler runs again for those rows.
            If e.Row.DataItem("node_has_children") & "" = "1" Then
                DirectCast(gRow.FindControl("txtStartDate"), TextBox).Enabled = False
                DirectCast(gRow.FindControl("txtBudHours"), TextBox).Enabled = False
                DirectCast(gRow.FindControl("txtStatus"), Label).Enabled = False
                Dim g As GridView = DirectCast(gRow.FindControl(id), GridView)
                g.DataSource = ff_GridSource("parent_id = '" + e.Row.DataItem("project_task_id").ToString + "'")
                g.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid is rebound with the new status filter. The chosen text is kept in Session so
    ''' Page_Load can restore it, and the selected task is cleared because the filter may have
    ''' hidden it.
    ''' </summary>
    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        fp_bindGridCheckListsBottom()
        Session("StsIdx") = Me.cmbStatus.SelectedItem.Text
        hdnSelectedTaskId.Value = "" 'removing the selected task
    End Sub

    ''' <summary>
    ''' Same pattern for the type filter, saved as Session("TypeIdx").
    ''' </summary>
    Private Sub cmbType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        fp_bindGridCheckListsBottom()
        Session("TypeIdx") = Me.cmbType.SelectedItem.Text
        hdnSelectedTaskId.Value = ""
    End Sub

    ''' <summary>
    ''' Same pattern for the responsible filter, saved as Session("RespIdx").
    ''' </summary>
    Private Sub cmbResp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbResp.SelectedIndexChanged
        fp_bindGridCheckListsBottom()
        Session("RespIdx") = Me.cmbResp.SelectedItem.Text
        hdnSelectedTaskId.Value = ""
    End Sub

    ''' <summary>
    ''' The direction in ViewState("sSortDir") toggles on every sort event, whatever the column.
    ''' Sorting a new column therefore starts from the opposite of the last direction.
    ''' </summary>
    Private Sub gridCheckListBottom_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles gridCheckListBottom.Sorting
        If Me.ViewState("sSortDir") IsNot Nothing AndAlso Me.ViewState("sSortDir").ToString = "Asc" Then
            Me.ViewState("sSortDir") = "Desc"
        Else
            Me.ViewState("sSortDir") = "Asc"
        End If

        ' Only the cached root rows are sorted through a DataView. Nested grids still bind their
        ' children unsorted from the cache during row binding.
        Dim tbl As DataTable = ff_GridSource("parent_id IS NULL")
        If Not tbl Is Nothing Then
            Dim vw As New DataView(tbl)
            vw.Sort = e.SortExpression & " " & Me.ViewState("sSortDir").ToString
            Me.gridCheckListBottom.DataSource = vw
            Me.gridCheckListBottom.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the insert completes and False if any step throws.
    ''' </summary>
    Private Function ff_CreateTask(Optional isMain As Boolean = True, Optional pParentId As String = "") As Boolean
        Dim sSQL As String
        Dim oPt As New project_task
        Try
            With oPt
                .project_task_id = Guid.NewGuid
                .project_id = Guid.Parse(Session("pid"))
                .status = "Pending"
                .phase_id = If(Me.ViewState("pid"), System.Guid.Empty)
                ' A VB True is -1, so isMain True gives node_has_children 1 and False gives 0.
                .node_has_children = isMain * -1
                If isMain = False Then .parent_id = Guid.Parse("")
                .ol_client_id = 1
                .create_date = Now.Date
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .Insert_project_task()
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds grdTaskType to every task type of the phase from the query string. It always returns
    ''' True.
    ''' </summary>
    Private Function ff_LoadTaskTypes()
        Dim sSQL As String
        Dim oCon As SqlClient.SqlConnection
        Dim td As New DataTable()
        sSQL = "SELECT project_task_type_id, description FROM project_task_type WHERE project_phase_id = '" & fs_SqlText(Request.QueryString("Pid").ToString()) & "'"
        oCon = HttpContext.Current.Session("cnGlobal")
        td = gf_GetDataTable2(oCon, sSQL)
        Me.grdTaskType.DataSource = td
        Me.grdTaskType.DataBind()
        Return True
    End Function

    ''' <summary>
    ''' Adds a root task of the type selected in cmbType.
    ''' </summary>
    Private Sub lnkMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMain.Click
        fp_AddTask(False)
    End Sub

    Private Sub lnkSub_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSub.Click
        ' Walks three parent_id steps up from the selected task. With R > A > B > C and C
        ' selected, the walk reaches R and the value is non-empty, so hdnSubLimit becomes "1" and
        ' no child is added. With B selected, the walk passes R and finds nothing, so a fourth
        ' level is still allowed.
        Dim ProjectTaskTypeId As String = gf_ExecuteQueryScalar("SELECT parent_id FROM project_task WHERE project_task_id = (SELECT parent_id FROM project_task WHERE project_task_id = (SELECT parent_id FROM project_task WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'))", HttpContext.Current.Session("cnGlobal"))
        If Not ProjectTaskTypeId = "" Then
            hdnSubLimit.Value = "1"
        Else
            Dim sSQl As String
            ' A task that already has time entries cannot get subtasks, and hdnUsedinTE tells
            ' client script why.
            sSQl = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM time_expense WHERE task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'", HttpContext.Current.Session("cnGlobal"))
            If sSQl <> "0" Then
                'The task is referenced in TE and its type cannot be updated on project_task
                hdnUsedinTE.Value = "1"
            Else
                hdnSubLimit.Value = "0"
                hdnUsedinTE.Value = "0"
                fp_AddTask(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a task of the type in cmbType, so a type must be selected for Guid.Parse to succeed.
    ''' Its sort_order is gf_GetSortOrder's value for its sibling group plus one. Root siblings
    ''' share project, phase and type; child siblings share the selected parent. Afterwards the
    ''' parent totals are rolled up and the grid is rebound.
    ''' </summary>
    Private Sub fp_AddTask(Optional pIsChild As Boolean = False)
        Dim oTask As New project_task
        Dim pFilter As String
        pFilter = " WHERE project_id = '" & fs_SqlText(Session("pid")) & "' AND phase_id = '" & fs_SqlText(hdnPhaseId.Value) & "' AND project_task_type_id = '" & fs_SqlText(cmbType.SelectedValue) & "'"
        oTask.project_task_id = Guid.NewGuid
        oTask.project_id = Guid.Parse(Session("pid"))
        oTask.project_task_type_id = Guid.Parse(cmbType.SelectedValue)
        oTask.task = "Edit Description"
        oTask.ol_client_id = 1
        oTask.phase_id = Guid.Parse(hdnPhaseId.Value)
        oTask.status = "Pending"
        oTask.create_date = Now
        oTask.created_by_id = Guid.Parse(Session("gs_user_id"))
        If pIsChild Then
            ' For a child, the sibling filter is replaced entirely with the parent_id filter.
            pFilter = " WHERE parent_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'"
            oTask.sort_order = CType(mdlGlobalFunctions.gf_GetSortOrder("project_task", pFilter, "", "sort_order"), Short)
            oTask.sort_order += 1
            oTask.parent_id = Guid.Parse(hdnSelectedTaskId.Value)
        Else
            oTask.sort_order = CType(mdlGlobalFunctions.gf_GetSortOrder("project_task", pFilter, "", "sort_order"), Short)
            oTask.sort_order += 1
        End If
        oTask.Insert_project_task()
        hdnNewTaskID.Value = oTask.project_task_id.ToString
        ' After adding a child, the parent is marked as having children and expanded, and
        ' hdnNewTaskID is set back to the parent's id. After adding a root task, the new task
        ' becomes the selection.
        If pIsChild Then
            fp_UpdateParent(hdnSelectedTaskId.Value.ToString)
            hdnNewTaskID.Value = hdnSelectedTaskId.Value.ToString
        Else
            hdnSelectedTaskId.Value = hdnNewTaskID.Value
        End If
        fp_UpdateParentTaskBudgetHoursAndAmounts(Guid.Parse(hdnPhaseId.Value.Trim), True)
        fp_bindGridCheckListsBottom()
    End Sub

    ''' <summary>
    ''' Sets the parent's children and expanded flags, modifier and modify date. The update is keyed
    ''' by the given id.
    ''' </summary>
    Private Sub fp_UpdateParent(ByVal pParent As String)
        Dim oPt As New project_task
        oPt.node_has_children = 1
        oPt.node_expanded = 1
        oPt.modified_by_id = Guid.Parse(Session("gs_user_id"))
        oPt.modify_date = Now
        oPt.Update_project_task(Guid.Parse(pParent))
    End Sub

    ''' <summary>
    ''' Swaps the selected task with the nearest sibling above it: same parent (or both roots), same
    ''' type and phase, largest sort_order below hdnSortOrder. With the selected task at 5 and
    ''' siblings at 2 and 4, it picks 4; the selected task becomes 4 and the sibling becomes 5.
    ''' hdnSortOrder must hold the selected task's current sort_order.
    ''' </summary>
    Private Sub lnkMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMoveUp.Click
        ' "undefined" is what arrives when the client had no selected task; the last new or moved
        ' task id is used instead.
        If hdnSelectedTaskId.Value = "undefined" Then
            hdnSelectedTaskId.Value = hdnNewTaskID.Value
        End If
        Dim sSQL As String
        sSQL = "SELECT TOP 1 project_task_id FROM project_task WHERE sort_order < " & fs_SqlNumber(hdnSortOrder.Value)
        If Not hdnParentId.Value = "" And Not hdnParentId.Value = "undefined" Then
            sSQL &= " AND parent_id = '" & fs_SqlText(hdnParentId.Value) & "'"
        Else
            sSQL &= " AND parent_id IS NULL"
        End If
        sSQL &= " AND project_task_type_id = (SELECT project_task_type_id FROM project_task WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "')"
        sSQL &= " AND phase_id = '" & fs_SqlText(hdnPhaseId.Value) & "' ORDER BY sort_order DESC"
        Dim ParentTaskId As String
        ParentTaskId = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        sSQL = "UPDATE project_task SET sort_order = (SELECT sort_order FROM project_task WHERE project_task_id = '" & ParentTaskId & "') WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        sSQL = "UPDATE project_task SET modify_date = '" & Now & "', sort_order = " & fs_SqlNumber(hdnSortOrder.Value) & " WHERE project_task_id = '" & ParentTaskId & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' The selected task's invoice_sort_order is read before it is overwritten, so the sibling
        ' can receive the old value and the two invoice orders are swapped.
        Dim sInvoiceOrder As String = Convert.ToString(gf_ExecuteQueryScalar("SELECT invoice_sort_order FROM project_task WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'", HttpContext.Current.Session("cnGlobal")))
        sSQL = "UPDATE project_task SET invoice_sort_order = (SELECT invoice_sort_order FROM project_task WHERE project_task_id = '" & ParentTaskId & "') WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        sSQL = "UPDATE project_task SET invoice_sort_order = " & fs_SqlNumber(sInvoiceOrder) & " WHERE project_task_id = '" & ParentTaskId & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        fp_bindGridCheckListsBottom()

        hdnNewTaskID.Value = hdnSelectedTaskId.Value

    End Sub

    ''' <summary>
    ''' Mirror of lnkMoveUp_Click. It picks the sibling with the smallest sort_order above
    ''' hdnSortOrder and swaps both sort_order and invoice_sort_order with it.
    ''' </summary>
    Private Sub lnkMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMoveDown.Click
        If hdnSelectedTaskId.Value = "undefined" Then
            hdnSelectedTaskId.Value = hdnNewTaskID.Value
        End If
        Dim sSQL As String
        sSQL = "SELECT TOP 1 project_task_id FROM project_task WHERE sort_order > " & fs_SqlNumber(hdnSortOrder.Value)
        If Not hdnParentId.Value = "" And Not hdnParentId.Value = "undefined" Then
            sSQL &= " AND parent_id = '" & fs_SqlText(hdnParentId.Value) & "'"
        Else
            sSQL &= " AND parent_id IS NULL"
        End If
        sSQL &= " AND project_task_type_id = (SELECT project_task_type_id FROM project_task WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "')"
        sSQL &= " AND phase_id = '" & fs_SqlText(hdnPhaseId.Value) & "' ORDER BY sort_order"
        Dim ParentTaskId As String
        ParentTaskId = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        sSQL = "UPDATE project_task SET modify_date = '" & Now & "', sort_order = (SELECT sort_order FROM project_task WHERE project_task_id = '" & ParentTaskId & "') WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        sSQL = "UPDATE project_task SET sort_order = " & fs_SqlNumber(hdnSortOrder.Value) & " WHERE project_task_id = '" & ParentTaskId & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        Dim sInvoiceOrder As String = Convert.ToString(gf_ExecuteQueryScalar("SELECT invoice_sort_order FROM project_task WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'", HttpContext.Current.Session("cnGlobal")))
        sSQL = "UPDATE project_task SET invoice_sort_order = (SELECT invoice_sort_order FROM project_task WHERE project_task_id = '" & ParentTaskId & "') WHERE project_task_id = '" & fs_SqlText(hdnSelectedTaskId.Value) & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        sSQL = "UPDATE project_task SET invoice_sort_order = " & fs_SqlNumber(sInvoiceOrder) & " WHERE project_task_id = '" & ParentTaskId & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
        fp_bindGridCheckListsBottom()

        hdnNewTaskID.Value = hdnSelectedTaskId.Value
    End Sub

    ''' <summary>
    ''' Runs just before rendering, so permission flag 11 of Session("ProjectSec") decides the
    ''' create buttons' client handlers on every request. fp_ValidateNewTask gets '0' for a main
    ''' task and '1' for a subtask.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Session("ProjectSec")(11) = "0" Then
            Me.lnkMain.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Tasks - Create','Project');return false;")
            Me.lnkSub.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Tasks - Create','Project');return false;")
        Else
            Me.lnkMain.Attributes.Add("OnClick", "javascript: return fp_ValidateNewTask('0');")
            Me.lnkSub.Attributes.Add("OnClick", "javascript: return fp_ValidateNewTask('1');")
        End If
        ' The task-list link sends the grandparent window to the task list for the project id in
        ' Session("pid").
        Me.taskLst.Attributes.Add("OnClick", "javascript:parent.parent.window.location = '../ListForms/TaskList.aspx?page=Project&pid=" & Session("pid").ToString & "'")
    End Sub

    ''' <summary>
    ''' Writes each row of the grid back to project_task, then recurses into that row's nested grid.
    ''' After the loop, at every recursion level, phase hours and progress are recomputed and the
    ''' reload script is registered. A second registration under the same type and key "closeme" is
    ''' ignored, so the script appears once.
    ''' </summary>
    Private Sub fp_UpdateGridVals(ByVal pGrid As GridView)
        'Update the task
        Try
            Dim sVal, sBud, sAct, sPrg, sRes As String
            Dim pTask As project_task
            For Each r As GridViewRow In pGrid.Rows
                pTask = New project_task
                ' A non-empty date is converted from the user's display format to the system
                ' format. An empty or unparsable value becomes Date.MinValue.
                sVal = IIf(DirectCast(r.FindControl("txtStartDate"), TextBox).Text.Trim = String.Empty, DirectCast(r.FindControl("txtStartDate"), TextBox).Text, AOCulture.gf_ConvertToSystemDate(DirectCast(r.FindControl("txtStartDate"), TextBox).Text))
                If IsDate(sVal) Then
                    pTask.budget_start_date = CType(sVal, Date)
                Else
                    pTask.budget_start_date = Date.MinValue
                End If
                sVal = IIf(DirectCast(r.FindControl("txtEndDate"), TextBox).Text.Trim = String.Empty, DirectCast(r.FindControl("txtEndDate"), TextBox).Text, AOCulture.gf_ConvertToSystemDate(DirectCast(r.FindControl("txtEndDate"), TextBox).Text))
                If IsDate(sVal) Then
                    pTask.budget_complete_date = CType(sVal, Date)
                Else
                    pTask.budget_complete_date = Date.MinValue
                End If
                ' Non-numeric budget hours are saved as 0.
                sVal = DirectCast(r.FindControl("txtBudHours"), TextBox).Text
                If IsNumeric(sVal) Then
                    pTask.budget_hours = CType(sVal, Double)
                Else
                    pTask.budget_hours = 0
                End If
                ' Status is written only when the hidden field has a value. "Completed" records
                ' the current user and today's date on the linked event. Any other status clears
                ' completed_by_id and uses Date.MinValue. An event is updated only if one exists
                ' for the task.
                sVal = DirectCast(r.FindControl("hdnStatus"), HiddenField).Value
                If Not sVal = String.Empty Then
                    pTask.status = sVal
                    Dim oEvents As New clsEvents
                    If pTask.status = "Completed" Then
                        pTask.completed_by_id = Guid.Parse(CType(Session("gs_user_id"), String))
                        oEvents.progress_done_date = Today.Date
                    Else
                        'Return a default of an empty GUID
                        pTask.completed_by_id = Nothing
                        oEvents.progress_done_date = Date.MinValue
                    End If
                    sVal = DirectCast(r.FindControl("hdnTaskId"), HiddenField).Value
                    Dim sEventId As String
                    sEventId = oEvents.GetEventIdFromTaskId(sVal)
                    If Not sEventId = String.Empty Then
                        oEvents.MarkProgressDone(sEventId)
                    End If
                End If
                sVal = DirectCast(r.FindControl("hdnExpanded"), HiddenField).Value
                If IsNumeric(sVal) Then
                    pTask.node_expanded = CType(sVal, Int16)
                End If
                sVal = DirectCast(r.FindControl("hdntaskid"), HiddenField).Value
                pTask.Update_project_task(Guid.Parse(sVal))
                ' The nested grid's id comes from this grid's id. A trailing digit is incremented,
                ' so "gridCheckListBottom1" becomes "gridCheckListBottom2"; otherwise "1" is
                ' appended, so "gridCheckListBottom" becomes "gridCheckListBottom1".
                ID = pGrid.ID
                'Get the number encapsulated in the name of the grid
                If IsNumeric(ID.Substring(ID.Length - 1, 1)) Then
                    sVal = ID.Substring(ID.Length - 1, 1)
                    ID = ID.Replace(sVal, CType(sVal, Double) + 1)
                Else
                    ID = ID + "1"
                End If

                'Update the child tasks
                Dim NestedGv As GridView = DirectCast(r.FindControl(ID), GridView)
                If Not NestedGv Is Nothing AndAlso NestedGv.Rows.Count > 0 Then
                    fp_UpdateGridVals(NestedGv)
                End If
            Next
            project_phase.gf_SetPhaseTaskBudHours(Guid.Parse(hdnPhaseId.Value))
            project_phase.fp_CalcProgress(hdnPhaseId.Value.ToString())
            Dim url As String = "../Project/ProjectCheckLists.aspx?PhaseId=" & Uri.EscapeDataString(If(Request.QueryString("pid"), "")) + "&Page=Project"
            ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script>parent.window.document.location='" + HttpUtility.JavaScriptStringEncode(url) + "';</script>")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads every task of the phase into a DataTable and replaces each parent's budget_hours and
    ''' budget_amount with the sum of its children, bottom-up and in memory. It then writes back
    ''' every row whose node_has_children is neither "0" nor empty. Example: R has children A (2
    ''' hours) and B, and B has C (3) and D (4). B becomes 7, then R becomes 2 + 7 = 9.
    ''' </summary>
    Private Sub fp_UpdateParentTaskBudgetHoursAndAmounts(ByVal id As Guid, Optional isRoot As Boolean = False)
        Dim dtTask As New DataTable
        Dim sSql As String
        Try
            sSql = "SELECT parent_id,project_task_id,budget_hours,project_task_id,budget_amount,node_has_children,node_expanded,budget_start_date " _
                    & " from project_task where project_task.phase_id='" & id.ToString & "'"
            dtTask = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSql)
            Dim dr2 As DataRow()
            ' With no root rows the method exits without writing anything.
            dr2 = dtTask.Select("parent_id IS NULL")
            If dr2.Length > 0 Then
                For Each dr1 As DataRow In dr2
                    Dim drCh() As DataRow
                    drCh = dtTask.Select("parent_id = '" & dr1("project_task_id").ToString & "'")
                    If drCh.Length > 0 Then
                        For Each dr As DataRow In drCh
                            fp_SetChildSum(dr("project_task_id").ToString, dtTask)
                        Next
                    End If
                    ' The root gets the sum of its direct children, whose own values were already
                    ' summed by the fp_SetChildSum calls just above.
                    dtTask.Select("project_task_id = '" & dr1("project_task_id").ToString & "'")(0).Item("budget_hours") = dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" & dr1("project_task_id").ToString & "'")
                    dtTask.Select("project_task_id = '" & dr1("project_task_id").ToString & "'")(0).Item("budget_amount") = dtTask.Compute("SUM(budget_amount)", "budget_amount IS NOT NULL AND parent_id = '" & dr1("project_task_id").ToString & "'")
                Next
            Else
                Exit Sub    'no line values
            End If
            For Each row As DataRow In dtTask.Rows
                ' Only parent rows are written back, so leaf tasks keep their stored values. The
                ' IsNumeric and DBNull checks skip columns without a usable value.
                If Not ((row("node_has_children").ToString = "0") Or (row("node_has_children").ToString = "")) Then
                    Dim oTask As New project_task
                    If IsNumeric(row("budget_hours").ToString) Then oTask.budget_hours = CType(row("budget_hours"), Double)
                    If IsNumeric(row("budget_amount").ToString) Then oTask.budget_amount = CType(row("budget_amount"), Double)
                    If Not IsDBNull(row("node_expanded")) AndAlso row("node_expanded") Then oTask.node_expanded = CType(row("node_expanded"), Int16)
                    If Not IsDBNull(row("budget_start_date")) Then oTask.budget_start_date = CDate(row("budget_start_date"))
                    If row("node_has_children") Then oTask.node_has_children = CType(row("node_has_children"), Int16)
                    oTask.Update_project_task(row("project_task_id"))
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first recursion: every child that has its own children is summed before the parent
    ''' adds up its direct children. Rows with no children are left untouched, so leaves keep their
    ''' values. The table is changed in place, and the function returns nothing.
    ''' </summary>
    Private Function fp_SetChildSum(ByVal pPTId As String, ByRef _dtTask As DataTable)
        Try
            Dim drCh() As DataRow
            drCh = _dtTask.Select("parent_id = '" & pPTId & "'")
            If drCh.Length > 0 Then
                For Each dr As DataRow In drCh
                    fp_SetChildSum(dr("project_task_id").ToString, _dtTask)
                Next
                _dtTask.Select("project_task_id = '" & pPTId & "'")(0).Item("budget_hours") = _dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" & pPTId & "'")
                _dtTask.Select("project_task_id = '" & pPTId & "'")(0).Item("budget_amount") = _dtTask.Compute("SUM(budget_amount)", "budget_amount IS NOT NULL AND parent_id = '" & pPTId & "'")
            End If
        Catch ex As Exception
        End Try

    End Function
End Class

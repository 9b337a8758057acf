''' <summary>
''' The task list page (ListForms/TaskList.aspx). ChecklistTask_Search builds its queries from its
''' shared SQL: gs_SQL &amp; "project_task" &amp; gs_JoinClaus.
''' </summary>
Public Class TaskList
    Inherits System.Web.UI.Page
    Public Shared gs_SQL As String = "select project_task.project_task_id, project_task.task, project_task.status, project_task.budget_start_date, project_task.budget_complete_date, project_task.percent_complete_estimated, project_task.project_id, project.project_number, project.project_name from "
    Public Shared gs_JoinClaus As String = " left outer join project on project.project_id = project_task.project_id left outer join project_phase on project_phase.project_phase_id = project_task.phase_id "

    Protected WithEvents grdTasks As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Lists the rows a search left (requestFromSearch), else all rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Search.gf_BindGrid(Me, grdTasks, "project_task", Request.QueryString("requestFromSearch") Is Nothing, gs_SQL & "project_task" & gs_JoinClaus)
    End Sub

    Private Sub grdTasks_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdTasks.PageIndexChanging
        grdTasks.PageIndex = e.NewPageIndex
        grdTasks.DataBind()
    End Sub
End Class

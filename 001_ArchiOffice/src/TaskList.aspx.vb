Imports System.Web.UI

''' <summary>
''' The task list page (ListForms/TaskList.aspx). ChecklistTask_Search builds its queries from its
''' shared SQL: gs_SQL &amp; "project_task" &amp; gs_JoinClaus.
''' </summary>
Public Class TaskList
    Inherits System.Web.UI.Page
    Public Shared gs_SQL As String = "select project_task.project_task_id, project_task.task, project_task.status, project_task.budget_start_date, project_task.budget_complete_date, project_task.percent_complete_estimated, project_task.project_id, project.project_number, project.project_name from "
    Public Shared gs_JoinClaus As String = " left outer join project on project.project_id = project_task.project_id "
End Class

' Holds the shared SQL for listing time and expense slips, plus the page's nullable aggregate
' totals, the current user id and a data table. gs_SQL ends with "FROM " and does not name a
' table, so a caller must append the source table and then gs_JoinSQL to get a complete query.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Artrandom.Net
Imports AO.HTMLEncode
Imports AO.Business
Imports AO.BLL.SP
Imports System.Web.UI


Partial Public Class TEList
    Inherits System.Web.UI.Page

    Private uid As String

    'Store the values of time and hours based on the currency from the db
    Dim time_agg_time_hours As Decimal?
    Dim time_agg_time_total As Decimal?
    ''' <summary>
    ''' Like the time totals above, this stays Nothing until a value is assigned.
    ''' </summary>
    Dim time_agg_exp_total As Decimal?

    Dim TEDataSource As DataTable

    ''' <summary>
    ''' A slip_type_id of 2 becomes "Expense", showing clc_slip_code as its job code. Any other
    ''' value becomes "Time", showing the joined job code name. A null task yields only the
    ''' description, and a null description becomes an empty string. Each row also gets a default
    ''' completion image and an edit URL built from its id.
    ''' </summary>
    Public Shared gs_SQL As String = "SELECT time_expense.time_expense_id,time_expense.invoiced_amount,time_expense.description,time_expense.invoice_id,time_expense.slip_type_id,time_expense.charge_status_id, " & _
                                     "time_expense.slip_date, Project.project_number as clc_project_number, Project.project_name as clc_project_name, project_phase.phase_name as clc_display_phasename, " & _
                                     "CASE WHEN time_expense.slip_type_id = 2 THEN time_expense.clc_slip_code ELSE project_job_code.job_code_name END as job_code_name, " & _
                                     "CASE when project_task.task  is null then '' else project_task.task +'/' end +isnull(time_expense.description,'') as clc_display_taskname, " & _
                                     "CASE WHEN time_expense.slip_type_id = 2 THEN 'Expense' ELSE 'Time' END As slip_type,  " & _
                                     "time_expense.project_id,time_expense.phase_id,time_expense.job_code_id,time_expense.task_id,time_expense.user_id, " & _
                                     "time_expense.hours, time_expense.bill_rate, time_expense.total, user_table.clc_user_name As UserName, isnull(time_expense.completion_image, '../AO_Images/slip_incomplete_sm.png') As clc_completion_image, " & _
                                     "'../TimeExpense/TimeAndExpense.aspx?id=' +  convert(varchar(40), time_expense_id) As postbackURL,user_table.initials " & _
                                     "FROM "

    ''' <summary>
    ''' Every join is a LEFT JOIN, so slips that lack a user, job code, project, phase or task still
    ''' appear, with nulls in those columns. The leading space separates the joins from the appended
    ''' table name.
    ''' </summary>
    Public Shared gs_JoinSQL = " Left JOIN user_table  ON time_expense.user_id = user_table.user_id Left JOIN project_job_code  ON " & _
                                "time_expense.job_code_id = project_job_code.project_job_code_id  left join Project on Project.project_id=" & _
                                "time_expense.project_id left join project_phase on project_phase.project_phase_id=time_expense.phase_id " & _
                                "left join project_task on project_task.project_task_id=time_expense.task_id "

    Public Sub New()
    End Sub
End Class

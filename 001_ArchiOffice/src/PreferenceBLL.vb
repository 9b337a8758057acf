' For one pref_task type, recomputes each parent task's budget_hours in an in-memory DataTable as
' the sum of its direct children's hours, then saves every row's hours through
' pref_task.Update_pref_task. fp_RecalcTaskParents walks from a parent up through each ancestor in
' turn.
Imports System.Web

Public Class PreferenceBLL

    Public Shared Sub fp_RecalcTasks(ByVal id As String)
        Dim strsql As String
        Dim dt As New DataTable
        Dim prefTask As pref_task
        Dim cn As SqlClient.SqlConnection


        Try
            strsql = "SELECT * from pref_task where pref_task.pref_task_type_id='" & Replace(id, "'", "''") & "'"


            cn = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cn, strsql)


            Dim rows = dt.Select("parent_id IS NOT NULL")
            If rows.Length > 0 Then
                For Each row In rows
                    fp_RecalcTaskParents(row("parent_id").ToString, dt)
                Next
            End If

            For Each row As DataRow In dt.Rows
                prefTask = New pref_task

                ' DBNull renders as an empty string and is saved as 0. That includes a parent
                ' whose children all lack hours, because Compute then returns DBNull.
                If IsNumeric(row("budget_hours").ToString) Then
                    prefTask.budget_hours = row("budget_hours")
                Else
                    prefTask.budget_hours = 0
                End If
                prefTask.Update_pref_task(row("pref_task_id"))
            Next


        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Shared Sub fp_RecalcTaskParents(ByVal pPTId As String, ByRef _dtTask As DataTable)
        Try
            Dim ptask = _dtTask.Select("pref_task_id = '" & pPTId & "'")
            If ptask.Length > 0 Then
                ' Within each chain, ancestors are summed after their children, so each total uses
                ' the parent values just recomputed.
                _dtTask.Select("pref_task_id = '" & ptask(0)("pref_task_id").ToString & "'")(0)("budget_hours") = _dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" & ptask(0)("pref_task_id").ToString & "'")
                If ptask(0)("parent_id").ToString <> "" Then
                    fp_RecalcTaskParents(ptask(0)("parent_id").ToString, _dtTask)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class

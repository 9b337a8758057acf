Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Maps one row of the project_phase table onto nullable properties and provides shared helpers
''' that read and maintain the phase tree, which is linked through parent_id. Insert_project_phase,
''' Update_project_phase and Delete_project_phase write a single row through an adapter whose
''' commands come from a SqlCommandBuilder. Insert and Delete can then renumber the whole project
''' through fp_UpdateSortOrder, and inserting a child also rebuilds its display name through
''' gf_UpdatePhaseNames. Progress is rolled up from the bottom: fp_CalcProgress derives a phase's
''' task fractions from project_task, then updateParentProgress averages children into each ancestor
''' in turn. Most helpers use the SqlConnection stored in the session under "cnGlobal", and
''' gf_ResetBudget also reads the project id stored under "pid". The remaining helpers open their
''' own connection from SQLNative().ConnectionString.
''' </summary>
Public Class project_phase
    ''' <summary>
    ''' Numbers the tree levels 0 to 3, with All first, then GrandParents, Parents and Children in
    ''' that order.
    ''' </summary>
    Public Enum Phases
        All = 0
        GrandParents = 1
        Parents = 2
        Children = 3
    End Enum
    ''' <summary>
    ''' Rebuilds clc_display_phasename for one phase and, unless pGoUp is True, for its descendants
    ''' up to three levels down. A root phase's display name is its own phase_name. A child's
    ''' display name is its parent's display name, then ':', then its own phase_name. pOldName and
    ''' pNewName are the phase_name values before and after a rename, and they are used only to cut
    ''' the old prefix out of descendant names. Any exception is caught and reported as False, so a
    ''' partly applied rename gives no other signal.
    ''' </summary>
    Public Shared Function gf_UpdatePhaseNames(ByVal pOldName As String, ByVal pNewName As String, ByVal pPhaseId As String, Optional ByVal pGoUp As Boolean = False) As Boolean
        Try
            Dim sSql As String = ""
            Dim sSQlstring As String = ""

            ' Doubles every single quote so each value can sit inside a quoted SQL string literal
            ' built below.
            pOldName = Replace(pOldName, "'", "''")
            pNewName = Replace(pNewName, "'", "''")
            pPhaseId = Replace(pPhaseId, "'", "''")

            ' Matches only when the phase is a root. For a child phase this statement changes
            ' nothing, and the join statement below sets the name instead.
            sSql = "UPDATE project_phase SET clc_display_phasename = phase_name WHERE project_phase_id ='" & pPhaseId & "' AND parent_id IS NULL"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)

            ' For a child phase, copies the parent's stored display name and appends ':' and the
            ' child's phase_name. For example, a parent shown as "Design" and a child named
            ' "Review" give "Design:Review". This reads the parent's value as stored, so the
            ' parent's own display name must already be current. For a root phase, the inner join
            ' finds no parent row and nothing changes.
            sSql = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name " & _
                    "FROM project_phase PP1 " & _
                    "INNER JOIN project_phase PP2 ON pp1.parent_id=pp2.project_phase_id " & _
                    "WHERE pp1.project_phase_id ='" & pPhaseId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)

            ' With pGoUp True, only this phase's own name is rebuilt. Insert_project_phase passes
            ' True because a freshly inserted phase has no descendants yet.
            If Not pGoUp Then
                ' For each descendant, keeps the part of its display name after the old prefix and
                ' puts the renamed phase's new display name in front. The SUBSTRING start works
                ' out to (length of the old prefix) + 1. Example: old prefix "Design:Draft" (12
                ' characters) is renamed to "Design:Final Draft" (18 characters). The start is 18
                ' - 11 + 5 + 1 = 13, so "Design:Draft:Walls" keeps ":Walls" and becomes
                ' "Design:Final Draft:Walls". The IN list covers children, grandchildren and
                ' great-grandchildren of pPhaseId.
                sSql = "UPDATE project_phase SET clc_display_phasename = (SELECT P0.clc_display_phasename FROM project_phase P0 WHERE P0.project_phase_id ='" & pPhaseId & "') + " & _
                        "SUBSTRING(clc_display_phasename, LEN((SELECT P0.clc_display_phasename FROM project_phase P0 WHERE P0.project_phase_id ='" & pPhaseId & "')) - LEN('" & pNewName & "') + LEN('" & pOldName & "') + 1, LEN(clc_display_phasename)) WHERE project_phase_id IN " & _
                    "(SELECT project_phase_id from project_phase WHERE parent_id IN " & _
                        "( SELECT project_phase_id from project_phase WHERE " & _
                        "parent_id IN( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "') " & _
                        "OR project_phase_id IN " & _
                            "( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "') " & _
                        ") " & _
                    "OR project_phase_id IN (SELECT project_phase_id from project_phase WHERE " & _
                        "parent_id IN( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "') " & _
                            "OR project_phase_id IN " & _
                                "( SELECT project_phase_id from project_phase WHERE parent_id ='" & pPhaseId & "')" & _
                                    ")" & _
                    ")"

            End If
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)
            gf_UpdatePhaseNames = True
        Catch ex As Exception
            gf_UpdatePhaseNames = False
        End Try
    End Function
    ''' <summary>
    ''' Runs caller-supplied SQL text on the session connection and returns the rows in a DataTable
    ''' named "project_phase". The connection is opened only if it was closed, and it is closed
    ''' again only in that case. A caller's already open connection therefore stays open afterwards.
    ''' Errors are passed back to the caller.
    ''' </summary>
    Public Shared Function Get_Project_phases(ByVal sSQL As String) As DataTable
        Dim da As SqlDataAdapter
        Dim dt As New DataTable("project_phase")

        Dim sqlClass As New SQLNative()
        Dim cn As New SqlConnection
        Dim wasClosed As Boolean
        Try
            cn = HttpContext.Current.Session("cnGlobal")
            ' Records the incoming connection state so that the Finally block restores exactly
            ' that state.
            wasClosed = (cn.State = ConnectionState.Closed)
            If wasClosed Then
                cn.Open()
            End If
            da = New SqlDataAdapter(sSQL, cn)
            da.Fill(dt)
            Get_Project_phases = dt
        Catch ex As Exception
            Throw ex
        Finally
            If wasClosed Then cn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns the fixed-fee phases shown on invoices for one project, ordered by sort_order. A row
    ''' is included when flag_hourly_fee is 0 or NULL, ol_client_id is 1, flag_show_on_invoice is 1,
    ''' and the phase is either a root (parent_id NULL or 0) or its parent has
    ''' node_expanded_for_billing = 1. Children of a collapsed parent are therefore left out.
    ''' PreviousInvoicedPercent is a fraction: 2500 invoiced of a 10000 budget gives 0.25. A zero or
    ''' NULL budget gives 0 there.
    ''' </summary>
    Shared Function gf_getFixedFees(ByVal _projctID As Guid) As DataTable
        Dim sSQL As String
        Dim dt As New DataTable("project_phase")
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim sqlClass As New SQLNative()
        Dim cn As New SqlConnection
        Dim wasClosed As Boolean
        Try
            cn = HttpContext.Current.Session("cnGlobal")
            ' @project_id appears twice, in the outer filter and in the parent subquery, and both
            ' places bind to the single parameter added below. Unlike PreviousInvoiced,
            ' PreviousInvoicedPercent is not wrapped in COALESCE, so a NULL invoiced amount
            ' against a positive budget yields NULL in that column.
            sSQL = " Select  PP.project_phase_id, " & _
            " PP.clc_display_phasename as phase_name, " & _
            " PP.clc_budget_percent as clc_budget_percent, " & _
            " COALESCE(PP.clc_budget_fees_fixed,0) AS clc_budget_fees_fixed, " & _
            " Case " & _
            " WHEN clc_budget_fees_fixed > 0 THEN PP.clc_invoiced_fees_fixed / " & _
            " PP.clc_budget_fees_fixed  " & _
            " ELSE 0 " & _
        " END " & _
        " AS PreviousInvoicedPercent, " & _
        " COALESCE(PP.clc_invoiced_fees_fixed,0) AS PreviousInvoiced, " & _
        " PP.clc_invoice_bill_percent, " & _
        " COALESCE(PP.invoice_bill_fees,0) as clc_invoice_bill_fees, " & _
        " COALESCE(PP.clc_invoiced_fees_remaining,0) AS Remaining, " & _
        " PP.project_id " & _
        " FROM " & _
        " project_phase PP " & _
        " WHERE PP.ol_client_id = 1 AND " & _
        " PP.project_id = @project_id AND " & _
        " (PP.flag_hourly_fee = 0 OR PP.flag_hourly_fee IS NULL) AND " & _
        " ((PP.flag_show_on_invoice = 1 AND (PP.parent_id IS NULL OR PP.parent_id = 0)) " & _
        " OR " & _
        " (PP.flag_show_on_invoice = 1 AND PP.parent_id IS NOT NULL AND PP.parent_id IN " & _
        " (SELECT PP2.project_phase_id FROM project_phase PP2 WHERE PP2.node_expanded_for_billing = 1 and PP2.project_id = @project_id AND PP2.ol_client_id = 1))) " & _
        " ORDER BY PP.sort_order ASC"

            ' Same open-if-closed, close-only-if-opened-here pattern as Get_Project_phases, so the
            ' shared session connection keeps its prior state.
            wasClosed = (cn.State = ConnectionState.Closed)
            If wasClosed Then
                cn.Open()
            End If
            cmd = New SqlCommand(sSQL, cn)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = _projctID
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            gf_getFixedFees = dt
        Catch ex As Exception
            Throw ex
        Finally
            If wasClosed Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns active phases of a project as text/value pairs, plus haschild and sort_order, for
    ''' list controls. It uses its own connection, which Using disposes. With getsubphase True and a
    ''' parent_id given, the result is that parent's direct children. Otherwise the result is the
    ''' top-level rows. DISTINCT removes duplicate rows, and the result is ordered by sort_order and
    ''' then phase_name.
    ''' </summary>
    Public Shared Function gf_getProjectPhase(ByVal project_id As Guid, Optional getsubphase As Boolean = False, Optional ByVal parent_id As Guid? = Nothing) As DataTable
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmd As SqlCommand = cn.CreateCommand()
            With cmd
                .CommandText = "SELECT distinct phase_name as text, project_phase_id as value,node_has_children as haschild,sort_order" +
                    " From project_phase WHERE flag_active=1 and project_id = @project_id  "
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                ' Both branches add @parent_id, so the command text and its parameters always
                ' agree. Passing getsubphase True without a parent_id falls through to the
                ' top-level query.
                If getsubphase AndAlso parent_id.HasValue Then
                    .CommandText += " and parent_id=@parent_id"
                    .Parameters.Add(New SqlClient.SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = parent_id.Value
                Else
                    ' Top-level rows here are those whose parent_id is NULL or equal to the value
                    ' bound in the next line.
                    .CommandText += " and (parent_id is null or parent_id=@parent_id)"
                    .Parameters.Add(New SqlClient.SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = Guid.Empty
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id
                ' The ORDER BY is appended last because the WHERE clause above is assembled in
                ' pieces.
                .CommandText += " order by sort_order,phase_name"
            End With
            Dim dt As New DataTable("project_Phase")
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            gf_getProjectPhase = dt
        End Using
    End Function

    ''' <summary>
    ''' Recomputes two rollups for one phase from time_expense. clc_actual_hours is the sum of hours
    ''' on slips with slip_type_id 1. clc_expenses is the sum of bill_rate * hours on slips with
    ''' slip_type_id 2. A phase with no slips of a given type gets NULL in that column rather than
    ''' 0, because SUM over no rows is NULL. Both statements run on one connection without a
    ''' transaction, so the first can be committed even if the second fails.
    ''' </summary>
    Public Shared Function gf_SetPhaseActualHours(ByVal phaseid As Guid) As Int16
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim sSQL As String
            Dim cmd As SqlCommand = cn.CreateCommand()
            With cmd
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                ' The parameter is added once and serves both statements, because changing
                ' CommandText leaves the Parameters collection in place.
                .Parameters.Add(New SqlClient.SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid


                sSQL = "update project_phase set clc_actual_hours= (select sum(hours) from time_expense where slip_type_id = 1 AND " +
                    "time_expense.phase_id=@phase_id) where project_phase_id= @phase_id"

                .CommandText = sSQL
                .ExecuteNonQuery()

                sSQL = "update project_phase set clc_expenses= (select sum(bill_rate * hours) from time_expense where slip_type_id = 2 AND " +
                    "time_expense.phase_id=@phase_id) where project_phase_id= @phase_id"

                .CommandText = sSQL
                .ExecuteNonQuery()
            End With
        End Using
    End Function

    ''' <summary>
    ''' Rescales every phase budget of the session project ("pid") to a new total and returns True
    ''' on every path. The current total comes from project_bill: poc_fees_clc when pIsPOC is True,
    ''' otherwise unit_cost_rate * unit_cost_size. If that total is missing or already equal to
    ''' pNewTotal, nothing is written. Example: new total 80000, a fixed phase at 0.75 and an hourly
    ''' phase at 0.25. The budgets become 60000 fixed and 20000 hourly, and the project's fixed
    ''' total becomes 60000.
    ''' </summary>
    Public Shared Function gf_ResetBudget(ByVal pNewTotal As Double, Optional ByVal pIsPOC As Boolean = True) As Boolean
        Dim sSql As String
        Dim sqlClass As New SQLNative()
        Dim sRes As String
        Dim dt As New DataTable()

        If pIsPOC Then
            sSql = "SELECT ISNULL(poc_fees_clc, 0) FROM project_bill WHERE project_id = '" & HttpContext.Current.Session("pid") & "'"
        Else
            sSql = "SELECT ISNULL(unit_cost_rate, 0) * ISNULL(unit_cost_size, 0) FROM project_bill WHERE project_id = '" & HttpContext.Current.Session("pid") & "'"
        End If
        sRes = sqlClass.ExecuteScalar(sSql)

        ' A non-numeric result, such as no project_bill row, means there is no stored total to
        ' compare against, so the method leaves all budgets untouched.
        If Not IsNumeric(sRes) Then
            Return True
        ElseIf sRes = pNewTotal Then
            Return True
        Else
            'first update budgets for phases
            sSql = "UPDATE project_phase " & _
                    "SET budget_fees_fixed = CASE WHEN ISNULL(flag_hourly_fee, 0) = 0 THEN ISNULL(budget_percent, 0) * " & pNewTotal & " END, " & _
                    "budget_fees_hourly = CASE WHEN ISNULL(flag_hourly_fee, 0) = 1 THEN ISNULL(budget_percent, 0) * " & pNewTotal & " END " & _
                    "WHERE project_id = '" & HttpContext.Current.Session("pid").ToString & "'"
            ' Each CASE has no ELSE, so the column that does not match the phase's hourly flag is
            ' set to NULL. Every phase therefore ends up with a budget in only one of the two
            ' columns. budget_percent is used as a fraction of the total, for example 0.25 * 80000
            ' = 20000.
            sqlClass.ExecuteSql(sSql, False)

            ' Sums the hourly budgets just written. The outer ISNULL gives 0 when the project has
            ' no hourly phases.
            sSql = "SELECT ISNULL(SUM(ISNULL(budget_fees_hourly, 0)), 0) FROM project_phase WHERE ISNULL(flag_hourly_fee, 0) = 1 AND project_id = '" & HttpContext.Current.Session("pid").ToString & "'"
            sRes = sqlClass.ExecuteScalar(sSql)

            ' The project's fixed total is whatever remains after the hourly budgets. For example,
            ' 80000 - 20000 = 60000. user_total_budget_fees keeps the full new total.
            sSql = "UPDATE project SET clc_phase_t_bgt_fees_fix = " & pNewTotal - CDbl(sRes) & ", user_total_budget_fees = " & pNewTotal & " WHERE project_id = '" & HttpContext.Current.Session("pid").ToString & "'"
            sqlClass.ExecuteSql(sSql, False)

            Return True
        End If


    End Function

    ''' <summary>
    ''' Sets clc_tasks_budget_hours to the sum of budget_hours over top-level tasks (parent_id NULL)
    ''' of the phase. Subtasks are left out so that their hours are not counted twice under their
    ''' parent task. The result is the number of rows affected: 1 when the phase exists, 0
    ''' otherwise. With no top-level tasks, the sum and the column are NULL.
    ''' </summary>
    Public Shared Function gf_SetPhaseTaskBudHours(ByVal phaseid As Guid) As Int16
        Using cn As New SqlConnection(New SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmd As SqlCommand = cn.CreateCommand()
            With cmd
                .CommandText = "update project_phase set clc_tasks_budget_hours = " +
                    "(select SUM(ISNULL(project_task.budget_hours,0)) from project_task where project_task.phase_id=@phase_id and project_task.parent_id is null) " +
                    "where project_phase_id= @phase_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid
                gf_SetPhaseTaskBudHours = .ExecuteNonQuery()
            End With
        End Using
    End Function

    ''' <summary>
    ''' Computes two fractions for a phase from its leaf tasks, meaning tasks with node_has_children
    ''' = 0. clc_tasks_percent is completed budget hours divided by all leaf budget hours.
    ''' clc_tasks_percent_estimated adds, to the completed hours, percent_complete_estimated *
    ''' budget_hours for tasks not yet completed, and divides that by the same total. After writing,
    ''' it starts the climb through updateParentProgress. Returns True on every path that finishes.
    ''' </summary>
    Public Shared Function fp_CalcProgress(ByVal pPhaseId As String) As Boolean
        Dim sSql As String
        Dim dt As New DataTable
        Dim sTotalPCE As Decimal
        Dim sResult As String
        Dim sTotalHours As Decimal
        Dim sCompHours As Decimal

        pPhaseId = Replace(pPhaseId, "'", "''")

        ' PCE is forced to 0 for completed tasks so they are not counted again in the estimate.
        ' They are added back through the completed-hours sum instead.
        sSql = "SELECT ISNULL(status, '') As status, ISNULL(budget_hours, 0) As budget_hours, parent_id, " & _
               "CASE WHEN status = 'Completed' THEN 0 ELSE ISNULL(percent_complete_estimated, 0) * ISNULL(budget_hours, 0) END As PCE, " & _
               "ISNULL(node_has_children, 0) AS node_has_children From Project_Task Where phase_id ='" & pPhaseId & "'"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSql)

        ' DataTable.Compute returns DBNull when no row matches the filter, and its ToString is
        ' empty. The If below turns that into 0.
        sResult = dt.Compute("SUM(budget_hours)", "node_has_children = 0").ToString
        sTotalHours = If(sResult <> String.Empty, CDec(sResult), 0)

        ' A zero total, from no leaf tasks or only zero-hour leaves, resets both fractions to 0
        ' and avoids dividing by zero. This path returns before the parent is updated, so
        ' ancestors keep their previous values.
        If sTotalHours = 0 Then
            'remove calculated values
            sSql = "update project_phase set clc_tasks_percent = 0 ,clc_tasks_percent_estimated = 0  where project_phase_id = '" + pPhaseId + "'"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)
            Return True
        End If

        'get completed hours
        sResult = dt.Compute("SUM(budget_hours)", "status='" & "Completed" & "' AND PCE = 0 AND node_has_children = 0").ToString
        sCompHours = If(sResult <> String.Empty, CDec(sResult), 0)

        'get estimated hours
        sResult = dt.Compute("SUM(PCE)", "PCE > 0 AND node_has_children = 0").ToString
        sTotalPCE = If(sResult <> String.Empty, CDec(sResult), 0)
        sTotalPCE = sCompHours + sTotalPCE

        'set calculated percent and estimated percent for phase
        sTotalPCE = sTotalPCE / sTotalHours

        ' Sums completed leaf hours again, without the PCE filter, to give the plain completed
        ' fraction. In the example above this is 10 / 40 = 0.25.
        sResult = dt.Compute("SUM(budget_hours)", "status='" & "Completed" & "' AND node_has_children = 0").ToString
        sCompHours = If(sResult <> String.Empty, CDec(sResult), 0)
        sCompHours = sCompHours / sTotalHours

        sSql = "update project_phase set clc_tasks_percent = " & sCompHours & ", clc_tasks_percent_estimated = " & sTotalPCE & "  where project_phase_id = '" + pPhaseId + "'"
        gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)

        'now check parent
        sSql = "SELECT parent_id FROM project_phase WHERE project_phase_id = '" & pPhaseId & "'"
        ' Looks up this phase's parent. An empty result ends here, otherwise updateParentProgress
        ' rolls the change up through every ancestor.
        sResult = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session.Item("cnGlobal"))
        If sResult <> String.Empty Then
            updateParentProgress(sResult)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Renumbers invoice_sort_order across the whole project in depth-first order and sets
    ''' node_level from each row's depth. Siblings follow their sort_order. The tree is walked in a
    ''' DataTable, and then every loaded row is written back with its own UPDATE. Example: roots R1
    ''' and R2, where R1 has children C1 and C2 and C1 has child G1. The order is R1=1, C1=2, G1=3,
    ''' C2=4, R2=5, with levels 0, 1, 2, 1, 0.
    ''' </summary>
    Public Shared Sub fp_UpdateSortOrder(pProjectId As String)
        Dim sSql As String
        Dim dt As New DataTable
        Dim dRows() As DataRow
        Dim dChildRows() As DataRow
        Dim m As Integer

        Try
            pProjectId = Replace(pProjectId, "'", "''")
            sSql = "SELECT * FROM project_phase WHERE project_id = '" & pProjectId & "'"
            dt = gf_GetDataTable2(HttpContext.Current.Session.Item("cnGlobal"), sSql)

            ' A project with no phases has nothing to renumber.
            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Exit Sub

            ' Only rows with a NULL parent_id start a branch. Rows reachable from no such root are
            ' never visited.
            dRows = dt.Select("parent_id IS NULL", "sort_order")
            'loop through grandparents
            If dRows.Length > 0 Then
                For Each dRow In dRows
                    ' m is the single running counter. fp_UpdateChildSortOrder receives it ByRef,
                    ' so numbering continues after each recursive call returns.
                    m += 1
                    dt.Select("project_phase_id = '" & dRow.Item("project_phase_id").ToString & "'")(0).Item("invoice_sort_order") = m
                    dt.Select("project_phase_id = '" & dRow.Item("project_phase_id").ToString & "'")(0).Item("node_level") = 0

                    dChildRows = dt.Select("parent_id = '" & dRow.Item("project_phase_id").ToString & "'", "sort_order")
                    If dChildRows.Length > 0 Then
                        For Each dChildRow In dChildRows
                            m += 1
                            dt.Select("project_phase_id = '" & dChildRow.Item("project_phase_id").ToString & "'")(0).Item("invoice_sort_order") = m
                            dt.Select("project_phase_id = '" & dChildRow.Item("project_phase_id").ToString & "'")(0).Item("node_level") = 1
                            ' Reassigning dChildRows here does not change the loop in progress,
                            ' because For Each evaluated its array once when the loop began. The
                            ' new array is only used as the grandchildren passed to the helper.
                            dChildRows = dt.Select("parent_id = '" & dChildRow.Item("project_phase_id").ToString & "'", "sort_order")
                            If dChildRows.Length > 0 Then
                                ' Passes level 1. The helper increments its own copy first, so
                                ' grandchildren get node_level 2.
                                fp_UpdateChildSortOrder(dt, dChildRows, dChildRow.Item("project_phase_id").ToString, m, 1)
                            Else
                                'do nothing
                            End If
                        Next
                    Else
                        'do nothing
                    End If
                Next

                ' Writes back every row loaded for the project, not only the ones visited. Rows
                ' never reached from a root are written with the values they were loaded with.
                For Each dRow As DataRow In dt.Rows
                    sSql = "UPDATE project_phase SET invoice_sort_order = " & dRow.Item("invoice_sort_order").ToString & ", node_level = " & _
                            dRow.Item("node_level").ToString & " WHERE project_phase_id = '" & dRow.Item("project_phase_id").ToString & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Numbers dChildRows, which are the children of one phase, at pNodeLevel + 1, and recurses
    ''' into each child's children before moving to the next sibling. This keeps the depth-first
    ''' order. k is shared ByRef with the caller, so the numbering stays consecutive across the
    ''' whole tree.
    ''' </summary>
    Private Shared Sub fp_UpdateChildSortOrder(ByRef dtTemp As DataTable, dChildRows() As DataRow, pPhaseId As String, ByRef k As Integer, pNodeLevel As Integer)
        Try
            If dChildRows.Length > 0 Then
                ' pNodeLevel is ByVal, so this increment applies only within this call. Siblings
                ' at the same depth therefore all get the same level.
                pNodeLevel += 1
                For Each dChildRow In dChildRows
                    k += 1
                    dtTemp.Select("project_phase_id = '" & dChildRow.Item("project_phase_id").ToString & "'")(0).Item("invoice_sort_order") = k
                    dtTemp.Select("project_phase_id = '" & dChildRow.Item("project_phase_id").ToString & "'")(0).Item("node_level") = pNodeLevel

                    ' As in the caller, the reassignment feeds only the recursive call, while the
                    ' For Each keeps walking the original siblings.
                    dChildRows = dtTemp.Select("parent_id = '" & dChildRow.Item("project_phase_id").ToString & "'", "sort_order")
                    If dChildRows.Length > 0 Then
                        fp_UpdateChildSortOrder(dtTemp, dChildRows, dChildRow.Item("project_phase_id").ToString, k, pNodeLevel)
                    Else
                        'do nothing
                    End If
                Next
            Else
                'do nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a phase and its descendants up to three levels below, along with each one's tasks
    ''' and job codes. Then, if the deleted phase had a parent that now has no children left, it
    ''' clears that parent's node_has_children. Rows are deleted with sort updates turned off, so
    ''' invoice_sort_order is not renumbered here. Any exception yields False. By then some rows may
    ''' already be gone.
    ''' </summary>
    Function delete_PhasesTasksCodes(ByVal pPhaseId As String)
        Dim projectphase As New project_phase
        Dim task As New project_task
        Dim jobcode As New project_phase_job_code

        Try
            pPhaseId = Replace(pPhaseId, "'", "''")
            Dim sSql As String
            ' Builds the set in three widening steps. S1 is the phase and its children. S2 is S1
            ' plus rows whose parent is in S1. The final set is S2 plus rows whose parent is in
            ' S2. The result therefore reaches great-grandchildren.
            sSql = "SELECT project_phase_id, parent_id FROM project_phase WHERE project_phase_id IN( " +
                "SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( " +
                "select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') OR parent_id IN " +
                "(SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( " +
                "select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "') OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "')))"

            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSql)

            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ' Each phase is deleted with pUpdateSort False, so no renumbering happens per
                    ' row. Its tasks and job codes are then deleted by phase id.
                    projectphase.Delete_project_phase(dr("project_phase_id"), False)
                    task.Delete_project_phase_tasks(dr("project_phase_id"))
                    jobcode.Delete_project_phase_job_code_By_PhaseID(dr("project_phase_id"), Guid.Empty, False)
                Next

                ' dt was loaded before the deletes, so the removed phase's parent_id is still
                ' readable from memory here.
                If dt.Select("project_phase_id = '" & pPhaseId & "' AND parent_id IS NOT NULL").Length > 0 Then
                    sSql = "SELECT COUNT(*) FROM project_phase WHERE parent_id = '" & dt.Select("project_phase_id = '" & pPhaseId & "'")(0).Item("parent_id").ToString & "'"
                    ' The count comes back as text, and only an exact "0" means the parent has no
                    ' remaining children.
                    If gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session.Item("cnGlobal")) = "0" Then
                        sSql = "UPDATE project_phase SET node_has_children = NULL WHERE project_phase_id = '" & dt.Select("project_phase_id = '" & pPhaseId & "'")(0).Item("parent_id").ToString & "'"
                        gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sSql)
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any time_expense row points at the phase or at a descendant up to three
    ''' levels below. This is the same set that delete_PhasesTasksCodes removes. When no slips are
    ''' found, the function falls through and returns the default False. Errors are passed back to
    ''' the caller.
    ''' </summary>
    Public Shared Function validateIfPhasehasSlips(ByVal pPhaseId As String) As Boolean
        Try
            Dim sql As String
            Dim ret As String

            pPhaseId = Replace(pPhaseId, "'", "''")
            sql = "select count(phase_id) from time_expense where phase_id in(SELECT project_phase_id FROM project_phase WHERE project_phase_id IN( " +
                "SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( " +
                "select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "' OR parent_id = '" & pPhaseId & "') OR parent_id IN " +
                "(SELECT project_phase_id FROM project_phase WHERE project_phase_id IN ( " +
                "select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "') OR parent_id IN (select project_phase_id from project_phase WHERE project_phase_id = '" & pPhaseId & "'  OR parent_id = '" & pPhaseId & "'))))"

            ret = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session.Item("cnGlobal"))

            ' An empty scalar result is treated as a count of zero.
            If ret = "" Then ret = "0"
            If CInt(ret) > 0 Then
                Return True
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sets a phase's clc_tasks_percent and clc_tasks_percent_estimated to plain averages of its
    ''' direct children's values, then repeats for its parent until a phase has no parent. The
    ''' averages are not weighted by hours. For example, children at 0.2, 0.6 and 1.0 give 0.6 even
    ''' if one child dominates the budget. Any error closes the reader and is swallowed, which stops
    ''' the climb at that level without notice.
    ''' </summary>
    Private Shared Function updateParentProgress(ByVal pPhaseId As String)
        Dim sql As String
        Dim dr As SqlDataReader
        Dim sqlClass As New SQLNative()
        Dim avgper As Decimal
        Dim avges As Decimal

        Try
            'current phase children progress
            sql = "SELECT SUM(ISNULL(clc_tasks_percent, 0)) AS TPercent, SUM(ISNULL(clc_tasks_percent_estimated, 0)) AS TEstimated, " & _
                    "COUNT(project_phase_id) AS CCount FROM project_phase WHERE parent_id = '" & pPhaseId & "'"
            ' The aggregate query always returns exactly one row. With no children, CCount is 0
            ' and both sums are NULL.
            dr = sqlClass.ExecuteSqlReader(sql)
            If dr.HasRows Then
                While dr.Read
                    ' The CCount guard avoids dividing by zero. A phase with no children is
                    ' written with 0 for both values, because avgper and avges start at 0.
                    If dr.Item("CCount") > 0 Then avgper = dr.Item("TPercent") / dr.Item("CCount")
                    If dr.Item("CCount") > 0 Then avges = dr.Item("TEstimated") / dr.Item("CCount")
                End While
            End If
            ' The reader is closed before the next statements run.
            dr.Close()

            sql = "update project_phase set clc_tasks_percent = " & avgper & ", clc_tasks_percent_estimated = " & avges & "  where project_phase_id = '" + pPhaseId + "'"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), sql)

            'now check parent
            sql = "SELECT parent_id FROM project_phase WHERE project_phase_id = '" & pPhaseId & "'"
            ' pPhaseId now holds the parent's id, and an empty value stops the recursion at the
            ' root.
            pPhaseId = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session.Item("cnGlobal"))
            If pPhaseId <> String.Empty Then
                updateParentProgress(pPhaseId)
            End If
        Catch ex As Exception
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Backing fields for one row. Nullable fields left as Nothing, and Guid fields left empty, are
    ''' treated by Insert and Update as not set, so those columns are skipped.
    ''' </summary>
    Private _project_phase_id As Guid
    Private _flag_active As Int16?
    Private _hourly_fee As Double?
    Private _flag_hourly_cap As Int16?
    Private _flag_hourly_fee As Int16?
    Private _phase_name As String
    Private _project_id As Guid
    Private _flag_show_on_invoice As Int16?
    Private _sort_order As Int16?
    Private _shuffle As Int16?
    Private _phase_type As String
    Private _ol_client_id As Int16?
    Private _parent_id As Guid
    Private _pref_phase_id As Guid
    Private _flag_tasks_loaded As Int16?
    Private _budget_fees_hourly As Double?
    Private _budget_fees_fixed As Double?
    Private _budget_hours As Double?
    Private _clc_actual_fees_total As Double?
    Private _clc_actual_hours As Double?
    Private _clc_budget_hours As Double?
    Private _clc_variance_hours As Double?
    Private _clc_variance_fees_total As Double?
    Private _clc_budget_fees_fixed As Double?
    Private _node_expanded As Int16?
    Private _node_last_child As Int16?
    Private _node_has_children As Int16?
    Private _node_is_parent As Int16?
    Private _clc_actual_percent As Double?
    Private _clc_actual_rate As Double?
    Private _clc_budget_fees_hourly As Double?
    Private _clc_budget_percent As Double?
    Private _clc_invoiced_fees_fixed As Double?
    Private _clc_invoiced_fees_hourly As Double?
    Private _clc_invoiced_fees_remaining As Double?
    Private _clc_invoiced_percent As Double?
    Private _clc_budget_rate As Double?
    Private _clc_node_symbol As String
    Private _clc_node_type As Int16?
    Private _clc_budget_fees_total As Double?
    Private _budget_percent As Double?
    Private _budget_rate As Double?
    Private _invoice_bill_percent As Double?
    Private _invoice_bill_fees As Double?
    Private _clc_invoiced_fees_remaining_t As Double?
    Private _clc_invoice_bill_fees As Double?
    Private _clc_invoice_bill_percent As Double?
    Private _node_expanded_for_billing As Int16?
    Private _clc_qv_cost As Double?
    Private _clc_qv_remaining As Double?
    Private _clc_qv_billed As Double?
    Private _clc_actual_hours_cap As Double?
    Private _clc_tasks_actual_hours As Double?
    Private _clc_tasks_budget_hours As Double?
    Private _clc_tasks_percent As Double?
    Private _clc_actual_fees_total_cap As Double?
    Private _clc_budget_percent_fixed As Double?
    Private _clc_quickview_bars As String
    Private _clc_expenses As Double?
    Private _clc_t_bdgt_hrs_compl_tsks As Double?
    Private _invoiced_amount_matrix As Double?
    Private _invoiced_amount_time As Double?
    Private _clc_actual_percent_cap As Double?
    Private _qblinkid As String
    Private _clc_display_phasename As String
    Private _clc_actual_fees_cap_hrly As Double?
    Private _clc_actual_hours_cap_hrly As Double?
    Private _clc_actual_percent_cap_hrly As Double?
    Private _parent_id_copy As Int16?
    Private _clc_expenses_reimb As Double?
    Private _clc_invoiced_fees_add As Double?
    ''' <summary>
    ''' Insert and Update always write modify_date from DateTime.Now and never read this field.
    ''' </summary>
    Private _modify_date As Double?
    Private _invoice_sort_order As Int16?
    Private _node_level As Int16?
    Private _start_date As DateTime?
    Private _end_date As DateTime?
    ''' <summary>
    ''' Each property below is a plain get/set over its field. Only whether the value is set matters
    ''' to Insert and Update.
    ''' </summary>
    Public Property project_phase_id() As Guid
        Get
            Return Me._project_phase_id
        End Get
        Set(ByVal value As Guid)
            Me._project_phase_id = value
        End Set
    End Property
    Public Property flag_active() As Int16?
        Get
            Return Me._flag_active
        End Get
        Set(ByVal value As Int16?)
            Me._flag_active = value
        End Set
    End Property
    Public Property hourly_fee() As Double?
        Get
            Return Me._hourly_fee
        End Get
        Set(ByVal value As Double?)
            Me._hourly_fee = value
        End Set
    End Property
    Public Property flag_hourly_cap() As Int16?
        Get
            Return Me._flag_hourly_cap
        End Get
        Set(ByVal value As Int16?)
            Me._flag_hourly_cap = value
        End Set
    End Property
    Public Property flag_hourly_fee() As Int16?
        Get
            Return Me._flag_hourly_fee
        End Get
        Set(ByVal value As Int16?)
            Me._flag_hourly_fee = value
        End Set
    End Property
    Public Property phase_name() As String
        Get
            Return Me._phase_name
        End Get
        Set(ByVal value As String)
            Me._phase_name = value
        End Set
    End Property
    Public Property project_id() As Guid
        Get
            Return Me._project_id
        End Get
        Set(ByVal value As Guid)
            Me._project_id = value
        End Set
    End Property
    Public Property flag_show_on_invoice() As Int16?
        Get
            Return Me._flag_show_on_invoice
        End Get
        Set(ByVal value As Int16?)
            Me._flag_show_on_invoice = value
        End Set
    End Property
    Public Property sort_order() As Int16?
        Get
            Return Me._sort_order
        End Get
        Set(ByVal value As Int16?)
            Me._sort_order = value
        End Set
    End Property
    Public Property shuffle() As Int16?
        Get
            Return Me._shuffle
        End Get
        Set(ByVal value As Int16?)
            Me._shuffle = value
        End Set
    End Property
    Public Property phase_type() As String
        Get
            Return Me._phase_type
        End Get
        Set(ByVal value As String)
            Me._phase_type = value
        End Set
    End Property
    Public Property ol_client_id() As Int16?
        Get
            Return Me._ol_client_id
        End Get
        Set(ByVal value As Int16?)
            Me._ol_client_id = value
        End Set
    End Property
    ''' <summary>
    ''' Being a non-nullable Guid, an unset parent_id is the empty Guid. Insert and Update then
    ''' leave the column as it is, and Insert uses this same test to decide whether to rebuild the
    ''' display name.
    ''' </summary>
    Public Property parent_id() As Guid
        Get
            Return Me._parent_id
        End Get
        Set(ByVal value As Guid)
            Me._parent_id = value
        End Set
    End Property
    Public Property pref_phase_id() As Guid
        Get
            Return Me._pref_phase_id
        End Get
        Set(ByVal value As Guid)
            Me._pref_phase_id = value
        End Set
    End Property
    Public Property flag_tasks_loaded() As Int16?
        Get
            Return Me._flag_tasks_loaded
        End Get
        Set(ByVal value As Int16?)
            Me._flag_tasks_loaded = value
        End Set
    End Property
    Public Property budget_fees_hourly() As Double?
        Get
            Return Me._budget_fees_hourly
        End Get
        Set(ByVal value As Double?)
            Me._budget_fees_hourly = value
        End Set
    End Property
    Public Property budget_fees_fixed() As Double?
        Get
            Return Me._budget_fees_fixed
        End Get
        Set(ByVal value As Double?)
            Me._budget_fees_fixed = value
        End Set
    End Property
    Public Property budget_hours() As Double?
        Get
            Return Me._budget_hours
        End Get
        Set(ByVal value As Double?)
            Me._budget_hours = value
        End Set
    End Property
    Public Property clc_actual_fees_total() As Double?
        Get
            Return Me._clc_actual_fees_total
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_fees_total = value
        End Set
    End Property
    Public Property clc_actual_hours() As Double?
        Get
            Return Me._clc_actual_hours
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_hours = value
        End Set
    End Property
    Public Property clc_budget_hours() As Double?
        Get
            Return Me._clc_budget_hours
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_hours = value
        End Set
    End Property
    Public Property clc_variance_hours() As Double?
        Get
            Return Me._clc_variance_hours
        End Get
        Set(ByVal value As Double?)
            Me._clc_variance_hours = value
        End Set
    End Property
    Public Property clc_variance_fees_total() As Double?
        Get
            Return Me._clc_variance_fees_total
        End Get
        Set(ByVal value As Double?)
            Me._clc_variance_fees_total = value
        End Set
    End Property
    Public Property clc_budget_fees_fixed() As Double?
        Get
            Return Me._clc_budget_fees_fixed
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_fees_fixed = value
        End Set
    End Property
    Public Property node_expanded() As Int16?
        Get
            Return Me._node_expanded
        End Get
        Set(ByVal value As Int16?)
            Me._node_expanded = value
        End Set
    End Property
    Public Property node_last_child() As Int16?
        Get
            Return Me._node_last_child
        End Get
        Set(ByVal value As Int16?)
            Me._node_last_child = value
        End Set
    End Property
    Public Property node_has_children() As Int16?
        Get
            Return Me._node_has_children
        End Get
        Set(ByVal value As Int16?)
            Me._node_has_children = value
        End Set
    End Property
    Public Property node_is_parent() As Int16?
        Get
            Return Me._node_is_parent
        End Get
        Set(ByVal value As Int16?)
            Me._node_is_parent = value
        End Set
    End Property
    Public Property clc_actual_percent() As Double?
        Get
            Return Me._clc_actual_percent
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_percent = value
        End Set
    End Property
    Public Property clc_actual_rate() As Double?
        Get
            Return Me._clc_actual_rate
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_rate = value
        End Set
    End Property
    Public Property clc_budget_fees_hourly() As Double?
        Get
            Return Me._clc_budget_fees_hourly
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_fees_hourly = value
        End Set
    End Property
    Public Property clc_budget_percent() As Double?
        Get
            Return Me._clc_budget_percent
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_percent = value
        End Set
    End Property
    Public Property clc_invoiced_fees_fixed() As Double?
        Get
            Return Me._clc_invoiced_fees_fixed
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoiced_fees_fixed = value
        End Set
    End Property
    Public Property clc_invoiced_fees_hourly() As Double?
        Get
            Return Me._clc_invoiced_fees_hourly
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoiced_fees_hourly = value
        End Set
    End Property
    Public Property clc_invoiced_fees_remaining() As Double?
        Get
            Return Me._clc_invoiced_fees_remaining
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoiced_fees_remaining = value
        End Set
    End Property
    Public Property clc_invoiced_percent() As Double?
        Get
            Return Me._clc_invoiced_percent
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoiced_percent = value
        End Set
    End Property
    Public Property clc_budget_rate() As Double?
        Get
            Return Me._clc_budget_rate
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_rate = value
        End Set
    End Property
    Public Property clc_node_symbol() As String
        Get
            Return Me._clc_node_symbol
        End Get
        Set(ByVal value As String)
            Me._clc_node_symbol = value
        End Set
    End Property
    Public Property clc_node_type() As Int16?
        Get
            Return Me._clc_node_type
        End Get
        Set(ByVal value As Int16?)
            Me._clc_node_type = value
        End Set
    End Property
    Public Property clc_budget_fees_total() As Double?
        Get
            Return Me._clc_budget_fees_total
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_fees_total = value
        End Set
    End Property
    Public Property budget_percent() As Double?
        Get
            Return Me._budget_percent
        End Get
        Set(ByVal value As Double?)
            Me._budget_percent = value
        End Set
    End Property
    Public Property budget_rate() As Double?
        Get
            Return Me._budget_rate
        End Get
        Set(ByVal value As Double?)
            Me._budget_rate = value
        End Set
    End Property
    Public Property invoice_bill_percent() As Double?
        Get
            Return Me._invoice_bill_percent
        End Get
        Set(ByVal value As Double?)
            Me._invoice_bill_percent = value
        End Set
    End Property
    Public Property invoice_bill_fees() As Double?
        Get
            Return Me._invoice_bill_fees
        End Get
        Set(ByVal value As Double?)
            Me._invoice_bill_fees = value
        End Set
    End Property
    Public Property clc_invoiced_fees_remaining_t() As Double?
        Get
            Return Me._clc_invoiced_fees_remaining_t
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoiced_fees_remaining_t = value
        End Set
    End Property
    Public Property clc_invoice_bill_fees() As Double?
        Get
            Return Me._clc_invoice_bill_fees
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoice_bill_fees = value
        End Set
    End Property
    Public Property clc_invoice_bill_percent() As Double?
        Get
            Return Me._clc_invoice_bill_percent
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoice_bill_percent = value
        End Set
    End Property
    Public Property node_expanded_for_billing() As Int16?
        Get
            Return Me._node_expanded_for_billing
        End Get
        Set(ByVal value As Int16?)
            Me._node_expanded_for_billing = value
        End Set
    End Property
    Public Property clc_qv_cost() As Double?
        Get
            Return Me._clc_qv_cost
        End Get
        Set(ByVal value As Double?)
            Me._clc_qv_cost = value
        End Set
    End Property
    Public Property clc_qv_remaining() As Double?
        Get
            Return Me._clc_qv_remaining
        End Get
        Set(ByVal value As Double?)
            Me._clc_qv_remaining = value
        End Set
    End Property
    Public Property clc_qv_billed() As Double?
        Get
            Return Me._clc_qv_billed
        End Get
        Set(ByVal value As Double?)
            Me._clc_qv_billed = value
        End Set
    End Property
    Public Property clc_actual_hours_cap() As Double?
        Get
            Return Me._clc_actual_hours_cap
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_hours_cap = value
        End Set
    End Property
    Public Property clc_tasks_actual_hours() As Double?
        Get
            Return Me._clc_tasks_actual_hours
        End Get
        Set(ByVal value As Double?)
            Me._clc_tasks_actual_hours = value
        End Set
    End Property
    Public Property clc_tasks_budget_hours() As Double?
        Get
            Return Me._clc_tasks_budget_hours
        End Get
        Set(ByVal value As Double?)
            Me._clc_tasks_budget_hours = value
        End Set
    End Property
    Public Property clc_tasks_percent() As Double?
        Get
            Return Me._clc_tasks_percent
        End Get
        Set(ByVal value As Double?)
            Me._clc_tasks_percent = value
        End Set
    End Property
    Public Property clc_actual_fees_total_cap() As Double?
        Get
            Return Me._clc_actual_fees_total_cap
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_fees_total_cap = value
        End Set
    End Property
    Public Property clc_budget_percent_fixed() As Double?
        Get
            Return Me._clc_budget_percent_fixed
        End Get
        Set(ByVal value As Double?)
            Me._clc_budget_percent_fixed = value
        End Set
    End Property
    Public Property clc_quickview_bars() As String
        Get
            Return Me._clc_quickview_bars
        End Get
        Set(ByVal value As String)
            Me._clc_quickview_bars = value
        End Set
    End Property
    Public Property clc_expenses() As Double?
        Get
            Return Me._clc_expenses
        End Get
        Set(ByVal value As Double?)
            Me._clc_expenses = value
        End Set
    End Property
    Public Property clc_t_bdgt_hrs_compl_tsks() As Double?
        Get
            Return Me._clc_t_bdgt_hrs_compl_tsks
        End Get
        Set(ByVal value As Double?)
            Me._clc_t_bdgt_hrs_compl_tsks = value
        End Set
    End Property
    Public Property invoiced_amount_matrix() As Double?
        Get
            Return Me._invoiced_amount_matrix
        End Get
        Set(ByVal value As Double?)
            Me._invoiced_amount_matrix = value
        End Set
    End Property
    Public Property invoiced_amount_time() As Double?
        Get
            Return Me._invoiced_amount_time
        End Get
        Set(ByVal value As Double?)
            Me._invoiced_amount_time = value
        End Set
    End Property
    Public Property clc_actual_percent_cap() As Double?
        Get
            Return Me._clc_actual_percent_cap
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_percent_cap = value
        End Set
    End Property
    Public Property qblinkid() As String
        Get
            Return Me._qblinkid
        End Get
        Set(ByVal value As String)
            Me._qblinkid = value
        End Set
    End Property
    Public Property clc_display_phasename() As String
        Get
            Return Me._clc_display_phasename
        End Get
        Set(ByVal value As String)
            Me._clc_display_phasename = value
        End Set
    End Property
    Public Property clc_actual_fees_cap_hrly() As Double?
        Get
            Return Me._clc_actual_fees_cap_hrly
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_fees_cap_hrly = value
        End Set
    End Property
    Public Property clc_actual_hours_cap_hrly() As Double?
        Get
            Return Me._clc_actual_hours_cap_hrly
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_hours_cap_hrly = value
        End Set
    End Property
    Public Property clc_actual_percent_cap_hrly() As Double?
        Get
            Return Me._clc_actual_percent_cap_hrly
        End Get
        Set(ByVal value As Double?)
            Me._clc_actual_percent_cap_hrly = value
        End Set
    End Property
    Public Property parent_id_copy() As Int16?
        Get
            Return Me._parent_id_copy
        End Get
        Set(ByVal value As Int16?)
            Me._parent_id_copy = value
        End Set
    End Property
    Public Property clc_expenses_reimb() As Double?
        Get
            Return Me._clc_expenses_reimb
        End Get
        Set(ByVal value As Double?)
            Me._clc_expenses_reimb = value
        End Set
    End Property
    Public Property clc_invoiced_fees_add() As Double?
        Get
            Return Me._clc_invoiced_fees_add
        End Get
        Set(ByVal value As Double?)
            Me._clc_invoiced_fees_add = value
        End Set
    End Property
    Public Property modify_date() As Double?
        Get
            Return Me._modify_date
        End Get
        Set(ByVal value As Double?)
            Me._modify_date = value
        End Set
    End Property
    Public Property invoice_sort_order() As Int16?
        Get
            Return Me._invoice_sort_order
        End Get
        Set(ByVal value As Int16?)
            Me._invoice_sort_order = value
        End Set
    End Property
    Public Property node_level() As Int16?
        Get
            Return Me._node_level
        End Get
        Set(ByVal value As Int16?)
            Me._node_level = value
        End Set
    End Property
    Public Property start_date() As DateTime?
        Get
            Return Me._start_date
        End Get
        Set(ByVal value As DateTime?)
            Me._start_date = value
        End Set
    End Property
    Public Property end_date() As DateTime?
        Get
            Return Me._end_date
        End Get
        Set(ByVal value As DateTime?)
            Me._end_date = value
        End Set
    End Property
    ''' <summary>
    ''' Adapter, dataset and command builder are rebuilt on every Insert and Update call, so nothing
    ''' carries over between calls on the same instance.
    ''' </summary>
    Private _ds_project_phase As DataSet
    Private _da_project_phase As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' All properties start unset, so a new instance passed to Update changes only modify_date, and
    ''' the start and end dates only when bUpdateDate is True.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Inserts one row built from the set properties and returns True, unless an exception is
    ''' raised. A WHERE 1=2 select loads the columns without rows. SqlCommandBuilder derives the
    ''' INSERT from that select, and Update sends the new row. Columns left unset are omitted from
    ''' the row values. invoice_sort_order and node_level are not copied here, because
    ''' fp_UpdateSortOrder assigns them. Passing pIsLastPhase False skips that renumbering, leaving
    ''' it to a later call.
    ''' </summary>
    Public Function Insert_project_phase(Optional pIsLastPhase As Boolean = True) As Boolean
        ' This function will insert a new row into the project_phase table
        _da_project_phase = New SqlDataAdapter("SELECT * FROM project_phase WHERE 1=2;", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _ds_project_phase = New DataSet
        _da_project_phase.Fill(_ds_project_phase)
        ' The builder must be attached before Update, because the adapter has only a SELECT and
        ' gets its INSERT command from the builder.
        _cmdBuilder = New SqlCommandBuilder(_da_project_phase)
        Dim _myRow As DataRow
        _myRow = _ds_project_phase.Tables(0).NewRow()
        _myRow.BeginEdit()
        ' The key is copied only when set. Otherwise the row relies on whatever value the database
        ' supplies.
        If Me.project_phase_id <> System.Guid.Empty Then _myRow("project_phase_id") = Me.project_phase_id
        If Me.flag_active IsNot Nothing Then _myRow("flag_active") = Me.flag_active
        If Me.hourly_fee IsNot Nothing Then _myRow("hourly_fee") = Me.hourly_fee
        If Me.flag_hourly_cap IsNot Nothing Then _myRow("flag_hourly_cap") = Me.flag_hourly_cap
        If Me.flag_hourly_fee IsNot Nothing Then _myRow("flag_hourly_fee") = Me.flag_hourly_fee
        If Me.phase_name IsNot Nothing Then _myRow("phase_name") = Me.phase_name
        If Me.project_id <> System.Guid.Empty Then _myRow("project_id") = Me.project_id
        If Me.flag_show_on_invoice IsNot Nothing Then _myRow("flag_show_on_invoice") = Me.flag_show_on_invoice
        If Me.sort_order IsNot Nothing Then _myRow("sort_order") = Me.sort_order
        If Me.shuffle IsNot Nothing Then _myRow("shuffle") = Me.shuffle
        If Me.phase_type IsNot Nothing Then _myRow("phase_type") = Me.phase_type
        If Me.ol_client_id IsNot Nothing Then _myRow("ol_client_id") = Me.ol_client_id
        If Me.parent_id <> System.Guid.Empty Then _myRow("parent_id") = Me.parent_id
        If Me.pref_phase_id <> System.Guid.Empty Then _myRow("pref_phase_id") = Me.pref_phase_id
        If Me.flag_tasks_loaded IsNot Nothing Then _myRow("flag_tasks_loaded") = Me.flag_tasks_loaded
        If Me.budget_fees_hourly IsNot Nothing Then _myRow("budget_fees_hourly") = Me.budget_fees_hourly
        If Me.budget_fees_fixed IsNot Nothing Then _myRow("budget_fees_fixed") = Me.budget_fees_fixed
        If Me.budget_hours IsNot Nothing Then _myRow("budget_hours") = Me.budget_hours
        If Me.clc_actual_fees_total IsNot Nothing Then _myRow("clc_actual_fees_total") = Me.clc_actual_fees_total
        If Me.clc_actual_hours IsNot Nothing Then _myRow("clc_actual_hours") = Me.clc_actual_hours
        If Me.clc_budget_hours IsNot Nothing Then _myRow("clc_budget_hours") = Me.clc_budget_hours
        If Me.clc_variance_hours IsNot Nothing Then _myRow("clc_variance_hours") = Me.clc_variance_hours
        If Me.clc_variance_fees_total IsNot Nothing Then _myRow("clc_variance_fees_total") = Me.clc_variance_fees_total
        If Me.clc_budget_fees_fixed IsNot Nothing Then _myRow("clc_budget_fees_fixed") = Me.clc_budget_fees_fixed
        If Me.node_expanded IsNot Nothing Then _myRow("node_expanded") = Me.node_expanded
        If Me.node_last_child IsNot Nothing Then _myRow("node_last_child") = Me.node_last_child
        If Me.node_has_children IsNot Nothing Then _myRow("node_has_children") = Me.node_has_children
        If Me.node_is_parent IsNot Nothing Then _myRow("node_is_parent") = Me.node_is_parent
        If Me.clc_actual_percent IsNot Nothing Then _myRow("clc_actual_percent") = Me.clc_actual_percent
        If Me.clc_actual_rate IsNot Nothing Then _myRow("clc_actual_rate") = Me.clc_actual_rate
        If Me.clc_budget_fees_hourly IsNot Nothing Then _myRow("clc_budget_fees_hourly") = Me.clc_budget_fees_hourly
        If Me.clc_budget_percent IsNot Nothing Then _myRow("clc_budget_percent") = Me.clc_budget_percent
        If Me.clc_invoiced_fees_fixed IsNot Nothing Then _myRow("clc_invoiced_fees_fixed") = Me.clc_invoiced_fees_fixed
        If Me.clc_invoiced_fees_hourly IsNot Nothing Then _myRow("clc_invoiced_fees_hourly") = Me.clc_invoiced_fees_hourly
        If Me.clc_invoiced_fees_remaining IsNot Nothing Then _myRow("clc_invoiced_fees_remaining") = Me.clc_invoiced_fees_remaining
        If Me.clc_invoiced_percent IsNot Nothing Then _myRow("clc_invoiced_percent") = Me.clc_invoiced_percent
        If Me.clc_budget_rate IsNot Nothing Then _myRow("clc_budget_rate") = Me.clc_budget_rate
        If Me.clc_node_symbol IsNot Nothing Then _myRow("clc_node_symbol") = Me.clc_node_symbol
        If Me.clc_node_type IsNot Nothing Then _myRow("clc_node_type") = Me.clc_node_type
        If Me.clc_budget_fees_total IsNot Nothing Then _myRow("clc_budget_fees_total") = Me.clc_budget_fees_total
        If Me.budget_percent IsNot Nothing Then _myRow("budget_percent") = Me.budget_percent
        If Me.budget_rate IsNot Nothing Then _myRow("budget_rate") = Me.budget_rate
        If Me.invoice_bill_percent IsNot Nothing Then _myRow("invoice_bill_percent") = Me.invoice_bill_percent
        If Me.invoice_bill_fees IsNot Nothing Then _myRow("invoice_bill_fees") = Me.invoice_bill_fees
        If Me.clc_invoiced_fees_remaining_t IsNot Nothing Then _myRow("clc_invoiced_fees_remaining_t") = Me.clc_invoiced_fees_remaining_t
        If Me.clc_invoice_bill_fees IsNot Nothing Then _myRow("clc_invoice_bill_fees") = Me.clc_invoice_bill_fees
        If Me.clc_invoice_bill_percent IsNot Nothing Then _myRow("clc_invoice_bill_percent") = Me.clc_invoice_bill_percent
        If Me.node_expanded_for_billing IsNot Nothing Then _myRow("node_expanded_for_billing") = Me.node_expanded_for_billing
        If Me.clc_qv_cost IsNot Nothing Then _myRow("clc_qv_cost") = Me.clc_qv_cost
        If Me.clc_qv_remaining IsNot Nothing Then _myRow("clc_qv_remaining") = Me.clc_qv_remaining
        If Me.clc_qv_billed IsNot Nothing Then _myRow("clc_qv_billed") = Me.clc_qv_billed
        If Me.clc_actual_hours_cap IsNot Nothing Then _myRow("clc_actual_hours_cap") = Me.clc_actual_hours_cap
        If Me.clc_tasks_actual_hours IsNot Nothing Then _myRow("clc_tasks_actual_hours") = Me.clc_tasks_actual_hours
        If Me.clc_tasks_budget_hours IsNot Nothing Then _myRow("clc_tasks_budget_hours") = Me.clc_tasks_budget_hours
        If Me.clc_tasks_percent IsNot Nothing Then _myRow("clc_tasks_percent") = Me.clc_tasks_percent
        If Me.clc_actual_fees_total_cap IsNot Nothing Then _myRow("clc_actual_fees_total_cap") = Me.clc_actual_fees_total_cap
        If Me.clc_budget_percent_fixed IsNot Nothing Then _myRow("clc_budget_percent_fixed") = Me.clc_budget_percent_fixed
        If Me.clc_quickview_bars IsNot Nothing Then _myRow("clc_quickview_bars") = Me.clc_quickview_bars
        If Me.clc_expenses IsNot Nothing Then _myRow("clc_expenses") = Me.clc_expenses
        If Me.clc_t_bdgt_hrs_compl_tsks IsNot Nothing Then _myRow("clc_t_bdgt_hrs_compl_tsks") = Me.clc_t_bdgt_hrs_compl_tsks
        If Me.invoiced_amount_matrix IsNot Nothing Then _myRow("invoiced_amount_matrix") = Me.invoiced_amount_matrix
        If Me.invoiced_amount_time IsNot Nothing Then _myRow("invoiced_amount_time") = Me.invoiced_amount_time
        If Me.clc_actual_percent_cap IsNot Nothing Then _myRow("clc_actual_percent_cap") = Me.clc_actual_percent_cap
        If Me.qblinkid IsNot Nothing Then _myRow("qblinkid") = Me.qblinkid
        If Me.clc_display_phasename IsNot Nothing Then _myRow("clc_display_phasename") = Me.clc_display_phasename
        If Me.clc_actual_fees_cap_hrly IsNot Nothing Then _myRow("clc_actual_fees_cap_hrly") = Me.clc_actual_fees_cap_hrly
        If Me.clc_actual_hours_cap_hrly IsNot Nothing Then _myRow("clc_actual_hours_cap_hrly") = Me.clc_actual_hours_cap_hrly
        If Me.clc_actual_percent_cap_hrly IsNot Nothing Then _myRow("clc_actual_percent_cap_hrly") = Me.clc_actual_percent_cap_hrly
        If Me.parent_id_copy IsNot Nothing Then _myRow("parent_id_copy") = Me.parent_id_copy
        If Me.clc_expenses_reimb IsNot Nothing Then _myRow("clc_expenses_reimb") = Me.clc_expenses_reimb
        If Me.clc_invoiced_fees_add IsNot Nothing Then _myRow("clc_invoiced_fees_add") = Me.clc_invoiced_fees_add
        ' Stamped on every insert, regardless of the modify_date property.
        _myRow("modify_date") = DateTime.Now
        If Me.start_date IsNot Nothing Then _myRow("start_date") = Me.start_date
        If Me.end_date IsNot Nothing Then _myRow("end_date") = Me.end_date
        _myRow.EndEdit()
        _ds_project_phase.Tables(0).Rows.Add(_myRow)
        _da_project_phase.Update(_ds_project_phase)
        ' Runs after the row is saved, because gf_UpdatePhaseNames reads the new row and its
        ' parent through SQL. pGoUp True limits the rebuild to this one phase. A root insert skips
        ' this, and its display name is whatever clc_display_phasename was set to.
        If Me.parent_id <> System.Guid.Empty Then
            gf_UpdatePhaseNames("", "", Me.project_phase_id.ToString, True)
        End If
        ' Renumbers every phase of the project, including the one just added, through
        ' fp_UpdateSortOrder.
        If pIsLastPhase Then fp_UpdateSortOrder(Me.project_id.ToString)

        Return True
    End Function

    ''' <summary>
    ''' Loads the single row for p_id and returns False when it does not exist. Otherwise it
    ''' overwrites only the columns whose property is set, stamps modify_date, and saves through a
    ''' builder-generated UPDATE. Setting either budget property makes it recompute
    ''' clc_invoiced_fees_remaining. With bUpdateDate True, an unset start or end date clears that
    ''' column. Otherwise an unset date leaves the column unchanged.
    ''' </summary>
    Public Function Update_project_phase(ByVal p_id As System.Guid, Optional bUpdateDate As Boolean = False) As Boolean
        _da_project_phase = New SqlDataAdapter("SELECT * FROM project_phase WHERE project_phase_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection))
        _ds_project_phase = New DataSet
        _da_project_phase.Fill(_ds_project_phase)
        ' SqlCommandBuilder generates the UPDATE from this single-table select, which needs the
        ' table's key column in the result.
        _cmdBuilder = New SqlCommandBuilder(_da_project_phase)

        If _ds_project_phase.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim _myRow As DataRow
        Dim bBudgetChanged As Boolean

        _myRow = _ds_project_phase.Tables(0).Rows(0)
        _myRow.BeginEdit()
        ' The row is found by p_id. A set project_phase_id property then overwrites the key column
        ' of that row.
        If Me.project_phase_id <> System.Guid.Empty Then _myRow("project_phase_id") = Me.project_phase_id
        If Me.flag_active IsNot Nothing Then _myRow("flag_active") = Me.flag_active
        If Me.hourly_fee IsNot Nothing Then _myRow("hourly_fee") = Me.hourly_fee
        If Me.flag_hourly_cap IsNot Nothing Then _myRow("flag_hourly_cap") = Me.flag_hourly_cap
        If Me.flag_hourly_fee IsNot Nothing Then _myRow("flag_hourly_fee") = Me.flag_hourly_fee
        If Me.phase_name IsNot Nothing Then
            _myRow("phase_name") = Me.phase_name
        End If
        If Me.project_id <> System.Guid.Empty Then _myRow("project_id") = Me.project_id
        If Me.flag_show_on_invoice IsNot Nothing Then _myRow("flag_show_on_invoice") = Me.flag_show_on_invoice
        If Me.sort_order IsNot Nothing Then _myRow("sort_order") = Me.sort_order
        If Me.shuffle IsNot Nothing Then _myRow("shuffle") = Me.shuffle
        If Me.phase_type IsNot Nothing Then _myRow("phase_type") = Me.phase_type
        If Me.ol_client_id IsNot Nothing Then _myRow("ol_client_id") = Me.ol_client_id
        If Me.parent_id <> System.Guid.Empty Then _myRow("parent_id") = Me.parent_id
        If Me.pref_phase_id <> System.Guid.Empty Then _myRow("pref_phase_id") = Me.pref_phase_id
        If Me.flag_tasks_loaded IsNot Nothing Then _myRow("flag_tasks_loaded") = Me.flag_tasks_loaded
        ' Setting either budget property, even to 0, marks the budget as changed and triggers the
        ' remaining-fees recalculation below.
        If Me.budget_fees_hourly IsNot Nothing Then
            _myRow("budget_fees_hourly") = Me.budget_fees_hourly
            bBudgetChanged = True
        End If
        If Me.budget_fees_fixed IsNot Nothing Then
            _myRow("budget_fees_fixed") = Me.budget_fees_fixed
            bBudgetChanged = True
        End If
        If Me.budget_hours IsNot Nothing Then _myRow("budget_hours") = Me.budget_hours
        If Me.clc_actual_fees_total IsNot Nothing Then _myRow("clc_actual_fees_total") = Me.clc_actual_fees_total
        If Me.clc_actual_hours IsNot Nothing Then _myRow("clc_actual_hours") = Me.clc_actual_hours
        If Me.clc_budget_hours IsNot Nothing Then _myRow("clc_budget_hours") = Me.clc_budget_hours
        If Me.clc_variance_hours IsNot Nothing Then _myRow("clc_variance_hours") = Me.clc_variance_hours
        If Me.clc_variance_fees_total IsNot Nothing Then _myRow("clc_variance_fees_total") = Me.clc_variance_fees_total
        If Me.clc_budget_fees_fixed IsNot Nothing Then _myRow("clc_budget_fees_fixed") = Me.clc_budget_fees_fixed
        If Me.node_expanded IsNot Nothing Then _myRow("node_expanded") = Me.node_expanded
        If Me.node_last_child IsNot Nothing Then _myRow("node_last_child") = Me.node_last_child
        If Me.node_has_children IsNot Nothing Then _myRow("node_has_children") = Me.node_has_children
        If Me.node_is_parent IsNot Nothing Then _myRow("node_is_parent") = Me.node_is_parent
        If Me.clc_actual_percent IsNot Nothing Then _myRow("clc_actual_percent") = Me.clc_actual_percent
        If Me.clc_actual_rate IsNot Nothing Then _myRow("clc_actual_rate") = Me.clc_actual_rate
        If Me.clc_budget_fees_hourly IsNot Nothing Then _myRow("clc_budget_fees_hourly") = Me.clc_budget_fees_hourly
        If Me.clc_budget_percent IsNot Nothing Then _myRow("clc_budget_percent") = Me.clc_budget_percent
        If Me.clc_invoiced_fees_fixed IsNot Nothing Then _myRow("clc_invoiced_fees_fixed") = Me.clc_invoiced_fees_fixed
        If Me.clc_invoiced_fees_hourly IsNot Nothing Then _myRow("clc_invoiced_fees_hourly") = Me.clc_invoiced_fees_hourly
        If Me.clc_invoiced_percent IsNot Nothing Then _myRow("clc_invoiced_percent") = Me.clc_invoiced_percent
        If Me.clc_budget_rate IsNot Nothing Then _myRow("clc_budget_rate") = Me.clc_budget_rate
        If Me.clc_node_symbol IsNot Nothing Then _myRow("clc_node_symbol") = Me.clc_node_symbol
        If Me.clc_node_type IsNot Nothing Then _myRow("clc_node_type") = Me.clc_node_type
        If Me.clc_budget_fees_total IsNot Nothing Then _myRow("clc_budget_fees_total") = Me.clc_budget_fees_total
        If Me.budget_percent IsNot Nothing Then _myRow("budget_percent") = Me.budget_percent
        If Me.budget_rate IsNot Nothing Then _myRow("budget_rate") = Me.budget_rate
        If Me.invoice_bill_percent IsNot Nothing Then _myRow("invoice_bill_percent") = Me.invoice_bill_percent
        If Me.invoice_bill_fees IsNot Nothing Then _myRow("invoice_bill_fees") = Me.invoice_bill_fees
        If Me.clc_invoiced_fees_remaining_t IsNot Nothing Then _myRow("clc_invoiced_fees_remaining_t") = Me.clc_invoiced_fees_remaining_t
        If Me.clc_invoice_bill_fees IsNot Nothing Then _myRow("clc_invoice_bill_fees") = Me.clc_invoice_bill_fees
        If Me.clc_invoice_bill_percent IsNot Nothing Then _myRow("clc_invoice_bill_percent") = Me.clc_invoice_bill_percent
        If Me.node_expanded_for_billing IsNot Nothing Then _myRow("node_expanded_for_billing") = Me.node_expanded_for_billing
        If Me.clc_qv_cost IsNot Nothing Then _myRow("clc_qv_cost") = Me.clc_qv_cost
        If Me.clc_qv_remaining IsNot Nothing Then _myRow("clc_qv_remaining") = Me.clc_qv_remaining
        If Me.clc_qv_billed IsNot Nothing Then _myRow("clc_qv_billed") = Me.clc_qv_billed
        If Me.clc_actual_hours_cap IsNot Nothing Then _myRow("clc_actual_hours_cap") = Me.clc_actual_hours_cap
        If Me.clc_tasks_actual_hours IsNot Nothing Then _myRow("clc_tasks_actual_hours") = Me.clc_tasks_actual_hours
        If Me.clc_tasks_budget_hours IsNot Nothing Then _myRow("clc_tasks_budget_hours") = Me.clc_tasks_budget_hours
        If Me.clc_tasks_percent IsNot Nothing Then _myRow("clc_tasks_percent") = Me.clc_tasks_percent
        If Me.clc_actual_fees_total_cap IsNot Nothing Then _myRow("clc_actual_fees_total_cap") = Me.clc_actual_fees_total_cap
        If Me.clc_budget_percent_fixed IsNot Nothing Then _myRow("clc_budget_percent_fixed") = Me.clc_budget_percent_fixed
        If Me.clc_quickview_bars IsNot Nothing Then _myRow("clc_quickview_bars") = Me.clc_quickview_bars
        If Me.clc_expenses IsNot Nothing Then _myRow("clc_expenses") = Me.clc_expenses
        If Me.clc_t_bdgt_hrs_compl_tsks IsNot Nothing Then _myRow("clc_t_bdgt_hrs_compl_tsks") = Me.clc_t_bdgt_hrs_compl_tsks
        If Me.invoiced_amount_matrix IsNot Nothing Then _myRow("invoiced_amount_matrix") = Me.invoiced_amount_matrix
        If Me.invoiced_amount_time IsNot Nothing Then _myRow("invoiced_amount_time") = Me.invoiced_amount_time
        If Me.clc_actual_percent_cap IsNot Nothing Then _myRow("clc_actual_percent_cap") = Me.clc_actual_percent_cap
        If Me.clc_display_phasename IsNot Nothing Then _myRow("clc_display_phasename") = Me.clc_display_phasename
        If Me.clc_actual_fees_cap_hrly IsNot Nothing Then _myRow("clc_actual_fees_cap_hrly") = Me.clc_actual_fees_cap_hrly
        If Me.clc_actual_hours_cap_hrly IsNot Nothing Then _myRow("clc_actual_hours_cap_hrly") = Me.clc_actual_hours_cap_hrly
        If Me.clc_actual_percent_cap_hrly IsNot Nothing Then _myRow("clc_actual_percent_cap_hrly") = Me.clc_actual_percent_cap_hrly
        If Me.parent_id_copy IsNot Nothing Then _myRow("parent_id_copy") = Me.parent_id_copy
        If Me.clc_expenses_reimb IsNot Nothing Then _myRow("clc_expenses_reimb") = Me.clc_expenses_reimb
        If Me.clc_invoiced_fees_add IsNot Nothing Then _myRow("clc_invoiced_fees_add") = Me.clc_invoiced_fees_add
        _myRow("modify_date") = DateTime.Now
        ' Unlike Insert, Update copies invoice_sort_order and node_level when they are set, so a
        ' caller can override the numbering from fp_UpdateSortOrder.
        If Me.invoice_sort_order IsNot Nothing Then _myRow("invoice_sort_order") = Me.invoice_sort_order
        If Me.node_level IsNot Nothing Then _myRow("node_level") = Me.node_level
        ' There are three cases for each date. A value is written. No value with bUpdateDate True
        ' writes NULL. No value with bUpdateDate False leaves the stored date.
        If start_date IsNot Nothing Then
            _myRow("start_date") = start_date
        ElseIf bUpdateDate Then
            _myRow("start_date") = DBNull.Value
        End If
        If end_date IsNot Nothing Then
            _myRow("end_date") = end_date

        ElseIf bUpdateDate Then
            _myRow("end_date") = DBNull.Value
        End If

        ' Remaining fees are the budget of the phase's billing type minus the sum of its invoice
        ' line item amounts. For example, a fixed budget of 10000 with 3500 invoiced leaves 6500.
        ' The type is taken from the flag_hourly_fee property, not from the stored row. An unset
        ' flag makes Nothing = 1 not True, so the fixed branch runs.
        If bBudgetChanged Then
            'update remaining watch carefully
            Dim sSql As String
            Dim dInvoicedAmount As String

            sSql = "SELECT SUM(ISNULL(amount, 0)) As amount FROM [invoice_lineitems] WHERE project_phase_id = '" & Me.project_phase_id.ToString & "'"
            dInvoicedAmount = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session.Item("cnGlobal"))
            ' When there are no line items, the SUM is NULL and not numeric, so the invoiced
            ' amount counts as 0.
            If Not IsNumeric(dInvoicedAmount) Then
                dInvoicedAmount = 0
            End If
            ' An unset budget property is set to 0 on this object so that the subtraction below
            ' has a number. Both budget columns were already copied into the row earlier, so those
            ' 0 values do not reach the row.
            If Not IsNumeric(Me.budget_fees_hourly) Then Me.budget_fees_hourly = 0
            If Not IsNumeric(Me.budget_fees_fixed) Then Me.budget_fees_fixed = 0

            If Me.flag_hourly_fee = 1 Then
                _myRow("clc_invoiced_fees_remaining") = Me.budget_fees_hourly - CDbl(dInvoicedAmount)
            Else
                _myRow("clc_invoiced_fees_remaining") = Me.budget_fees_fixed - CDbl(dInvoicedAmount)
            End If
        Else
            ' A caller-supplied remaining value is copied only when neither budget was set. When a
            ' budget was set, the computed value above wins.
            If Me.clc_invoiced_fees_remaining IsNot Nothing Then _myRow("clc_invoiced_fees_remaining") = Me.clc_invoiced_fees_remaining
        End If

        _myRow.EndEdit()
        _da_project_phase.Update(_ds_project_phase)
        Return True
    End Function

    ''' <summary>
    ''' Deletes only the phase row itself, returns 0 when the id is not found, and otherwise returns
    ''' the ExecuteSql result converted to Integer. Tasks, job codes and child phases are left in
    ''' place. delete_PhasesTasksCodes handles those. With pUpdateSort True, the project's remaining
    ''' phases are renumbered afterwards.
    ''' </summary>
    Public Function Delete_project_phase(ByVal p_id As System.Guid, Optional pUpdateSort As Boolean = True) As Integer
        Dim sSql As String
        Dim sRes As String
        Dim sqlClass As New SQLNative()

        ' The project id is read before the delete because the row, and with it the id needed for
        ' renumbering, is gone afterwards.
        sSql = "SELECT project_id from project_phase WHERE project_phase_id = '" & p_id.ToString & "'"
        Dim sPId As String = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session.Item("cnGlobal"))
        If sPId = "" Then Return 0

        sSql = "DELETE FROM project_phase WHERE project_phase_id = '" & p_id.ToString & "';"
        sRes = sqlClass.ExecuteSql(sSql, False)

        ' delete_PhasesTasksCodes passes False here, so a multi-row delete skips renumbering for
        ' each row.
        If pUpdateSort Then
            fp_UpdateSortOrder(sPId)
        End If

        Return CInt(sRes)
    End Function
End Class

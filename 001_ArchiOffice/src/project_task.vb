' Maps one project_task row to properties and reads or writes the project_task table in SQL
' Server, through a SqlDataAdapter with a SqlCommandBuilder or through ad-hoc SQL. The instance
' methods insert or update a single row from the properties, and a property left at its default is
' treated as unset and skipped. The shared helpers work on a whole phase or project: they build
' list rows for an ajax tree, roll child budgets up into parents in an in-memory DataTable and
' then save each parent through Update_project_task, and renumber invoice_sort_order and
' node_level depth-first. Most data access uses the SqlConnection stored in the session under
' "cnGlobal"; the rest goes through SQLNative. Insert_project_task renumbers the project after
' saving, and UpdateTaskStatus carries a status up through every ancestor.
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Web

Public Class project_task
    'create, popuate, update, expunge project_task records
    Private _budget_hours As Double?
    Private _budget_amount As Double?
    Private _percent_complete_estimated As Double?
    ''' <summary>
    ''' Adapter, dataset and builder are rebuilt on every Insert or Update call; the builder derives
    ''' the INSERT or UPDATE command from the adapter's SELECT * so the edited row can be written
    ''' back.
    ''' </summary>
    Private _ds_project_task As DataSet
    Private _da_project_task As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Guid properties default to Guid.Empty, and the "&lt;&gt; Nothing" tests in Insert and Update
    ''' compare against that value, so an empty Guid is never written.
    ''' </summary>
    Public Property project_task_id As System.Guid
    Public Property task_comment As String
    Public Property completed_by_id As System.Guid
    Public Property pref_task_id As System.Guid
    Public Property phase_id As System.Guid
    Public Property project_id As System.Guid
    ''' <summary>
    ''' Short and Double properties treat 0 as unset in Insert_project_task, so a plain zero cannot
    ''' be stored through them.
    ''' </summary>
    Public Property sort_order As Short
    Public Property shuffle As Short
    Public Property status As String
    Public Property task As String
    Public Property ol_client_id As Short
    Public Property parent_id As System.Guid
    Public Property project_task_type_id As System.Guid

    Public Property budget_hours As Double
        Get
            Return _budget_hours.Value
        End Get
        Set(value As Double)
            _budget_hours = value
        End Set
    End Property

    Public Property budget_amount As Double
        Get
            Return _budget_amount.Value
        End Get
        Set(value As Double)
            _budget_amount = value
        End Set
    End Property

    Public Property clc_actual_amount As Double
    Public Property clc_actual_hours As Double
    ''' <summary>
    ''' DateTime properties default to DateTime.MinValue, which the "&lt;&gt; Nothing" tests treat
    ''' as unset.
    ''' </summary>
    Public Property clc_actual_start_date As DateTime
    Public Property clc_actual_complete_date As DateTime
    Public Property budget_start_date As DateTime
    Public Property budget_complete_date As DateTime
    Public Property dependency_task_id As System.Guid
    Public Property dependency_type_id As System.Guid
    Public Property dependency_offset_hrs As Double
    Public Property clc_variance_start_date As Double
    Public Property clc_variance_complete_date As Double
    Public Property clc_variance_amount As Double
    Public Property clc_variance_hours As Double
    Public Property clc_percent_complete_actual As Double
    Public Property create_date As DateTime
    Public Property created_by_id As System.Guid
    Public Property modify_date As DateTime
    Public Property modified_by_id As System.Guid
    Public Property node_expanded As Short
    Public Property node_has_children As Short
    Public Property node_is_parent As Short
    Public Property node_last_child As Short
    Public Property clc_node_symbol As String
    Public Property clc_node_type As Short

    Public Property percent_complete_estimated As Double
        Get
            Return _percent_complete_estimated.Value
        End Get
        Set(value As Double)
            _percent_complete_estimated = value
        End Set
    End Property

    ''' <summary>
    ''' Returns rows with the columns text, value and haschild in one of three shapes. Top-level
    ''' tasks of a type are returned when gettask is set and a type id is given. Children of a
    ''' parent task are returned when isparent is also set. Every other call returns task types. A
    ''' task row's value is its id, with "_1" appended when node_has_children is 1, so the client
    ''' can see from the value alone that the node expands.
    ''' </summary>
    Shared Function gf_getProjectTaskForAjaxList(ByVal project_phase_id As Guid, Optional gettask As Boolean = False, Optional task_type_id As Guid? = Nothing, Optional isparent As Boolean = False) As DataTable
        Using connection = New SqlConnection(New SQLNative().ConnectionString)
            If (connection.State <> ConnectionState.Open) Then
                connection.Open()
            End If

            Dim command = connection.CreateCommand()

            ' Both gettask and a non-null task_type_id are needed for task rows; with either one
            ' missing the task-type list is returned.
            If gettask AndAlso task_type_id IsNot Nothing Then
                If isparent Then
                    ' Here task_type_id carries a parent task id matched against parent_id, and no
                    ' status filter is applied, so completed children are listed too.
                    command.CommandText = " select task as text,convert(varchar(50),project_task_id ) + case when node_has_children =1 then '_1'else''end as value , isnull(node_has_children,0) haschild  from project_task where  parent_id=@project_task_type_id and phase_id=@phase_id  order by sort_order, task "
                    command.CommandType = CommandType.Text
                    command.Transaction = Nothing

                    With command
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = project_phase_id
                        .Parameters.Add(New SqlParameter("@project_task_type_id", SqlDbType.UniqueIdentifier)).Value = task_type_id
                    End With
                Else
                    ' Only root tasks (parent_id null) of the type are listed. Statuses are
                    ' compared after UPPER, so "Completed" or "completed" are both excluded.
                    command.CommandText = " select task as text,convert(varchar(50),project_task_id ) + case when node_has_children =1 then '_1'else''end as value , isnull(node_has_children,0) haschild  from project_task where  project_task_type_id=@project_task_type_id and phase_id=@phase_id  and parent_id is null and upper(status) not in('COMPLETED' ,'NOT APPLICABLE')  order by  sort_order, task "
                    command.CommandType = CommandType.Text
                    command.Transaction = Nothing

                    With command
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = project_phase_id
                        .Parameters.Add(New SqlParameter("@project_task_type_id", SqlDbType.UniqueIdentifier)).Value = task_type_id
                    End With
                End If
            Else
                ' Lists the phase's task types that have at least one open task with ol_client_id
                ' = 1. The left-joined subquery groups by type, so it adds at most one row per
                ' type. Because the IN filter already requires an open task, every returned type
                ' gets haschild 1.
                command.CommandText = "SELECT " &
        "		PTT.description as text, PTT.project_task_type_id as  value, pt.childcount as haschild" &
        "	FROM " &
        "	project_task_type PTT " &
        "	left join (select 1 as childcount,project_task_type_id from project_task pt  where  pt.phase_id=@project_phase_id and upper(pt.status) not in('COMPLETED','NOT APPLICABLE')  group by project_task_type_id   )as pt on pt.project_task_type_id=ptt.project_task_type_id " &
        " WHERE" &
        "	PTT.project_phase_id = @project_phase_id AND " &
        " PTT.project_task_type_id IN ( " &
        " SELECT PT.project_task_type_id FROM project_task PT WHERE " &
        " PT.ol_client_id = 1 AND PT.phase_id = @project_phase_id " &
        "	 AND UPPER( PT.status) not in('COMPLETED','NOT APPLICABLE')) order by PTT.description "

                command.CommandType = CommandType.Text
                command.Transaction = Nothing

                With command
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@project_phase_id", SqlDbType.UniqueIdentifier)).Value = project_phase_id
                End With
            End If

            Dim dtList = New DataTable("projectTaskForAjaxList")
            ' Fill runs on the connection opened above; the Using block closes it once the table
            ' is returned.
            Dim DataAdapter = New SqlDataAdapter(command)
            DataAdapter.Fill(dtList)
            Return dtList
        End Using
    End Function

    ''' <summary>
    ''' Cycles a status: Pending gives Completed, Completed gives Not Applicable, and any other
    ''' value, including Nothing or Not Applicable, gives Pending.
    ''' </summary>
    Public Shared Function gf_GetNextTaskStatus(ByVal pOldStatus As String) As String
        Dim sResult As String

        Select Case pOldStatus
            Case "Completed"
                sResult = "Not Applicable"
            Case "Pending"
                sResult = "Completed"
            Case Else
                sResult = "Pending"
        End Select

        Return sResult
    End Function

    ''' <summary>
    ''' id is a phase id; non-GUID input does nothing. Rollups are done in memory, then each parent
    ''' row is written on its own, so an error part way leaves earlier parents updated; exceptions
    ''' are passed on to the caller.
    ''' </summary>
    Public Shared Sub fp_RecalcTasks(ByVal id As String)
        ' Any exception is rethrown unchanged to the caller.
        Try
            'Get a temp table for the recursive update of the project budget
            Dim sSQL As String
            Dim dtTasks As New DataTable
            Dim phaseGuid As Guid

            If Not Guid.TryParse(id, phaseGuid) Then Exit Sub
            ' The phase id is embedded only after TryParse, so the literal is always a formatted
            ' Guid.
            sSQL = "SELECT * from project_task where project_task.phase_id='" & phaseGuid.ToString & "'"
            ' Every task of the phase is loaded into one DataTable, which is the working copy that
            ' the rollup edits before parents are saved.
            dtTasks = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

            ' Each leaf that has a parent starts a walk up to the root. Example: leaves A=2h and
            ' B=3h under P, and P and leaf C=1h under G. The walk from A sets P=5 and G=6, and the
            ' walks from B and C repeat the same sums. Each walk re-sums from current child
            ' values, so repeated visits settle on the same totals.
            Dim dLeafNodes() As DataRow = dtTasks.Select("(node_has_children IS NULL OR node_has_children = 0) AND parent_id IS NOT NULL")

            If dLeafNodes.Length > 0 Then
                For Each row As DataRow In dLeafNodes
                    fp_RecalcTaskParents(row("parent_id").ToString, dtTasks)
                Next
            End If

            For Each dr As DataRow In dtTasks.Rows
                ' DBNull gives "" through ToString, so a null flag counts as a leaf just like 0.
                ' Leaves keep their own budgets and are not saved here.
                If dr("node_has_children").ToString = "0" Or dr("node_has_children").ToString = "" Then
                    'leaf node, do nothing
                Else
                    'parent node, update nodes
                    Dim projectTask As New project_task

                    ' A parent whose children all had null budgets received DBNull from Compute,
                    ' which is not numeric, so it is saved as 0.
                    If IsNumeric(dr("budget_hours").ToString) Then
                        projectTask.budget_hours = CDbl(dr("budget_hours"))
                    Else
                        projectTask.budget_hours = 0
                    End If

                    If IsNumeric(dr("budget_amount").ToString) Then
                        projectTask.budget_amount = CDbl(dr("budget_amount"))
                    Else
                        projectTask.budget_amount = 0
                    End If
                    ' The start date must be copied, because Update_project_task clears
                    ' budget_start_date whenever the property is left at its default.
                    If Not IsDBNull(dr("budget_start_date")) Then
                        projectTask.budget_start_date = CDate(dr("budget_start_date"))
                    End If
                    If IsNumeric(dr("node_expanded").ToString) Then
                        projectTask.node_expanded = CShort(dr("node_expanded"))
                    End If
                    ' Saves one parent per call, each with its own adapter round trip.
                    projectTask.Update_project_task(dr("project_task_id"))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets the task pPTId's budget_hours and budget_amount to the sums of its direct children in
    ''' the table, then repeats for its own parent until a task has no parent_id. Only the DataTable
    ''' changes here; fp_RecalcTasks saves the result. Any exception is swallowed and ends this walk
    ''' only, and the caller moves on to the next leaf.
    ''' </summary>
    Private Shared Sub fp_RecalcTaskParents(ByVal pPTId As String, ByRef _dtTask As DataTable)
        'Util function available only to fp_RecalcTasks
        'Recursively updates budgets of parent tasks of pPTId
        Try
            Dim dParent() As DataRow = _dtTask.Select("project_task_id = '" & pPTId & "'")
            If dParent.Length > 0 Then
                ' Example: children with 2.5h, 4h and null hours give the parent 6.5h. With no
                ' non-null child values, Compute returns DBNull.
                _dtTask.Select("project_task_id = '" & dParent(0)("project_task_id").ToString & "'")(0)("budget_hours") = _dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" & dParent(0)("project_task_id").ToString & "'")
                _dtTask.Select("project_task_id = '" & dParent(0)("project_task_id").ToString & "'")(0)("budget_amount") = _dtTask.Compute("SUM(budget_amount)", "budget_amount IS NOT NULL AND parent_id = '" & dParent(0)("project_task_id").ToString & "'")

                If dParent(0)("parent_id").ToString <> "" Then
                    fp_RecalcTaskParents(dParent(0)("parent_id").ToString, _dtTask)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renumbers invoice_sort_order across a whole project in depth-first order, with siblings
    ''' ordered by sort_order, and stores each task's depth in node_level. Example: roots R1 and R2,
    ''' R1's children C1 and C2, C1's child G. This gives R1=1/0, C1=2/1, G=3/2, C2=4/1, R2=5/0.
    ''' </summary>
    Public Shared Sub fp_UpdateTaskSortOrder(ByVal pProjectId As String)
        Try
            Dim projectGuid As Guid
            If Not Guid.TryParse(pProjectId, projectGuid) Then Exit Sub
            Dim sSQL As String = "SELECT * FROM project_task WHERE project_id = '" & projectGuid.ToString & "'"
            Dim dtTasks As New DataTable
            dtTasks = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
            ' A missing table or a project with no tasks writes nothing.
            If dtTasks Is Nothing OrElse dtTasks.Rows.Count = 0 Then Exit Sub
            Dim dParent() As DataRow = dtTasks.Select("parent_id IS NULL", "sort_order")
            Dim k As Integer
            If dParent.Length > 0 Then
                For Each row As DataRow In dParent
                    ' k is one counter for the whole project, so numbers never restart per branch.
                    k = k + 1
                    dtTasks.Select("project_task_id = '" & row("project_task_id").ToString & "'")(0)("invoice_sort_order") = k
                    dtTasks.Select("project_task_id = '" & row("project_task_id").ToString & "'")(0)("node_level") = 0

                    Dim dChildren() As DataRow = dtTasks.Select("parent_id = '" & row("project_task_id").ToString & "'", "sort_order")
                    If dChildren.Length > 0 Then
                        For Each childRow As DataRow In dChildren
                            k = k + 1
                            dtTasks.Select("project_task_id = '" & childRow("project_task_id").ToString & "'")(0)("invoice_sort_order") = k
                            dtTasks.Select("project_task_id = '" & childRow("project_task_id").ToString & "'")(0)("node_level") = 1

                            ' Reassigning dChildren does not change the running For Each, which
                            ' keeps enumerating the array it started with.
                            dChildren = dtTasks.Select("parent_id = '" & childRow("project_task_id").ToString & "'", "sort_order")
                            If dChildren.Length > 0 Then
                                ' Level 1 is passed, and the helper raises it to 2 for
                                ' grandchildren. k goes ByRef so numbering continues after the
                                ' subtree.
                                fp_UpdateTaskChildSortOrder(dtTasks, dChildren, childRow("project_task_id").ToString, k, 1)
                            End If
                        Next
                    End If
                Next

                'Push data to database
                For Each row As DataRow In dtTasks.Rows
                    ' Writes every task row of the project back, one UPDATE statement per row.
                    sSQL = "UPDATE project_task SET invoice_sort_order = " & row("invoice_sort_order").ToString & ", node_level = " & row("node_level").ToString & " WHERE project_task_id = '" & row("project_task_id").ToString & "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Numbers a subtree for fp_UpdateTaskSortOrder. pNodeLevel is ByVal, so the increment sets
    ''' depth for this call only, while k is ByRef and shared across the whole walk. As in the
    ''' caller, reassigning dChildRows does not affect the running loop. An exception silently ends
    ''' numbering for the rest of this subtree.
    ''' </summary>
    Private Shared Sub fp_UpdateTaskChildSortOrder(ByRef dtTemp As DataTable, ByVal dChildRows() As DataRow, ByVal pParentId As String, ByRef k As Integer, ByVal pNodeLevel As Integer)
        Try
            If dChildRows.Length > 0 Then
                pNodeLevel = pNodeLevel + 1
                For Each row As DataRow In dChildRows
                    k = k + 1
                    dtTemp.Select("project_task_id = '" & row("project_task_id").ToString & "'")(0)("invoice_sort_order") = k
                    dtTemp.Select("project_task_id = '" & row("project_task_id").ToString & "'")(0)("node_level") = pNodeLevel
                    dChildRows = dtTemp.Select("parent_id = '" & row("project_task_id").ToString & "'", "sort_order")
                    If dChildRows.Length > 0 Then
                        fp_UpdateTaskChildSortOrder(dtTemp, dChildRows, row("project_task_id").ToString, k, pNodeLevel)
                    End If
                Next

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Always returns True; failures surface as exceptions. The project_task_id must be supplied by
    ''' the caller, because an empty Guid leaves the column unset.
    ''' </summary>
    Public Function Insert_project_task() As Boolean
        'create the data adapter to handle the project_task table
        _da_project_task = New SqlDataAdapter("SELECT * FROM project_task WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_task = New DataSet
        ' The query returns no rows but loads the table schema, so NewRow has every column and the
        ' builder can produce the INSERT.
        _da_project_task.Fill(_ds_project_task)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task)

        'update with new data
        Dim row1 As DataRow = _ds_project_task.Tables(0).NewRow
        row1.BeginEdit()

        If project_task_id <> Nothing Then
            row1("project_task_id") = _project_task_id
        End If
        ' Strings tested with IsNot Nothing write an empty string, but those tested with "<>
        ' Nothing" (status, task, clc_node_symbol) skip "", because VB treats "" as equal to
        ' Nothing.
        If _task_comment IsNot Nothing Then
            row1("task_comment") = _task_comment
        End If
        If completed_by_id <> Nothing Then
            row1("completed_by_id") = _completed_by_id
        End If
        If pref_task_id <> Nothing Then
            row1("pref_task_id") = _pref_task_id
        End If
        If phase_id <> Nothing Then
            ' Reads through the property rather than the backing field; the value is the same.
            row1("phase_id") = phase_id
        End If
        If project_id <> Nothing Then
            row1("project_id") = _project_id
        End If
        If sort_order <> Nothing Then
            row1("sort_order") = _sort_order
        End If
        If shuffle <> Nothing Then
            row1("shuffle") = _shuffle
        End If
        If status <> Nothing Then
            row1("status") = _status
        End If
        If task <> Nothing Then
            row1("task") = _task
        End If
        If ol_client_id <> Nothing Then
            row1("ol_client_id") = _ol_client_id
        End If
        If parent_id <> Nothing Then
            row1("parent_id") = _parent_id
        End If
        If project_task_type_id <> Nothing Then
            row1("project_task_type_id") = _project_task_type_id
        End If
        ' Nullable fields write 0 when 0 was explicitly assigned, unlike the plain Double
        ' properties below, which skip 0.
        If _budget_hours IsNot Nothing Then
            row1("budget_hours") = _budget_hours
        End If
        If _budget_amount IsNot Nothing Then
            row1("budget_amount") = _budget_amount
        End If
        If clc_actual_amount <> Nothing Then
            row1("clc_actual_amount") = _clc_actual_amount
        End If
        If clc_actual_hours <> Nothing Then
            row1("clc_actual_hours") = _clc_actual_hours
        End If
        If clc_actual_start_date <> Nothing Then
            row1("clc_actual_start_date") = _clc_actual_start_date
        End If
        If clc_actual_complete_date <> Nothing Then
            row1("clc_actual_complete_date") = _clc_actual_complete_date
        End If
        If budget_start_date <> Nothing Then
            row1("budget_start_date") = _budget_start_date
        End If
        If budget_complete_date <> Nothing Then
            row1("budget_complete_date") = _budget_complete_date
        End If
        If dependency_task_id <> Nothing Then
            row1("dependency_task_id") = _dependency_task_id
        End If
        If dependency_type_id <> Nothing Then
            row1("dependency_type_id") = _dependency_type_id
        End If
        If dependency_offset_hrs <> Nothing Then
            row1("dependency_offset_hrs") = _dependency_offset_hrs
        End If
        If clc_variance_start_date <> Nothing Then
            row1("clc_variance_start_date") = _clc_variance_start_date
        End If
        If clc_variance_complete_date <> Nothing Then
            row1("clc_variance_complete_date") = _clc_variance_complete_date
        End If
        If clc_variance_amount <> Nothing Then
            row1("clc_variance_amount") = _clc_variance_amount
        End If
        If clc_variance_hours <> Nothing Then
            row1("clc_variance_hours") = _clc_variance_hours
        End If
        If clc_percent_complete_actual <> Nothing Then
            row1("clc_percent_complete_actual") = _clc_percent_complete_actual
        End If
        If create_date <> Nothing Then
            row1("create_date") = _create_date
        End If
        If created_by_id <> Nothing Then
            row1("created_by_id") = _created_by_id
        End If
        If modify_date <> Nothing Then
            row1("modify_date") = _modify_date
        End If
        If modified_by_id <> Nothing Then
            row1("modified_by_id") = _modified_by_id
        End If
        If node_expanded <> Nothing Then
            row1("node_expanded") = _node_expanded
        End If
        If node_has_children <> Nothing Then
            row1("node_has_children") = _node_has_children
        End If
        If node_is_parent <> Nothing Then
            row1("node_is_parent") = _node_is_parent
        End If
        If node_last_child <> Nothing Then
            row1("node_last_child") = _node_last_child
        End If
        If clc_node_symbol <> Nothing Then
            row1("clc_node_symbol") = _clc_node_symbol
        End If
        If clc_node_type <> Nothing Then
            row1("clc_node_type") = _clc_node_type
        End If
        If _percent_complete_estimated IsNot Nothing Then
            row1("percent_complete_estimated") = _percent_complete_estimated
        End If
        row1.EndEdit()
        _ds_project_task.Tables(0).Rows.Add(row1)
        ' Runs the generated INSERT on the session connection; columns not set above keep the
        ' DataRow default.
        _da_project_task.Update(_ds_project_task)

        ' After the insert, the whole project is renumbered unless the session holds an
        ' IsNewProject value.
        If HttpContext.Current.Session("IsNewProject") = Nothing Then
            fp_UpdateTaskSortOrder(Me.project_id.ToString)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Loads the single row by id and changes only the columns below. The function returns False
    ''' when the row is not found and True after saving. No return type is declared, so the result
    ''' is an Object.
    ''' </summary>
    Public Function Update_project_task(ByVal p_id As System.Guid)
        'create the data adapter to handle the project_task table
        _da_project_task = New SqlDataAdapter("SELECT * FROM project_task WHERE project_task_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_task = New DataSet
        _da_project_task.Fill(_ds_project_task)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task)

        'validate return
        If _ds_project_task.Tables(0).Rows.Count = 0 Then Return False

        'update with new data
        Dim row1 As DataRow = _ds_project_task.Tables(0).Rows(0)
        row1.BeginEdit()

        If project_task_type_id <> Nothing Then
            row1("project_task_type_id") = _project_task_type_id
        End If
        If _task <> Nothing Then
            row1("task") = _task
        End If
        ' An unset start date clears the column, so callers must always supply it to keep the
        ' stored value.
        If _budget_start_date <> Nothing Then
            row1("budget_start_date") = _budget_start_date
        Else
            row1("budget_start_date") = DBNull.Value
        End If
        If _budget_complete_date <> Nothing Then
            row1("budget_complete_date") = _budget_complete_date
        Else
            ' An unset complete date keeps the value already loaded in the row.
            row1("budget_complete_date") = row1("budget_complete_date")
        End If
        If _budget_hours IsNot Nothing Then
            row1("budget_hours") = _budget_hours
        End If
        If task_comment IsNot Nothing Then
            row1("task_comment") = _task_comment
        End If
        If _budget_amount IsNot Nothing Then
            row1("budget_amount") = _budget_amount
        End If
        ' An unset nullable boxes to Nothing, which IsNumeric rejects, so only an assigned percent
        ' is written.
        If IsNumeric(_percent_complete_estimated) Then
            row1("percent_complete_estimated") = _percent_complete_estimated
        End If
        ' Nothing and "" both skip the status, so a status cannot be blanked here.
        If _status <> Nothing Then
            row1("status") = _status
        End If
        If _completed_by_id <> Nothing Then
            row1("completed_by_id") = _completed_by_id
        End If
        If node_has_children <> Nothing Then
            row1("node_has_children") = _node_has_children
        End If
        ' node_expanded is always written; an unset value or 0 both store 0.
        If _node_expanded = Nothing Then
            row1("node_expanded") = 0
        Else
            row1("node_expanded") = _node_expanded
        End If

        row1.EndEdit()
        ' The builder's UPDATE matches on the loaded values by default, so a row changed by
        ' someone else since Fill raises DBConcurrencyException.
        _da_project_task.Update(_ds_project_task)

        Return True
    End Function

    ''' <summary>
    ''' Sums the budget_hours of the parent's direct children; nothing is written to the database.
    ''' Both array entries accumulate the same column, so they are equal. Example: children with 3,
    ''' null and 4.5 give {7.5, 7.5}. Null values fail IsNumeric and are skipped, and a parent with
    ''' no children gives {0, 0}.
    ''' </summary>
    Public Function UpdateParentTask(ByVal parentTaskId As Guid) As Double()
        Dim budgetHoursParent As Double = 0.0
        Dim taskHours As Double = 0.0
        Dim myQuery As String

        Dim MySqlNative As New SQLNative
        myQuery = "SELECT project_task.task, project_task.budget_hours from project_task where project_task.parent_id='" & parentTaskId.ToString & "';"
        Using taskReader As SqlDataReader = MySqlNative.ExecuteSqlReader(myQuery)

            If (taskReader.HasRows()) Then
                While (taskReader.Read())
                    If IsNumeric(taskReader("budget_hours")) Then
                        budgetHoursParent += Double.Parse(taskReader("budget_hours"))
                    End If
                    If IsNumeric(taskReader("budget_hours")) Then
                        taskHours += Double.Parse(taskReader("budget_hours"))
                    End If

                End While
            End If
        End Using

        Dim myResult(1) As Double
        myResult(0) = budgetHoursParent
        myResult(1) = taskHours
        UpdateParentTask = myResult

    End Function

    Public Function Delete_project_task(ByVal p_id As System.Guid) As Boolean
        Dim MySqlNative As New SQLNative
        Dim sSQL As String
        Dim objParentId As Object

        ' Runs while the task still exists, so the subquery can still find its parent; that
        ' parent's budget_hours is zeroed.
        sSQL = "UPDATE project_task SET project_task.budget_hours = '0' WHERE project_task_id IN (SELECT parent_id FROM project_task  WHERE project_task_id='" & p_id.ToString & "');"
        MySqlNative.ExecuteSql(sSQL, False)

        sSQL = "SELECT parent_id FROM project_task WHERE project_task_id = '" & p_id.ToString & "';"
        ' Gives Nothing when the task row is missing and DBNull for a root task; DBNull turns into
        ' "" below, so both skip the parent check.
        objParentId = MySqlNative.ExecuteScalar(sSQL)
        If objParentId IsNot Nothing Then
            If objParentId.ToString & "" <> "" Then
                sSQL = "SELECT COUNT(project_task_id) FROM project_task WHERE parent_id = '" & objParentId.ToString & "';"
                ' The count still includes the task being deleted, so 1 means it is the only
                ' child. The parent then becomes a leaf marked Not Applicable.
                If CDbl(MySqlNative.ExecuteScalar(sSQL).ToString) = 1 Then
                    sSQL = "UPDATE project_task SET node_has_children = 0, status = 'Not Applicable' WHERE project_task_id = '" & objParentId.ToString & "';"
                    MySqlNative.ExecuteSql(sSQL, False)
                End If
            End If
        End If

        sSQL = "DELETE FROM project_task WHERE project_task_id = '" & p_id.ToString & "';"
        MySqlNative.ExecuteSql(sSQL, False)

        ' Deletes rows whose parent_id is this task. The result is False when there were none,
        ' even though the task itself was deleted above.
        sSQL = "DELETE FROM project_task WHERE parent_id = '" & p_id.ToString & "';"
        If MySqlNative.ExecuteSql(sSQL, False) = 0 Then
            Return False
        End If

        Return True
    End Function
    Public Function Delete_project_phase_tasks(ByVal p_id As System.Guid) As Boolean
        Dim MySqlNative As New SQLNative
        Dim sSQL As String

        ' Tasks go first, then the phase's task types. The Boolean reflects only whether any task
        ' type was deleted.
        sSQL = "DELETE FROM project_task WHERE phase_id = '" & p_id.ToString & "';"
        MySqlNative.ExecuteSql(sSQL, False)
        sSQL = "DELETE FROM project_task_type WHERE project_phase_id = '" & p_id.ToString & "';"
        If MySqlNative.ExecuteSql(sSQL, False) = 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies a task's status upward. If every sibling with a non-null status matches it, the
    ''' parent takes that status; otherwise the parent becomes Pending. The step then repeats from
    ''' the parent. Example: siblings Completed and Completed make the parent Completed, while
    ''' Completed and Not Applicable make it Pending. A non-Guid id, or a task without a parent,
    ''' ends the chain.
    ''' </summary>
    Public Sub UpdateTaskStatus(ByVal pTaskId As String)
        Dim sSQL As String
        Dim dr As SqlClient.SqlDataReader
        Dim lSqlNative As New SQLNative


        Dim lParentId As String = Nothing
        Dim lStatus As String = Nothing
        Try
            Dim taskGuid As Guid
            If Not Guid.TryParse(pTaskId, taskGuid) Then Exit Sub
            sSQL = "SELECT status, parent_id FROM project_task WHERE project_task_id = '" & taskGuid.ToString & "'"
            dr = lSqlNative.ExecuteSqlReader(sSQL)
            If dr.HasRows Then
                While dr.Read
                    If dr("parent_id").ToString <> "" Then
                        lParentId = dr("parent_id").ToString
                        lStatus = dr("status").ToString
                    End If
                End While
            End If
            dr.Close()

            ' Nothing compares equal to String.Empty in VB, so a task with no parent stops the
            ' recursion here.
            If lParentId = String.Empty Then Exit Sub

            ' Siblings whose status is NULL fail the "<>" test and are not counted. Single quotes
            ' in the status are doubled so it can sit inside the SQL literal.
            sSQL = "SELECT count(status) from project_task WHERE parent_id='" & lParentId & "' AND status <> '" & lStatus.Replace("'", "''") & "'"
            sSQL = lSqlNative.ExecuteScalar(sSQL).ToString
            If sSQL <> String.Empty AndAlso sSQL = "0" Then
                sSQL = "Update project_task SET status = '" & lStatus.Replace("'", "''") & "' WHERE project_task_id = '" & lParentId & "'"
            Else
                sSQL = "Update project_task SET status = 'Pending' WHERE project_task_id = '" & lParentId & "'"
            End If
            lSqlNative.ExecuteSql(sSQL, False)
            ' Recursion climbs one level per call until it reaches a root task.
            UpdateTaskStatus(lParentId)
        Catch ex As Exception
            ' An exception closes any open reader and is swallowed, so propagation stops at that
            ' level without an error reaching the caller.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
    End Sub

End Class 'end project_task

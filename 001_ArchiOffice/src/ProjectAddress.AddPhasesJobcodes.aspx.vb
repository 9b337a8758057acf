' Handles the add and re-parent actions for a project's phase tree and job-code tree, and copies
' the billing client's address into the address fields. Each add action builds a phase or job-code
' record with a new Guid and a sort_order one past the current maximum, then inserts it. It then
' clears and repopulates the tree control, reselects the new node and calls the selection handler
' so the detail view shows that node. Adding a sub-phase moves the parent's time/expense rows and
' job-code links (and tasks, when asked) onto the new child, and flags the parent with
' node_has_children. All database work goes through the SqlConnection in session "cnGlobal" and
' the project id in session "pid".
Imports System.Web
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls


Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Recursively copies the preference job-code subtree under prefjobcodeid into the project,
    ''' attaching each copy under the project row parentid. The caller must already have inserted
    ''' that parent row, because each child row points to it.
    ''' </summary>
    Private Sub fp_findSubchildJobcodes(ByVal prefjobcodeid As String, ByVal parentid As String)
        Try
            Dim sql As String
            Dim dt As New DataTable
            Dim obj As New project_job_code

            ' The NOT IN subquery skips preference codes the project already holds, so repeated
            ' calls add no duplicates. It also makes the recursion stop once a branch is
            ' exhausted.
            sql = "SELECT PJC.description" _
                & ",PJC.pref_job_code_id" _
                & ",PJC.bill_rate" _
                & ",PJC.cap_flag" _
                & ",PJC.active_flag" _
                & " FROM pref_job_codes PJC" _
                & " WHERE PJC.ol_client_id = 1" _
                & " AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") _
                & "' AND PJC.pref_job_code_id NOT IN (SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 AND P.project_id = '" & Session("pid") _
                & "'  AND  pref_job_code_id IS NOT NULL) AND PJC.parent_id='" & prefjobcodeid.Replace("'", "''") _
                & "'  ORDER BY PJC.sort_order ASC;"


            ' A Nothing or empty table means there are no further children at this level, and the
            ' method simply returns.
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    For i As Integer = 0 To dt.Rows.Count - 1

                        obj = New project_job_code
                        ' Each copy gets a fresh row id, which becomes the parent_id of its own
                        ' children in the recursive call below.
                        obj.project_job_code_id = System.Guid.NewGuid
                        obj.pref_job_code_id = dt.Rows(i)("pref_job_code_id")
                        obj.ol_client_id = Session("gs_ol_client").ToString
                        obj.project_id = System.Guid.Parse(Session("pid"))
                        obj.parent_id = System.Guid.Parse(parentid)

                        ' The bill rate is copied only when it reads as a number, so a NULL
                        ' preference rate leaves the object's default in place.
                        If IsNumeric(dt.Rows(i)("bill_rate").ToString) Then obj.bill_rate = dt.Rows(i)("bill_rate")
                        obj.job_code_name = dt.Rows(i)("description")
                        obj.flag_cap = dt.Rows(i)("cap_flag").ToString
                        obj.flag_active = dt.Rows(i)("active_flag").ToString

                        Dim iCounter As String
                        ' The sort order is counted across every job code of the project, not per
                        ' parent. Copies are therefore numbered in insertion order, depth first: a
                        ' project whose maximum is 7 gives the first copy 8 and its first child 9.
                        iCounter = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + obj.project_id.ToString + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If iCounter = "" Then
                            obj.sort_order = 1
                        Else
                            obj.sort_order = CInt(iCounter) + 1
                        End If

                        ' The row must be inserted before recursing, because the children
                        ' reference its project_job_code_id.
                        obj.Insert_project_job_code()

                        ' The recursion descends by preference id (what to copy) and by the new
                        ' project row id (where to attach it).
                        fp_findSubchildJobcodes(obj.pref_job_code_id.ToString, obj.project_job_code_id.ToString)

                        ' This runs once per copied child, so the parent is flagged only when at
                        ' least one child was actually inserted.
                        sql = "UPDATE project_job_code SET node_has_children=1 WHERE project_job_code_id = '" & obj.parent_id.ToString & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

                    Next
                End If
            End If
        Catch ex As Exception
            ' The error is rethrown unchanged, so the caller decides how a failure is reported.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Appends a new top-level phase named "Edit Description", inactive and shown on invoices, at
    ''' the end of the project's phase order.
    ''' </summary>
    Protected Sub linkAddMainphase_Click(sender As Object, e As EventArgs) Handles linkAddMainphase.Click
        Try

            Dim obj As New project_phase
            Dim iCounter As String
            obj.project_id = System.Guid.Parse(Session("pid"))
            obj.project_phase_id = System.Guid.NewGuid
            obj.ol_client_id = Session("gs_ol_client").ToString
            ' An empty scalar result (no phases yet) starts the order at 1; otherwise the new
            ' phase goes one past the highest existing sort_order.
            iCounter = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" + obj.project_id.ToString + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If iCounter = "" Then
                obj.sort_order = 1
            Else
                obj.sort_order = CInt(iCounter) + 1
            End If
            obj.phase_name = "Edit Description"
            obj.flag_active = 0
            obj.flag_hourly_cap = 0
            obj.flag_hourly_fee = 0
            obj.flag_show_on_invoice = 1

            obj.Insert_project_phase(True)
            ' The tree is cleared and rebuilt from the database so that it contains the new row.
            treeviewPhases.Nodes.Clear()


            fp_PopulateRootLevel()

            ' FindNode takes a value path. For a root node that path is just its id, so the new
            ' phase can be found directly.
            treeviewPhases.FindNode(obj.project_phase_id.ToString).Selected = True


            ' Calling the selection handler directly loads the new phase's details as if the user
            ' had clicked it. Any failure in this sequence is ignored silently.
            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether a sub-phase may be added under the selected phase. Depending on the case it
    ''' blocks the request, asks the browser for confirmation, or adds the sub-phase at once.
    ''' </summary>
    Protected Sub linkAddChildPhase_Click(sender As Object, e As EventArgs) Handles linkAddChildPhase.Click

        Try

            Dim sql As String

            ' hdnTaskReq ends up True when the project requires tasks for time entry, or when
            ' existing time/expense rows on this phase already carry a task.
            hdnTaskReq.Value = False

            sql = "SELECT ISNULL(flag_use_tasks_for_time, 0) AS FTT FROM project WHERE project_id = '" & Session("pid").ToString & "'"
            If gf_ExecuteQueryScalar(sql, Session("cnGlobal")) = 1 Then hdnTaskReq.Value = True

            Dim selectedPhaseId As String = System.Guid.Parse(treeviewPhases.SelectedNode.Value).ToString

            If hdnTaskReq.Value = False Then
                sql = "SELECT COUNT(*) FROM time_expense WHERE phase_id = '" & selectedPhaseId & "' AND task_id IS NOT NULL AND project_id = '" + Session("pid").ToString & "'"

                sql = gf_ExecuteQueryScalar(sql, Session("cnGlobal"))

                If sql <> "" Then
                    If sql > 0 Then hdnTaskReq.Value = True
                End If

            End If

            ' An invoiced phase can be split only if it already has sub-phases. A leaf phase that
            ' has an invoice is refused with a message.
            If phase_HasInvoice(treeviewPhases.SelectedNode.Value) = True Then

                sql = "SELECT isnull(node_has_children,'0') FROM project_phase WHERE project_phase_id = '" & selectedPhaseId & "' AND project_id = '" & Session("pid").ToString & "'"

                sql = gf_ExecuteQueryScalar(sql, Session("cnGlobal"))

                If sql = "0" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: checkIfNodehasInvoice('The selected phase has an invoice associated to it. \n In order to create its sub-phase, please delete its invoice first.');", True)
                    Exit Sub
                End If

            End If


            ' When slips use this phase, the user is asked in the browser to confirm moving them.
            ' This handler stops here and does not add the sub-phase itself.
            If phase_JobcodeHasSlip(treeviewPhases.SelectedNode.Value, "Phase", treeviewPhases.SelectedNode) = True Then

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: checkAddSub('This phase is already in use by slips for this Project. \n All the time/expense, tasks and budget associated with this phase will be moved to this sub phase. Do you want to proceed?');", True)
                Exit Sub

            End If


            ' The filter parent_id IS NULL means only a root phase that already has children
            ' returns "1". Two cases both give something other than "1" and lead to the
            ' confirmation prompt: a child phase, whose query finds no row, and a root leaf, which
            ' returns "0".
            sql = "SELECT ISNULL(node_has_children, 0) AS NHC FROM project_phase WHERE project_phase_id = '" & selectedPhaseId & "' AND project_id = '" & Session("pid").ToString & "' AND parent_id IS NULL"
            sql = gf_ExecuteQueryScalar(sql, Session("cnGlobal"))

            If sql <> "1" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: checkAddSub('All the tasks and budget associated with this phase will be moved to this sub phase. Do you want to proceed?');", True)
                Exit Sub
            End If

            ' Only a root phase that already has sub-phases reaches this call without a prompt.
            fp_addSubPhase()

        Catch ex As Exception
            ' A failure is reported to the browser as a generic alert instead of propagating.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: alert('The sub-phase could not be added.');", True)
        End Try
    End Sub


    ''' <summary>
    ''' Creates a child under the selected phase and moves the parent's data onto it. When
    ''' bIncludeTasks is True, the project tasks and task types move too.
    ''' </summary>
    Private Sub fp_addSubPhase(Optional isOveridePhase As Boolean = False, Optional bIncludeTasks As Boolean = False)

        Dim bPhaseHasSubPhase As Boolean

        Try

            If treeviewPhases.SelectedNode IsNot Nothing Then


                Dim sql As String
                Dim selectedNodeValue As String

                Dim parentPath As String

                selectedNodeValue = System.Guid.Parse(treeviewPhases.SelectedNode.Value).ToString
                parentPath = treeviewPhases.SelectedNode.ValuePath

                Dim obj As New project_phase

                obj.project_id = System.Guid.Parse(Session("pid"))
                obj.project_phase_id = System.Guid.NewGuid
                obj.ol_client_id = Session("gs_ol_client").ToString
                obj.phase_name = "Edit Description"
                obj.flag_active = 0

                ' The new child inherits the parent's hourly cap and fee flags. node_has_children
                ' tells whether this is the parent's first sub-phase.
                sql = "SELECT isnull(flag_hourly_cap,0)as flag_hourly_cap,isnull(flag_hourly_fee,0)as flag_hourly_fee,node_has_children FROM project_phase WHERE project_id='" + obj.project_id.ToString + "' AND project_phase_id='" & selectedNodeValue & "'"
                Dim dt As New DataTable
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
                If dt IsNot Nothing Then

                    If dt.Rows.Count > 0 Then
                        obj.flag_hourly_cap = CShort(dt.Rows(0)("flag_hourly_cap").ToString)
                        obj.flag_hourly_fee = CShort(dt.Rows(0)("flag_hourly_fee").ToString)

                        If dt.Rows(0)("node_has_children").ToString = "1" Then
                            bPhaseHasSubPhase = True
                        End If


                    End If

                End If

                obj.flag_show_on_invoice = 1

                obj.parent_id = System.Guid.Parse(selectedNodeValue)

                Dim iCounter As String
                ' Unlike root phases, sub-phases are numbered among their siblings only. A parent
                ' whose children reach sort_order 3 gives the new child 4.
                iCounter = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" + obj.project_id.ToString + "' AND parent_id='" & obj.parent_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                If iCounter = "" Then
                    obj.sort_order = 1
                Else
                    obj.sort_order = CInt(iCounter) + 1
                End If

                'insert phase
                obj.Insert_project_phase(True)

                ' Time/expense rows and job-code links move from the parent to the new child, so
                ' that only leaf phases hold bookings. The displayed phase name on those rows
                ' becomes the placeholder name.
                sql = "UPDATE time_expense SET phase_id='" + obj.project_phase_id.ToString + "', clc_display_phasename ='" + obj.phase_name + "' WHERE phase_id='" + obj.parent_id.ToString + "' AND project_id='" + obj.project_id.ToString + "'"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

                sql = "UPDATE project_phase_job_code SET project_phase_id='" + obj.project_phase_id.ToString + "' WHERE project_phase_id='" + obj.parent_id.ToString + "'"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

                If bIncludeTasks = True Then
                    sql = "UPDATE project_task SET phase_id='" + obj.project_phase_id.ToString + "' ,pref_task_id=NULL WHERE phase_id='" + obj.parent_id.ToString + "' AND project_id='" + obj.project_id.ToString + "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

                    sql = "UPDATE project_task_type SET project_phase_id='" + obj.project_phase_id.ToString + "' ,pref_task_type_id=NULL WHERE project_phase_id='" + obj.parent_id.ToString + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
                End If

                ' For a first sub-phase, the parent's full row is loaded and written back onto the
                ' new child, so the child takes over the parent's settings.
                If bPhaseHasSubPhase = False Then

                    sql = "SELECT * FROM project_phase WHERE project_phase_id='" & obj.parent_id.ToString & "' AND project_id='" + obj.project_id.ToString + "';"

                    Dim dt2 As New DataTable
                    dt2 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
                    If dt2 IsNot Nothing Then
                        If dt2.Rows.Count > 0 Then

                            Dim objParentPhase As New project_phase
                            TypeHelper.gf_FillObjectProperties(objParentPhase, dt2.Rows(0))

                            ' Only identity, project, name and parent are overridden. Children,
                            ' start date and end date are reset so the copy does not claim the
                            ' parent's subtree or dates.
                            objParentPhase.project_phase_id = obj.project_phase_id
                            objParentPhase.project_id = obj.project_id
                            objParentPhase.phase_name = obj.phase_name

                            objParentPhase.parent_id = System.Guid.Parse(selectedNodeValue)
                            objParentPhase.node_has_children = 0
                            objParentPhase.start_date = Nothing
                            objParentPhase.end_date = Nothing

                            objParentPhase.Update_project_phase(objParentPhase.project_phase_id)

                        End If
                    End If

                End If

                ' The parent is flagged node_has_children = 1 whether or not it already had
                ' sub-phases.
                Dim objUpdate As New project_phase
                objUpdate.node_has_children = 1
                objUpdate.project_phase_id = System.Guid.Parse(selectedNodeValue)
                objUpdate.Update_project_phase(obj.parent_id)

                treeviewPhases.Nodes.Clear()

                fp_PopulateRootLevel()

                ' The path was read before the tree was cleared, because the selected node no
                ' longer exists afterwards. The new node's path is the parent's path plus "/" plus
                ' its id.
                parentPath = parentPath & "/" & obj.project_phase_id.ToString

                fp_SelectNode(parentPath)

                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

            End If
        Catch ex As Exception
            ' Any failure during the add shows a generic alert. Steps that already ran are not
            ' undone here.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "", "javascript: alert('The sub-phase could not be completed.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the billing client's billing address (the address tab with billing_flag 1) into the
    ''' project address fields; nothing changes when the client has none.
    ''' </summary>
    Private Sub fp_Billing_Client_Address()
        Try
            ' With no contact id in ViewState, the address fields are left untouched.
            If ViewState("contactId") & "" = "" Then Exit Sub
            Dim cmd As New SqlCommand("SELECT address1, address2, city, state, zip, country FROM address WHERE contact_id = @contact_id AND billing_flag = 1", _
                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The contact id is passed as a typed parameter, so a ViewState value that is not a
            ' Guid throws and is swallowed below.
            cmd.Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(ViewState("contactId").ToString)
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            If dt.Rows.Count = 0 Then Exit Sub
            ' Only the first billing address is used. Appending "" turns DBNull columns into empty
            ' strings.
            txtAddress1.Text = dt.Rows(0)("address1") & ""
            txtAddress2.Text = dt.Rows(0)("address2") & ""
            txtCity.Text = dt.Rows(0)("city") & ""
            txtState.Text = dt.Rows(0)("state") & ""
            txtZip.Text = dt.Rows(0)("zip") & ""
            txtCountry.Text = dt.Rows(0)("country") & ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the address fields from the billing client's billing address.
    ''' </summary>
    Protected Sub btnUseBillingClient_Click(sender As Object, e As EventArgs) Handles btnUseBillingClient.Click
        fp_Billing_Client_Address()

    End Sub

    ''' <summary>
    ''' Passes the click on to cmdAddChildJobcode_Click.
    ''' </summary>
    Private Sub linkAddChildJobcode_Click(sender As Object, e As EventArgs) Handles linkAddChildJobcode.Click
        cmdAddChildJobcode_Click()

    End Sub
    ''' <summary>
    ''' Detaches the selected job code from its parent, making it a root, and corrects the
    ''' node_has_children flags on both nodes.
    ''' </summary>
    Protected Sub cmdClearJobCodeParent_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClearJobCodeParent.Click
        Try
            If txtJobcodeParent.Text = "" Then Exit Sub
            If treeviewJobCodes.SelectedNode Is Nothing Then Exit Sub

            Dim selectedNodeValue As String
            selectedNodeValue = treeviewJobCodes.SelectedNode.Value

            Dim obj As New project_job_code
            obj.project_job_code_id = System.Guid.Parse(selectedNodeValue)
            obj.job_code_name = txtJobCodeDetails.Text

            Dim hasChild As String
            ' The selected node keeps 1 when its tree node has children; otherwise the flag is set
            ' to NULL.
            If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                hasChild = 1
            Else
                hasChild = "NULL"
            End If

            Dim sql As String
            sql = "UPDATE project_job_code SET parent_id= NULL,node_has_children=" & hasChild & " WHERE project_job_code_id = '" & obj.project_job_code_id.ToString & "';"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

            If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
                ' The tree still includes the node being detached, so more than one child means
                ' the old parent keeps children after the move. With 2 children the flag stays 1;
                ' with only this node it becomes NULL.
                If treeviewJobCodes.SelectedNode.Parent.ChildNodes.Count > 1 Then
                    hasChild = 1
                Else
                    hasChild = "NULL"
                End If

                sql = "UPDATE project_job_code SET node_has_children=" & hasChild & " WHERE project_job_code_id = '" & System.Guid.Parse(treeviewJobCodes.SelectedNode.Parent.Value).ToString & "';"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

            End If

            ' The tree is rebuilt from the database so the node appears at the root level. Errors
            ' in this handler are ignored silently.
            treeviewJobCodes.Nodes.Clear()

            PopulateJobCodeRootLevel()

            txtJobcodeParent.Text = ""

        Catch ex As Exception

        End Try

    End Sub

    Protected Sub linkAddMainJobcode_Click(sender As Object, e As EventArgs) Handles linkAddMainJobcode.Click
        AddRootJobcodes()
    End Sub

    ''' <summary>
    ''' Appends a new root job code named "Edit Description", capped and inactive. It then selects
    ''' the new code in the rebuilt tree and loads its details.
    ''' </summary>
    Private Sub AddRootJobcodes()
        Try
            Dim obj As New project_job_code
            obj.project_job_code_id = System.Guid.NewGuid
            obj.ol_client_id = Session("gs_ol_client").ToString
            obj.project_id = System.Guid.Parse(Session("pid"))
            Dim iCounter As String
            ' The sort order is one past the maximum over all of the project's job codes,
            ' including nested ones, so the new root sorts last.
            iCounter = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + obj.project_id.ToString + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If iCounter = "" Then
                obj.sort_order = 1
            Else
                obj.sort_order = CInt(iCounter) + 1
            End If
            obj.job_code_name = "Edit Description"
            obj.flag_cap = 1
            obj.flag_active = 0
            obj.Insert_project_job_code()

            treeviewJobCodes.Nodes.Clear()


            PopulateJobCodeRootLevel()


            treeviewJobCodes.FindNode(obj.project_job_code_id.ToString).Selected = True

            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub


End Class

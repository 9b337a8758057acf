Imports ArchiOffice
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Serialization

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Fills the phase edit panel from the project_phase row behind the selected tree node.
    ''' tvSkip(e) runs first and can end the handler early. lnkbtnDeletePhases_Click also calls this
    ''' method directly, passing Nothing for both sender and e.
    ''' </summary>
    Protected Sub treeviewPhases_SelectedNodeChanged(sender As Object, e As System.EventArgs) Handles treeviewPhases.SelectedNodeChanged
        If tvSkip(e) Then Exit Sub
        Try


            ' If no node value is selected, the handler exits before any query and leaves the
            ' panel controls unchanged.
            If Convert.ToString(treeviewPhases.SelectedValue) = "" Then
                Exit Sub
            End If

            ' The node Value is the project_phase_id used in every WHERE clause below. It is also
            ' kept in a hidden field so that later postbacks can see which phase was selected.
            Dim PhaseSortString As String = treeviewPhases.SelectedNode.Value
            hdnSelectedPhaseNodeSortOrder.Value = PhaseSortString
            ' Each quote is doubled so the id stays intact inside the quoted SQL literals. For
            ' example, ab'c becomes 'ab''c'.
            Dim PhaseIdLiteral As String = PhaseSortString.Replace("'", "''")

            Dim dt As DataTable
            Dim dr As DataRow
            Dim strSQL As String

            ' Reads the selected phase's columns. Only the first returned row is used.
            strSQL = "SELECT phase_name,budget_hours,start_date,end_date,flag_active,flag_hourly_fee,flag_hourly_cap,parent_id,node_has_children " &
                                " FROM project_phase" &
                                " WHERE project_phase_id = '" & PhaseIdLiteral & "';"
            Dim cnGlobal = CType(Current.Session("cnGlobal"), SqlConnection)

            dt = mdlData.gf_GetDataTable2(cnGlobal, strSQL)

            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                txtPhaseDetails.Text = dr("phase_name") & ""
                ' Counts the direct children of the phase by parent_id. A Nothing scalar is
                ' replaced with "".
                Dim NoOfChildrens = If(mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM project_phase WHERE parent_id = '" + PhaseIdLiteral + "';", CType(Current.Session("cnGlobal"), SqlClient.SqlConnection)), "")

                ' A phase with no children shows its own budget_hours in an editable box.
                ' hdnpreVal keeps the loaded figure as the previous value.
                If NoOfChildrens = 0 Then
                    txtBudgetHrs.Text = dr("budget_hours") & ""
                    hdnpreVal.Value = dr("budget_hours") & ""
                    txtBudgetHrs.Enabled = True
                Else
                    ' This recursive query sums the budgets of the leaf phases under the selected
                    ' phase. The anchor gives each leaf (a row with no child) its budget_hours and
                    ' gives each non-leaf NULL. The recursive part then copies each row's value up
                    ' to its parent and further ancestors. Example: parent P has leaves L1=10 and
                    ' L2=5. The anchor yields P(NULL), L1(10) and L2(5), and the recursion yields
                    ' P(10) and P(5). SUM for P is 15, because NULLs are ignored.
                    strSQL = "WITH DirectReports ([project_phase_id], [parent_id], total_budget_hours)"
                    strSQL &= " AS"
                    strSQL &= " ("
                    strSQL &= vbTab & "SELECT a.[project_phase_id], a.[parent_id], "
                    strSQL &= vbTab & "CASE WHEN b.[project_phase_id] IS NULL THEN a.[budget_hours] END AS total_budget_hours"
                    strSQL &= vbTab & "FROM project_phase a LEFT JOIN project_phase b"
                    strSQL &= vbTab & "ON a.project_phase_id=b.parent_id "
                    strSQL &= " "
                    strSQL &= "   UNION ALL"
                    strSQL &= " "
                    strSQL &= " "
                    strSQL &= "   SELECT e.[project_phase_id], e.[parent_id], total_budget_hours"
                    strSQL &= "   FROM [project_phase] AS e"
                    strSQL &= "   INNER JOIN DirectReports AS d"
                    strSQL &= "   ON e.[project_phase_id] = d.[parent_id]"
                    strSQL &= " )"
                    strSQL &= " "
                    strSQL &= " SELECT SUM(total_budget_hours)"
                    strSQL &= " FROM DirectReports"
                    strSQL &= " WHERE [project_phase_id] = '" + PhaseIdLiteral + "'"

                    ' The summed leaf total is displayed and also stored as the previous value.
                    ' The box is then locked, so a parent's hours come only from its children.
                    Dim totalBudgetHrs = mdlData.gf_ExecuteQueryScalar(strSQL, CType(Current.Session("cnGlobal"), SqlClient.SqlConnection))

                    txtBudgetHrs.Text = totalBudgetHrs
                    hdnpreVal.Value = txtBudgetHrs.Text

                    'this readonly textbox will be populated with the sumof children nodes budget hours
                    txtBudgetHrs.Enabled = False
                End If

                ' A DBNull or empty date concatenated with "" gives "", so the box stays blank.
                ' Otherwise the stored value is converted to a system date and then formatted for
                ' the user's culture.
                txtStartDate.Text = If((dt.Rows(0)("start_date") & "") <> "", AOCulture.gf_ApplyDateFormat(AOCulture.gf_ConvertToSystemDate(dt.Rows(0)("start_date").ToString)), "")
                txtEndDate.Text = If((dt.Rows(0)("end_date") & "") <> "", AOCulture.gf_ApplyDateFormat(AOCulture.gf_ConvertToSystemDate(dt.Rows(0)("end_date").ToString)), "")

                ' A flag counts as set for any text other than "0" or "". A DBNull flag gives ""
                ' and leaves the box unchecked.
                If dt.Rows(0)("flag_active").ToString <> "0" And dt.Rows(0)("flag_active").ToString <> "" Then
                    chkActive.Checked = True
                Else
                    chkActive.Checked = False
                End If

                If dt.Rows(0)("flag_hourly_fee").ToString <> "0" And dt.Rows(0)("flag_hourly_fee").ToString <> "" Then
                    chkHourly.Checked = True
                Else
                    chkHourly.Checked = False
                End If

                If dt.Rows(0)("flag_hourly_cap").ToString <> "0" And dt.Rows(0)("flag_hourly_cap").ToString <> "" Then
                    chkCap.Checked = True
                Else
                    chkCap.Checked = False
                End If

                'Child Phase = A child phase doesn't permit the Hourly Fee, Capped Fee, Start/End Date editing and displays the parent phase name with no link.
                If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                    chkCap.Enabled = False
                    chkHourly.Enabled = False
                    txtParentPhase.Text = treeviewPhases.SelectedNode.Parent.Text
                    ' The parent id is taken from the database row. Only the parent's display text
                    ' comes from the tree.
                    hdnParentPhaseId.Value = dr("parent_id").ToString
                    txtStartDate.Enabled = False
                    txtEndDate.Enabled = False
                Else 'Root Phase
                    txtParentPhase.Text = "" 'Text should be blank
                    chkCap.Enabled = True
                    chkHourly.Enabled = True
                    txtStartDate.Enabled = True
                    txtEndDate.Enabled = True
                End If
            End If

            dt.Dispose()
            dr = Nothing

            ' Phases with child nodes in the tree hide the job code tree. A leaf phase shows it
            ' and refills it through fp_fillCheckList.
            If Me.treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                treeviewJobCodes.Visible = False
            Else
                treeviewJobCodes.Visible = True
                fp_fillCheckList()
            End If

            ' When the phase row exists, its node_has_children column overrides the tree-based
            ' visibility chosen above. When no row was found, the tree-based choice stands.
            If dt.Rows.Count > 0 AndAlso dt.Rows(0)("node_has_children").ToString = "1" Then
                treeviewJobCodes.Visible = False
            ElseIf dt.Rows.Count > 0 Then
                treeviewJobCodes.Visible = True
            End If

            ' This runs last, so a "0" at position 20 of the session security array disables these
            ' edit controls whatever the branches above set.
            If Session("ProjectSec")(20) = "0" Then
                txtPhaseDetails.Enabled = False
                txtBudgetHrs.Enabled = False
                chkCap.Enabled = False
                chkActive.Enabled = False
                chkHourly.Enabled = False
            End If
        Catch ex As Exception
            ' Any failure while loading shows one generic alert, registered as a startup script.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('Unable to load the phase details.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the employee in hdn_EmpId as a member of the project in Session("pid"). The bill rate
    ''' comes from the employee's HR record, and the member is placed after the current highest sort
    ''' order.
    ''' </summary>
    Protected Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Try
            Me.ViewState("EmpId") = hdn_EmpId.Value

            Dim project_member As New Project_member

            Dim strOlProjectId As String = Session("pid").ToString
            Dim strSQL As String
            Dim strProjectIdLiteral As String = strOlProjectId.Replace("'", "''")

            ' ISNULL makes a missing HR bill rate read as 0. Every query in this class is limited
            ' to ol_client_id 1.
            strSQL = "SELECT ISNULL(UH.bill_rate,0) From user_hr UH"
            strSQL = strSQL & " INNER JOIN user_table U  ON UH.user_hr_id = U.user_hr_id "
            strSQL = strSQL & " WHERE UH.ol_client_id=1"
            strSQL += " AND U.user_id = '" & Me.ViewState("EmpId").ToString.Replace("'", "''") & "' "

            Dim dt As New DataTable
            Dim cnGlobal = CType(Current.Session("cnGlobal"), SqlConnection)
            dt = mdlData.gf_GetDataTable2(cnGlobal, strSQL)

            strSQL = ""
            ' If the employee is already a member of this project, the handler exits without
            ' inserting and without any message.
            strSQL = "SELECT count(PM.project_member_id) FROM project_member PM " _
                    & " WHERE PM.ol_client_id = 1" _
                    & " AND PM.project_id = '" & strProjectIdLiteral & "'" _
                    & " AND PM.user_id = '" & hdn_EmpId.Value.Replace("'", "''") & "'"
            Dim strSortOrder As String = ""

            If CInt(mdlData.gf_ExecuteQueryScalar(strSQL, CType(Current.Session("cnGlobal"), SqlConnection))) > 0 Then
                Exit Sub
            End If

            ' Finds the highest member sort order in the project. No members yields "", which
            ' becomes 0, so the first member gets 1. If the maximum is 4, the new member gets 5.
            strSQL = "SELECT max(PM.sort_order) FROM project_member PM " _
                    & " WHERE PM.ol_client_id = 1" _
                    & " AND PM.project_id = '" & strProjectIdLiteral & "';"
            strSortOrder = mdlData.gf_ExecuteQueryScalar(strSQL, CType(Current.Session("cnGlobal"), SqlConnection))

            If strSortOrder = "" Then
                strSortOrder = 0
            End If


            ' Guid.Parse throws when the project id or the employee id is not a GUID. The empty
            ' Catch below then ends the handler with nothing inserted and no message.
            project_member.project_member_id = System.Guid.NewGuid
            project_member.project_id = Guid.Parse(strOlProjectId)
            project_member.user_id = System.Guid.Parse(hdn_EmpId.Value)
            project_member.flag_active = 1
            project_member.shuffle = 0
            ' Uses the HR rate when the rate query returned a row, and 0 otherwise.
            project_member.bill_rate = If(dt.Rows.Count > 0, dt.Rows(0).Item(0), 0)
            project_member.ol_client_id = 1

            project_member.sort_order = CDbl(strSortOrder) + 1

            project_member.Insert_project_member()

            ' After the insert, the member grid and the employee dropdown are both rebuilt, so the
            ' dropdown reflects the new membership.
            bindGrid()
            fp_fill_Employee_Dropdown()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Caches lookup lists in session state. Each row joins display text and id with " |. ", so a
    ''' consumer splits on that separator to get the id back. All exceptions are swallowed, so any
    ''' list after a failing query stays unset.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Try
            Dim strSQL As String = ""

            strSQL = "SELECT description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values WHERE vl_id='24';"
            Session("Project_Department_ajax") = mdlData.gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSQL, 0, 4, Session("MaximumRecords"), True)

            strSQL = ""
            strSQL = "SELECT description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values WHERE vl_id='11';"
            Session("Project_Country_ajax") = mdlData.gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSQL, 0, 4, Session("MaximumRecords"), True)

            strSQL = ""
            ' Originators include every user who is not deleted and not Terminated. The principal
            ' list also requires principal_flag and is_active, and the leader list requires
            ' is_active.
            strSQL = "SELECT clc_user_name + ' |. ' +  CAST(user_id AS VARCHAR(100))  as ID From user_table WHERE (is_deleted IS NULL OR is_deleted=0) AND status <> 'Terminated' ORDER BY clc_user_name;"
            Session("Project_Originator_ajax") = mdlData.gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSQL, 0, 4, Session("MaximumRecords"), True)

            strSQL = ""
            strSQL = "SELECT clc_user_name  + ' |. ' +  CAST(user_id AS VARCHAR(100))  as ID From user_table where principal_flag='1' AND is_active='1' AND (is_deleted IS NULL OR is_deleted=0) AND status <> 'Terminated' ORDER BY clc_user_name;"
            Session("Project_Principal_ajax") = mdlData.gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSQL, 0, 4, Session("MaximumRecords"), True)

            strSQL = ""
            strSQL = "SELECT clc_user_name  + ' |. ' +  CAST(user_id AS VARCHAR(100))  as ID From user_table WHERE is_active='1' AND (is_deleted IS NULL OR is_deleted=0) AND status <> 'Terminated' ORDER BY clc_user_name;"
            Session("Project_ProjectLeader_ajax") = mdlData.gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSQL, 0, 4, Session("MaximumRecords"), True)

            ' Unlike the lists above, this one is read with gf_GetDataTable2 and takes none of the
            ' extra paging and limit arguments.
            Session("ProjectTeams_Role") = mdlData.gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=4;")

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the active members of the preference team in hdn_TeamId into the project. Users who
    ''' are already project members are skipped. One Project_member object is reused, and each field
    ''' it inserts is reassigned for every row.
    ''' </summary>
    Protected Sub btnTeamOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTeamOk.Click
        Try
            Dim project_member As New Project_member

            Dim strOlProjectId As String = Session("pid").ToString
            Dim strSQL As String

            ' Null billing rates and approval flags become 0 in the query. Members are read in the
            ' team's sort order.
            strSQL = "SELECT PTM.pref_project_team_id, PTM.user_id,PTM.role_id,isnull(PTM.billing_rate,0)as billing_rate,PTM.flag_active, isnull(PTM.flag_approve_slips,0)as flag_approve_slips,PTM.sort_order FROM pref_project_team PT" &
                " INNER JOIN pref_project_team_member PTM ON PT.pref_project_team_id = PTM.pref_project_team_id" &
                " WHERE PT.pref_project_team_id = '" & hdn_TeamId.Value.Replace("'", "''") & "'" &
                " AND PT.ol_client_id = 1" &
                " AND PTM.flag_active = 1" &
                " ORDER BY PTM.sort_order;"

            Dim dt As New DataTable
            Dim i As Integer
            Dim cnGlobal = CType(Current.Session("cnGlobal"), SqlConnection)
            dt = mdlData.gf_GetDataTable2(cnGlobal, strSQL)

            For i = 0 To dt.Rows.Count - 1
                strSQL = ""
                strSQL = "SELECT count(PM.project_member_id) FROM project_member PM " _
                        & " WHERE PM.ol_client_id = 1" _
                        & " AND PM.project_id = '" & strOlProjectId.Replace("'", "''") & "'" _
                        & " AND PM.user_id = '" & dt.Rows(i).Item("user_id").ToString.Replace("'", "''") & "'"

                If CType(mdlData.gf_ExecuteQueryScalar(strSQL, CType(Current.Session("cnGlobal"), SqlConnection)), Integer) = 0 Then
                    project_member.project_member_id = System.Guid.NewGuid
                    project_member.project_id = Guid.Parse(strOlProjectId)
                    ' Team-added members keep their team id and the team's sort_order, rather than
                    ' being appended after the project's highest sort order as in btnOk_Click.
                    project_member.project_team_id = dt.Rows(i).Item("pref_project_team_id")
                    project_member.user_id = dt.Rows(i).Item("user_id")
                    project_member.flag_active = 1
                    project_member.flag_approve_slips = dt.Rows(i).Item("flag_approve_slips")
                    project_member.sort_order = dt.Rows(i).Item("sort_order")
                    project_member.shuffle = 0
                    If IsDBNull(dt.Rows(i).Item("billing_rate")) Then
                        project_member.bill_rate = 0
                    Else
                        project_member.bill_rate = dt.Rows(i).Item("billing_rate")
                    End If
                    strSQL = ""
                    ' The role is stored on the member as the description text from
                    ' value_lists_values, not as the role id.
                    strSQL = "SELECT description FROM value_lists_values WHERE vl_values_id='" & dt.Rows(i).Item("role_id").ToString.Replace("'", "''") & "' ;"
                    Dim roleDescription As String = mdlData.gf_ExecuteQueryScalar(strSQL, CType(Current.Session("cnGlobal"), SqlConnection))
                    project_member.member_role = roleDescription

                    project_member.ol_client_id = 1
                    project_member.Insert_project_member()


                End If
            Next

            ' The grid is rebound once, after the loop. If a row fails, members inserted before it
            ' remain, the grid is not rebound, and the alert is shown.
            bindGrid()

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('Unable to add all team members to the project.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates the bill rate of every member row in the grid data cached in
    ''' ViewState("vsGridDatasource"). Members that came from a team take the team member's
    ''' billing_rate; all others take their HR bill_rate.
    ''' </summary>
    Protected Sub btnupdaterates_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnupdaterates.Click
        Try
            Dim strOlProjectId As Guid = Guid.Parse(Session("pid").ToString)

            Dim project_member As New Project_member

            Dim dt As New DataTable
            Dim drv As Integer
            dt = CType(Me.ViewState("vsGridDatasource"), DataTable)

            Dim strBillRate As String

            ' When the cached table is missing or empty, nothing is updated and the grid is not
            ' rebound.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                For drv = 0 To dt.Rows.Count - 1
                    If dt.Rows(drv).Item("pref_project_team_id").ToString <> "" Then
                        strBillRate = mdlData.gf_ExecuteQueryScalar("SELECT isnull(PTM.billing_rate,0)as billing_rate FROM pref_project_team_member PTM " _
                                                                    & " WHERE PTM.ol_client_id = 1" _
                                                                    & " AND PTM.pref_project_team_id = '" & dt.Rows(drv).Item("pref_project_team_id").ToString.Replace("'", "''") & "'" _
                                                                    & " AND PTM.user_id = '" & dt.Rows(drv).Item("user_id").ToString.Replace("'", "''") & "'", CType(Current.Session("cnGlobal"), SqlConnection))
                        ' Only the member id and bill rate are assigned on the reused object
                        ' before Update_project_member is called with that id.
                        project_member.project_member_id = Guid.Parse(dt.Rows(drv).Item("project_member_id").ToString)
                        project_member.bill_rate = strBillRate
                        project_member.Update_project_member(dt.Rows(drv).Item("project_member_id"))
                    Else
                        strBillRate = mdlData.gf_ExecuteQueryScalar("SELECT isnull(UH.bill_rate,0) as bill_rate FROM user_hr UH" _
                                                                    & " INNER JOIN [user_table] U" _
                                                                    & " ON UH.user_hr_id = U.user_hr_id" _
                                                                    & " WHERE UH.ol_client_id = 1" _
                                                                    & " AND U.user_id = '" & dt.Rows(drv).Item("user_id").ToString.Replace("'", "''") & "'", CType(Current.Session("cnGlobal"), SqlConnection))
                        project_member.project_member_id = Guid.Parse(dt.Rows(drv).Item("project_member_id").ToString)
                        project_member.bill_rate = strBillRate
                        project_member.Update_project_member(dt.Rows(drv).Item("project_member_id"))
                    End If
                Next
                bindGrid()
            End If

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('Unable to update all member rates.');", True)
        End Try
    End Sub
    Protected Sub btnBillingClient_Click(sender As Object, e As EventArgs) Handles btnBillingClient.Click
    End Sub

    ''' <summary>
    ''' Saves the project without renaming the documents folder.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_UpdateProject()
    End Sub

    ''' <summary>The number changed and the user has the project's documents folder renamed with it.</summary>
    Protected Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        fp_UpdateProjectFolder()
    End Sub

    ''' <summary>The number changed and the documents folder keeps its name.</summary>
    Protected Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        fp_UpdateProject()
    End Sub

    ''' <summary>
    ''' Passes "Active". fp_ActiveInactiveTeam also handles "InActive".
    ''' </summary>
    Protected Sub btnActive_Click(sender As Object, e As EventArgs) Handles btnActive.Click
        fp_ActiveInactiveTeam("Active")
    End Sub

    Protected Sub lnkbtnSaveJobcodes_Click(sender As Object, e As EventArgs) Handles lnkbtnSaveJobcodes.Click
        update_JobCodes()
    End Sub

    ''' <summary>
    ''' Sets flag_active on every project member whose id is listed in hdnActiveInactive, separated
    ''' by "^". Empty entries are skipped, so "a^b^" updates a and b. A Type other than "Active" or
    ''' "InActive" leaves ActiveInactive at 0.
    ''' </summary>
    Private Sub fp_ActiveInactiveTeam(Type As String)
        Dim project_member As Project_member
        Dim ActiveInactive As Integer
        Try

            project_member = New Project_member 'Create Instance of business object

            If Type = "Active" Then
                ActiveInactive = 1
            ElseIf Type = "InActive" Then
                ActiveInactive = 0
            End If

            Dim MakeActive_InactiveArray As String() = hdnActiveInactive.Value.Split("^")
            Dim i As Integer
            For i = 0 To MakeActive_InactiveArray.Length - 1
                If MakeActive_InactiveArray(i) = "" Then
                    Continue For
                End If
                project_member.flag_active = ActiveInactive
                ' A malformed id throws here. Updates already made are kept, the grid is not
                ' rebound, and the empty Catch shows no message.
                project_member.project_member_id = Guid.Parse(MakeActive_InactiveArray(i))
                project_member.Update_project_member(project_member.project_member_id)

            Next i
            ' The grid is rebound in either branch, including when the list held only an empty
            ' entry.
            If MakeActive_InactiveArray.Length <= 1 And MakeActive_InactiveArray(0) = "" Then
                bindGrid()
            Else
                bindGrid()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the edited phase through update_Phases.
    ''' </summary>
    Protected Sub lnkbtnSavePhases_Click(sender As Object, e As EventArgs) Handles lnkbtnSavePhases.Click
        update_Phases()
    End Sub

    ''' <summary>
    ''' Deletes the selected phase unless slips use it. Parent budget hours are then updated from
    ''' the node, which is still held in memory, and the tree is rebuilt with the first root node
    ''' selected.
    ''' </summary>
    Protected Sub lnkbtnDeletePhases_Click(sender As Object, e As EventArgs) Handles lnkbtnDeletePhases.Click
        Try
            If Me.treeviewPhases.SelectedNode Is Nothing Then
                Exit Sub
            End If

            Dim obj As New project_phase

            ' The slip check runs before any deletion, so a phase in use is left untouched and
            ' only the alert is shown.
            If project_phase.validateIfPhasehasSlips(treeviewPhases.SelectedNode.Value) Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('This phase cannot be deleted as it is in use by the slips for this project.');", True)
                Exit Sub
            End If

            obj.delete_PhasesTasksCodes(treeviewPhases.SelectedNode.Value)
            'Update BudgetHRs 
            fp_updateParentBudgetedHRS(treeviewPhases.SelectedNode)

            fp_ClearControls()
            ' Template phases are reloaded first. The tree is cleared and repopulated only if it
            ' currently has nodes. After that, the change handler is called directly, with Nothing
            ' arguments, to refill the panel for the new selection.
            LoadTemplatePhases()
            If treeviewPhases.Nodes.Count > 0 Then
                treeviewPhases.Nodes.Clear()
                fp_PopulateRootLevel()
                treeviewPhases.Nodes(0).Selected = True 'Select the root level first node
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
            End If


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected job code only if neither it nor any of its child nodes is used by
    ''' slips. A slip on a child, or on the node itself in the later check, jumps straight to the
    ''' alert through GoTo FinalLine.
    ''' </summary>
    Protected Sub lnkbtnDeleteJobcodes_Click(sender As Object, e As EventArgs) Handles lnkbtnDeleteJobcodes.Click

        Try
            If Me.treeviewJobCodes.SelectedNode Is Nothing Then
                Exit Sub
            End If

            Dim flagJobCodeExists As Boolean
            If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
                If phase_JobcodeHasSlip(treeviewJobCodes.SelectedNode.Value, "Jobcode", treeviewJobCodes.SelectedNode) = False Then
                    flagJobCodeExists = False
                Else
                    flagJobCodeExists = True
                End If
            End If


            ' The loop stops at the first child that has slips. An earlier child without slips
            ' does not clear a later positive result.
            For Each item As TreeNode In Me.treeviewJobCodes.SelectedNode.ChildNodes
                If phase_JobcodeHasSlip(item.Value, "Jobcode", item) = False Then
                    flagJobCodeExists = False
                Else
                    flagJobCodeExists = True
                    GoTo FinalLine
                End If
            Next


            If phase_JobcodeHasSlip(treeviewJobCodes.SelectedNode.Value, "Jobcode", treeviewJobCodes.SelectedNode) = False Then
                flagJobCodeExists = False
            Else
                flagJobCodeExists = True
                GoTo FinalLine
            End If


            ' delete_JobCodes runs only when the final check on the selected node found no slips.
            If flagJobCodeExists = False Then
                delete_JobCodes()
            Else
' This label sits inside the Else branch so that both GoTo jumps land on the same alert without
' running the delete.
FinalLine:      ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('This Job code cannot be deleted as it is in use by the slips for this project.');", True)
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the parent phase through clear_Phase_Parent.
    ''' </summary>
    Protected Sub cmdClearPhaseParent_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClearPhaseParent.Click
        clear_Phase_Parent()
    End Sub
End Class


' Manages a project's phase tree. A TreeView is built from project_phase rows one level at a time
' as nodes are expanded, and the user can add root or child phases, edit the selected phase,
' detach it from its parent, or delete it together with its loaded descendants. Each change writes
' to the database on the session connection cnGlobal, through the project_phase helpers or direct
' SQL. The tree is then cleared, rebuilt from the root, and a node is reselected by its value
' path, which is made of phase GUIDs joined by "/". Edits push flag values down to loaded child
' phases and roll budget hours up the parent chain, while PreRender builds the confirm prompts and
' client-side click handlers from the current selection and the ProjectSec session flags.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs at PreRender, after the postback's click handlers, so the confirm texts reflect the
    ''' selection those handlers left behind. Any exception, such as a missing ProjectSec session
    ''' value, is swallowed and ends the setup, so attributes after the failing step are not added.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        gf_ApplyFormat(AOCulture.Format.AOCurrency, txtBillRate)
        gf_ApplyFormat(AOCulture.Format.AODate, Me.txtStartDate, Me.txtEndDate)
        Try
            fp_AddAttributes()

            Dim strMsgDelBox As String

            If treeviewJobCodes.SelectedNode IsNot Nothing Then

                ' The job code prompt warns about sub-codes only when the selected node currently
                ' has child nodes in the tree. With no selection, or with a leaf selected, the
                ' plain prompt is used.
                If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                    strMsgDelBox = "Are you sure you want to delete this job code and all the sub-codes?"
                Else
                    strMsgDelBox = "Are you sure you want to delete this job code?"
                End If
            Else
                strMsgDelBox = "Are you sure you want to delete this job code?"
            End If
            ' The handler returns the confirm result, so choosing Cancel in the browser stops the
            ' postback of the delete button.
            btnDeleteJobcodes.Attributes.Add("OnClick", "return confirm('" & strMsgDelBox & "');")

            ' The phase prompt starts as the plain text and is widened only for a selected phase
            ' that has child nodes.
            strMsgDelBox = "Are you sure you want to delete this phase?"
            If treeviewPhases.SelectedNode IsNot Nothing Then
                If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                    strMsgDelBox = "Are you sure you want to delete this phase and all the sub-phases?"
                End If
            End If

            imgbtnDeletePhases.Attributes.Add("OnClick", "return confirm('" & strMsgDelBox & "');")

            btnCancel.Attributes.Add("onclick", "javascript:document.getElementById('pnlAssignEmployee').style.display='none';return false;")
            ' ViewState("contactId") is written straight into the URL, so the billing-client
            ' button navigates the parent window on the client without a postback.
            btnBillingClient.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & ViewState("contactId") & "'; return false;")
            ' Each ProjectSec check reads a single character of the session value. "1" or "0" then
            ' picks between the working client action and ShowSecurityMessage, or disables a
            ' control.
            If Session("ProjectSec")(26) = "1" Then
                btnReassign.Attributes.Add("onclick", "javascript: parent.window.location = '../Search/ContactSearch.aspx?Page=Project&LogPage=Project&_setTab=ProjectDetails&AssignContact=y&requestFrom=../Project/ProjectDetailView.aspx&ContactId=" & ViewState("contactId") & "'; return false;")
            Else
                btnReassign.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Reassign Contact with Bills','Projects'); return false;")
            End If
            If Session("ProjectSec")(17) = "0" Then
                divProjectDetail.Enabled = False
            End If

            If Session("ProjectSec")(24) = "0" Then
                btnupdaterates.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Team - Edit Billing Rates','Projects');return false;")
            Else
                ' The backslash escapes the apostrophe inside the single-quoted JavaScript string.
                btnupdaterates.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to update all project team member\'s billing rates with their rates defined in preferences?');")
            End If
            If Session("ProjectSec")(6) = "0" Then
                ' Assigning False to the hidden field stores the text "False", which is what
                ' client script reads.
                hdnCanAssignTeam.Value = False
            End If
            If Session("ProjectSec")(21) = "0" Then
                txtPrjNo.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the phase template dropdown with template phases of the current project type that this
    ''' project has not yet taken, ordered by parent_id and then sort_order. An empty or failed
    ''' query leaves the list cleared.
    ''' </summary>
    Private Sub LoadTemplatePhases()
        Try
            Dim strSqlStatement As String
            Dim dt As DataTable
            ' Rows whose pref_phase_id is NULL are excluded from the subquery. Without that, NOT
            ' IN would match nothing once any project phase had a NULL template id.
            strSqlStatement = "SELECT description,pref_phase_id FROM pref_phases WHERE pref_phase_id NOT IN(SELECT pref_phase_id FROM project_phase WHERE project_id='" & Session("pid") & "'" & " AND pref_phase_id IS NOT NULL)  and pref_project_types_id='" & hdnProjectTypeId.Value.Replace("'", "''") & "' " & " ORDER BY parent_id, sort_order asc;"
            dt = New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), strSqlStatement)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                ' A synthetic "All" row is inserted at index 0 with Guid.Empty as its value.
                ' Column 1 is pref_phase_id and column 0 is description, in the SELECT order.
                Dim dr As DataRow = dt.NewRow
                dr(1) = Guid.Empty
                dr(0) = "All"
                dt.Rows.InsertAt(dr, 0)
                ddlprojectPhase.DataSource = dt
                ddlprojectPhase.DataTextField = "description"
                ddlprojectPhase.DataValueField = "pref_phase_id"
                ddlprojectPhase.DataBind()
            Else
                ddlprojectPhase.Items.Clear()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lists the parentless template job codes of the project type that the project does not
    ''' already use, in sort_order, with the same leading "All" entry as the phase dropdown.
    ''' </summary>
    Private Sub LoadTemplateJobcodes()
        Try
            Dim strSqlStatement As String = ""
            Dim dt As DataTable
            strSqlStatement = "SELECT PJC.description,PJC.pref_job_code_id " & _
                    "FROM pref_job_codes PJC " & _
                    "WHERE PJC.ol_client_id = 1 " & _
                    "AND " & _
                    "(" & _
                        "PJC.parent_id IS NULL OR PJC.parent_id = '00000000-0000-0000-0000-000000000000'" & _
                    ") " & _
                    "AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "' " & _
                    "AND PJC.pref_job_code_id NOT IN " & _
                    "(SELECT P.pref_job_code_id FROM project_job_code P " & _
                        "WHERE P.ol_client_id = 1 AND P.project_id = '" & Session("pid") & "' " & _
                     " AND  pref_job_code_id IS NOT NULL" & _
                     ") " & _
                    "ORDER BY PJC.sort_order ASC;"

            dt = New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), strSqlStatement)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The list is cleared before binding, so template codes from an earlier call do
                ' not remain next to the new rows.
                listJobcodes.Items.Clear()

                Dim dr As DataRow = dt.NewRow
                dr(1) = Guid.Empty
                dr(0) = "All"
                dt.Rows.InsertAt(dr, 0)

                listJobcodes.DataSource = dt
                listJobcodes.DataTextField = "description"
                listJobcodes.DataValueField = "pref_job_code_id"
                listJobcodes.DataBind()

            Else
                listJobcodes.Items.Clear()

            End If
        Catch ex As Exception
        End Try
    End Sub
    ' Add Child Phase
    Protected Sub cmdAddChild_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdAddChild.Click
        ' Adds a placeholder child under the selected phase and marks the parent as having
        ' children. The tree is then rebuilt with the parent reselected and its ancestors
        ' expanded. Nothing happens when no phase is selected.
        Try
            If treeviewPhases.SelectedNode IsNot Nothing Then

                ' The selected node's Value is its own phase GUID, which becomes the new row's
                ' parent_id. ValuePath is the full slash path used to find the parent again after
                ' the rebuild.
                Dim lsValuePathParent As String = treeviewPhases.SelectedNode.Value
                Dim lsValuePath As String = treeviewPhases.SelectedNode.ValuePath
                Dim dbPhase As New project_phase
                Dim strMaxSortOrder As String
                dbPhase.project_id = Guid.Parse(Session("pid"))
                dbPhase.project_phase_id = Guid.NewGuid
                dbPhase.ol_client_id = Session("gs_ol_client").ToString()
                dbPhase.parent_id = Guid.Parse(lsValuePathParent)
                strMaxSortOrder = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & dbPhase.project_id.ToString & "' AND parent_id='" & dbPhase.parent_id.ToString & "';", HttpContext.Current.Session.Item("cnGlobal"))
                ' The new child goes after its siblings. For example, with siblings at sort_order
                ' 1..3 the scalar is "3" and the child gets 4. An empty result, meaning no
                ' siblings yet, starts the order at 1.
                If strMaxSortOrder = "" Then
                    dbPhase.sort_order = 1
                Else
                    dbPhase.sort_order = CShort(CInt(strMaxSortOrder) + 1)
                End If
                dbPhase.phase_name = "Edit Description"
                dbPhase.flag_active = 0
                dbPhase.flag_hourly_cap = 0
                dbPhase.flag_hourly_fee = 0
                dbPhase.flag_show_on_invoice = 1
                dbPhase.parent_id = Guid.Parse(lsValuePathParent)
                dbPhase.Insert_project_phase(True)

                ' Only node_has_children is set on this helper object, and it is applied to the
                ' parent row's id.
                Dim dbPhaseParent As New project_phase With {.node_has_children = 1}
                dbPhaseParent.Update_project_phase(dbPhase.parent_id, False)

                treeviewPhases.Nodes.Clear()
                fp_PopulateRootLevel()
                ' Passing False makes fp_SelectNode expand every ancestor of the parent path
                ' first, so the parent's node exists in the rebuilt tree when it is looked up.
                fp_SelectNode(lsValuePath, False)
                ' The selection handler is called directly because setting Selected in code does
                ' not raise SelectedNodeChanged.
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With pIsParent False, each ancestor is expanded from the root down by growing the first
    ''' array slot into a longer path. For example, "A/B/C" expands "A", then "A/B", and then
    ''' selects "A/B/C". If an ancestor cannot be found, FindNode returns Nothing, and the exception
    ''' on Expand ends the method without selecting anything.
    ''' </summary>
    Public Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)

        Try
            If Not pIsParent Then
                Dim lsValuePathArray() As String = lsValuePath.Split("/")
                For iCount As Integer = 0 To lsValuePathArray.Length - 2
                    treeviewPhases.FindNode(lsValuePathArray(0)).Expand()
                    lsValuePathArray(0) += "/" & lsValuePathArray(iCount + 1)
                Next
            End If

            Dim nodeToSelect As TreeNode = treeviewPhases.FindNode(lsValuePath)

            If nodeToSelect IsNot Nothing Then
                nodeToSelect.Selected = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a placeholder root phase after the existing root phases, rebuilds the tree and selects
    ''' the new node by its GUID. A single GUID is a valid value path at root level.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdAddRoot.Click
        Try

            Dim dbPhase As New project_phase
            Dim string_phase As String
            Dim strMaxSortOrder As String
            dbPhase.project_id = Guid.Parse(Session("pid"))
            dbPhase.project_phase_id = Guid.NewGuid
            dbPhase.ol_client_id = Session("gs_ol_client").ToString()
            ' parent_id is never assigned on this object, so the sibling query takes the maximum
            ' over rows whose parent is NULL or equal to that property's default string form.
            strMaxSortOrder = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & dbPhase.project_id.ToString & "' AND (parent_id IS NULL OR parent_id='" & dbPhase.parent_id.ToString & "');", HttpContext.Current.Session.Item("cnGlobal"))
            If strMaxSortOrder = "" Then
                dbPhase.sort_order = 1
            Else
                dbPhase.sort_order = CShort(CInt(strMaxSortOrder) + 1)
            End If
            dbPhase.phase_name = "Edit Description"
            dbPhase.flag_active = 0
            dbPhase.flag_hourly_cap = 0
            dbPhase.flag_hourly_fee = 0
            dbPhase.flag_show_on_invoice = 1
            dbPhase.Insert_project_phase(True)

            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            string_phase = dbPhase.project_phase_id.ToString
            ' If the new node is not found, the exception ends the handler, and the selection
            ' change does not run.
            treeviewPhases.FindNode(string_phase).Selected = True
            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As Exception
        End Try


    End Sub

    Protected Sub imgbtnSavePhases_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgbtnSavePhases.Click
        update_Phases()
    End Sub

    ''' <summary>
    ''' Saves the edited fields of the selected phase. The same step cascades hourly and cap flags
    ''' to loaded descendants, updates the cached phase name on time entries, re-totals ancestor
    ''' budget hours and removes unchecked job code links. The tree is then rebuilt and the same
    ''' path reselected. Any exception shows the client alert instead of the success message.
    ''' </summary>
    Private Sub update_Phases()
        Dim dbPhase As project_phase
        Dim tempPhaseString As String
        Dim string_phase As String
        Try
            If treeviewPhases.SelectedNode Is Nothing Then
                Return
            End If
            Dim lsValuePath As String = treeviewPhases.SelectedNode.ValuePath
            ' Depth 0 means a root phase. It is passed later as pIsParent, so only non-root paths
            ' get their ancestors expanded when reselecting.
            Dim isRoot As Boolean = treeviewPhases.SelectedNode.Depth = 0

            Dim node As TreeNode
            node = treeviewPhases.SelectedNode
            string_phase = node.Value


            dbPhase = New project_phase
            dbPhase.project_phase_id = Guid.Parse(string_phase)
            dbPhase.phase_name = txtPhaseDetails.Text
            ' Non-numeric budget text, including blank, is stored as 0.0, not rejected.
            If IsNumeric(txtBudgetHrs.Text.Trim) Then
                dbPhase.budget_hours = txtBudgetHrs.Text.Trim
            Else
                dbPhase.budget_hours = 0.0
            End If
            ' Blank date boxes leave start_date and end_date unassigned on the object. CDate
            ' parses with the current culture.
            If txtStartDate.Text <> "" Then
                dbPhase.start_date = CDate(txtStartDate.Text)
            End If
            If txtEndDate.Text <> "" Then
                dbPhase.end_date = CDate(txtEndDate.Text)
            End If
            ' In VB, CInt(True) is -1, so Math.Abs turns a checked box into 1 and an unchecked box
            ' into 0.
            dbPhase.flag_hourly_cap = Math.Abs(CInt(chkCap.Checked))
            dbPhase.flag_active = Math.Abs(CInt(chkActive.Checked))
            dbPhase.flag_hourly_fee = Math.Abs(CInt(chkHourly.Checked))

            ' The flag cascade and the node_has_children = 1 update happen only when the node has
            ' child nodes loaded in the tree.
            If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then

                'set the flag cap value for the children
                updatePhaseFlagCap(treeviewPhases.SelectedNode)

                tempPhaseString = "Update project_phase SET node_has_children = 1 WHERE project_phase_id ='" & dbPhase.project_phase_id.ToString & "'"
                gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), tempPhaseString)

            End If

            dbPhase.Update_project_phase(Guid.Parse(string_phase), True)


            ' Entries in time_expense hold their own copy of the phase name, so the trimmed name
            ' is written to them. Quotes are doubled, so O'Neil becomes O''Neil in the SQL
            ' literal.
            tempPhaseString = "Update time_expense SET clc_display_phasename = '" & txtPhaseDetails.Text.Trim.Replace("'", "''") & "' WHERE phase_id ='" & dbPhase.project_phase_id.ToString & "'"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), tempPhaseString)

            If Not treeviewPhases.SelectedNode.Parent Is Nothing Then
                ' Runs after the phase's own update, so the recomputed parent sum includes the new
                ' budget hours.
                fp_updateParentBudgetedHRS(treeviewPhases.SelectedNode)
            End If


            Dim phaseJobcode As New project_phase_job_code
            Dim drow As DataGridItem
            For intRow = 0 To gridCheckList.Items.Count - 1
                drow = gridCheckList.Items(intRow)
                ' DataGrid renders an empty cell as "&nbsp;". Only rows that already have a link
                ' id and are unchecked get their phase–job code link deleted.
                If drow.Cells(0).Text & "" <> "&nbsp;" And drow.Cells(0).Text & "" <> "" AndAlso Not CType(drow.FindControl("chkAssignedFlag"), CheckBox).Checked Then
                    phaseJobcode.Delete_project_phase_job_code(Guid.Parse(drow.Cells(0).Text & ""), "")
                ElseIf drow.Cells(0).Text & "" = "&nbsp;" Or drow.Cells(0).Text & "" = "" Then
                    If CType(drow.FindControl("chkAssignedFlag"), CheckBox).Checked Then
                    End If
                End If
            Next
            treeviewPhases.Nodes.Clear()    'avoiding Duplicates. 
            fp_PopulateRootLevel()
            fp_SelectNode(lsValuePath, isRoot)

            ' RegisterClientScriptBlock keys the script by type and name, so registering the same
            ' key twice in one request emits the script only once.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project phase updated successfully.','MID'); </script>")

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Error Message", "<script language=Javascript> alert('Project phase could not be updated. Please check the values entered and try again.'); </script>")
        End Try
    End Sub


    ''' <summary>
    ''' Rolls budget hours up the ancestor chain. The parent's budget_hours and clc_budget_hours are
    ''' both set to the sum of its children's budget_hours, and the same is then done for the
    ''' parent's parent, up to the root. For example, children with 10 and 5.5 hours give the parent
    ''' 15.5.
    ''' </summary>
    Private Sub fp_updateParentBudgetedHRS(ByVal tv As TreeNode)
        Try
            If tv.Parent Is Nothing Then
                Exit Sub
            End If
            Dim previous_phase As String = tv.Parent.Value
            Dim dbPhase As New project_phase
            Dim temp_budget As Double

            Dim tmp_query_budget As String

            tmp_query_budget = "SELECT SUM(budget_hours) as budget_hours FROM  project_phase " & " WHERE parent_id = '" & previous_phase & "';"

            temp_budget = gf_ExecuteQueryScalar(tmp_query_budget, HttpContext.Current.Session.Item("cnGlobal"))


            ' Invariant culture keeps the decimal point as "." in the SQL text. Under a
            ' comma-decimal culture, 15.5 would otherwise be written as "15,5".
            tmp_query_budget = "UPDATE project_phase SET budget_hours=" & temp_budget.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",clc_budget_hours=" & temp_budget.ToString(System.Globalization.CultureInfo.InvariantCulture) & " WHERE project_phase_id = '" & previous_phase & "';"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), tmp_query_budget)
            If tv.Parent IsNot Nothing Then
                fp_updateParentBudgetedHRS(tv.Parent)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Walks the loaded descendants depth-first and writes each one's hourly-fee flag from
    ''' chkHourly and its cap flag from chkCap. One helper object is reused, with only the id
    ''' changing per node. Children that were never expanded in the tree have no ChildNodes, so they
    ''' are not reached.
    ''' </summary>
    Private Sub updatePhaseFlagCap(ByVal Pnode As TreeNode)
        Dim dbPhase As New project_phase
        Try
            For Each node As TreeNode In Pnode.ChildNodes

                If chkHourly.Checked Then
                    dbPhase.flag_hourly_fee = Math.Abs(CInt(chkHourly.Checked))
                Else
                    dbPhase.flag_hourly_fee = 0
                    dbPhase.flag_hourly_cap = 0
                End If
                ' This check runs after the hourly branch, so a checked cap box sets the cap to 1
                ' even when the hourly box is unchecked.
                If chkCap.Checked Then

                    dbPhase.flag_hourly_cap = Math.Abs(CInt(chkCap.Checked))
                Else
                    dbPhase.flag_hourly_cap = 0
                End If
                'update node 
                dbPhase.project_phase_id = Guid.Parse(node.Value)
                dbPhase.Update_project_phase(Guid.Parse(node.Value), False)
                updatePhaseFlagCap(node)    'check for children
            Next
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Makes the selected phase a root by setting its parent_id to NULL. It returns early when
    ''' txtParentPhase is blank or no node is selected. Afterwards it rebuilds the tree and clears
    ''' txtParentPhase.
    ''' </summary>
    Private Sub clear_Phase_Parent()
        Try
            If txtParentPhase.Text = "" Then
                Return
            End If
            If treeviewPhases.SelectedNode Is Nothing Then
                Return
            End If
            Dim node As TreeNode
            node = treeviewPhases.SelectedNode
            Dim string_phase As String
            Dim tempPhaseString As String
            Dim string_hasChildren As String
            string_phase = node.Value

            Dim dbPhase As New project_phase
            dbPhase.project_phase_id = Guid.Parse(string_phase)
            dbPhase.phase_name = txtPhaseDetails.Text
            dbPhase.parent_id = Nothing
            ' A nonzero Integer converts to True, so any loaded child count keeps
            ' node_has_children at 1. Otherwise the column is set to NULL.
            If treeviewPhases.SelectedNode.ChildNodes.Count Then
                string_hasChildren = CStr(1)
            Else
                string_hasChildren = "NULL"
            End If
            tempPhaseString = "UPDATE project_phase SET parent_id= NULL,node_has_children=" & string_hasChildren & " WHERE project_phase_id = '" & string_phase & "';"
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), tempPhaseString)
            If Not treeviewPhases.SelectedNode.Parent Is Nothing Then
                ' The old parent's child count still includes the node being moved. A count above
                ' 1 means at least one child remains, so the flag stays 1. For example, 2 children
                ' leave 1 behind.
                If treeviewPhases.SelectedNode.Parent.ChildNodes.Count > 1 Then
                    string_hasChildren = CStr(1)
                Else
                    string_hasChildren = "NULL"
                End If
                tempPhaseString = "UPDATE project_phase SET node_has_children=" & string_hasChildren & " WHERE project_phase_id = '" & treeviewPhases.SelectedNode.Parent.Value & "';"
                gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), tempPhaseString)
            End If
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            txtParentPhase.Text = ""

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads only the root level, which is the phases of the session project with no parent, in
    ''' sort_order. Deeper levels load through TreeNodePopulate. The project id goes in as a typed
    ''' GUID parameter, so a non-GUID pid throws and leaves the tree empty.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()
        Try
            ' Only phases of this project with no parent form the root level; childnodecount feeds
            ' PopulateOnDemand.
            Dim cmd As New SqlCommand("SELECT project_phase_id, phase_name, (SELECT COUNT(*) FROM project_phase WHERE parent_id = PP.project_phase_id) childnodecount " & _
                "FROM project_phase PP WHERE PP.parent_id IS NULL AND PP.project_id = @project_id ORDER BY sort_order ASC", _
                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(Session("pid").ToString)
            fp_PopulatePhaseNodes(cmd, treeviewPhases.Nodes)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the direct children of one phase, in sort_order, into that node's ChildNodes. It is
    ''' called when a PopulateOnDemand node is expanded for the first time.
    ''' </summary>
    Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Try
            Dim cmd As New SqlCommand("SELECT project_phase_id, phase_name, (SELECT COUNT(*) FROM project_phase WHERE parent_id = PP.project_phase_id) childnodecount " & _
                "FROM project_phase PP WHERE PP.parent_id = @parent_id ORDER BY sort_order ASC", _
                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.Add(New SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(pParent_id)
            fp_PopulatePhaseNodes(cmd, pParentNode.ChildNodes)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds one node per phase the command returns: text the phase name, value its id.
    ''' </summary>
    Private Sub fp_PopulatePhaseNodes(ByVal cmd As SqlCommand, ByVal nodes As TreeNodeCollection)
        Dim dt As New DataTable
        Dim da As New SqlDataAdapter(cmd)
        ' SqlDataAdapter.Fill opens a closed connection itself and closes it again afterwards.
        da.Fill(dt)
        For Each dr As DataRow In dt.Rows
            Dim tn As New TreeNode
            tn.Text = dr("phase_name").ToString()
            tn.Value = dr("project_phase_id").ToString()
            ' SelectExpand makes a click both select the node and expand it, which triggers the
            ' lazy load of its children.
            tn.SelectAction = TreeNodeSelectAction.SelectExpand
            nodes.Add(tn)
            ' Only phases with at least one child row are set to populate on demand, so leaves
            ' show no expand control.
            tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
        Next
    End Sub

    ''' <summary>
    ''' Fires when an unpopulated on-demand node is expanded. e.Node.Value is that phase's GUID.
    ''' </summary>
    Private Sub TreeView1_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles treeviewPhases.TreeNodePopulate

        fp_PopulateSubLevel(e.Node.Value, e.Node)

    End Sub

    Protected Sub imgbtnDeletePhases_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgbtnDeletePhases.Click
        delete_Phases()
    End Sub

    ''' <summary>
    ''' Deletes the selected phase and its tasks, then the loaded descendants one by one. It clears
    ''' the parent's child flag if the database shows no children left, removes the node from the
    ''' tree and reloads the template list, which can now offer the freed template again. On failure
    ''' the tree is rebuilt from the database and an alert is shown.
    ''' </summary>
    Private Sub delete_Phases()
        Try
            If treeviewPhases.SelectedNode Is Nothing Then
                Return
            End If
            Dim dbPhase As New project_phase
            Dim dbTask As New project_task
            Dim TempNode1 As TreeNode
            dbPhase.Delete_project_phase(Guid.Parse(treeviewPhases.SelectedNode.Value), True)
            ' Delete all Phase Tasks for this Phase
            dbTask.Delete_project_phase_tasks(Guid.Parse(treeviewPhases.SelectedNode.Value))

            Dim SelectedNode As TreeNode
            SelectedNode = treeviewPhases.SelectedNode
            If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                ' Selecting each child lets fp_FindChildren reach that child's subtree through
                ' treeviewPhases.SelectedNode.
                For Each TempNode1 In treeviewPhases.SelectedNode.ChildNodes
                    TempNode1.Selected = True
                    fp_DeletePhase(TempNode1.Value)
                    fp_FindChildren()
                Next TempNode1

            End If
            ' The recursion moves the selection deep into the subtree, so the originally selected
            ' node is reselected before its parent is inspected.
            SelectedNode.Selected = True
            If Not treeviewPhases.SelectedNode.Parent Is Nothing Then
                ' The count comes from the database after the deletes, not from the tree. With
                ' zero rows left, the parent's node_has_children is set to 0.
                Dim lngPhaseRecordCount As Integer = gf_ExecuteQueryScalar("SELECT COUNT(project_phase_id) FROM project_phase WHERE parent_id='" & treeviewPhases.SelectedNode.Parent.Value & "'", HttpContext.Current.Session.Item("cnGlobal"))
                If lngPhaseRecordCount = 0 Then
                    Dim dbPhase2 As New project_phase With {.node_has_children = 0}

                    dbPhase2.Update_project_phase(Guid.Parse(treeviewPhases.SelectedNode.Parent.Value), False)
                End If
            End If

            TempNode1 = treeviewPhases.SelectedNode
            ' Root nodes live in the TreeView's Nodes collection and deeper nodes in their
            ' parent's ChildNodes, so removal depends on Depth.
            If TempNode1.Depth = 0 Then
                treeviewPhases.Nodes.Remove(TempNode1)
            Else
                TempNode1.Parent.ChildNodes.Remove(TempNode1)
            End If
            fp_ClearControls()
            LoadTemplatePhases()
            If treeviewPhases.Nodes.Count > 0 Then
                ' After a delete, the first root is selected and its details are loaded when any
                ' roots remain.
                treeviewPhases.Nodes(0).Selected = True
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
            End If

        Catch ex As Exception
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Error Message", "<script language=Javascript> alert('Project phase could not be deleted completely. Please review the phases and try again.'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive helper for delete_Phases. It deletes every loaded child of the currently selected
    ''' node, selecting each child before descending so the next level is read through SelectedNode.
    ''' </summary>
    Private Sub fp_FindChildren()
        Try
            For Each tnChildNode In treeviewPhases.SelectedNode.ChildNodes
                tnChildNode.Selected = True
                fp_DeletePhase(tnChildNode.Value)
                fp_FindChildren()
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one phase row by GUID. Errors are caught here, so one failed delete does not stop
    ''' the caller's loop over siblings.
    ''' </summary>
    Private Sub fp_DeletePhase(ByVal pPhaseId As String)
        Try
            Dim dbphase As New project_phase

            dbphase.Delete_project_phase(Guid.Parse(pPhaseId), True)

        Catch ex As Exception
        End Try


    End Sub


    ''' <summary>
    ''' Deletes one project job code row by GUID, passing an empty string as the second argument.
    ''' </summary>
    Private Sub fp_DeleteJobCode(ByVal pJobcodeId As String)

        Try
            Dim udtProjJobcode As New project_job_code
            udtProjJobcode.Delete_project_job_code(Guid.Parse(pJobcodeId), "")
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Walks the loaded children of the selected job code node depth-first. For each child it
    ''' deletes the job code and its link to the phase selected in treeviewPhases, and for children
    ''' with sub-nodes it makes the extra call with Guid.Empty. A phase must be selected, or the
    ''' first Guid.Parse throws and the walk ends.
    ''' </summary>
    Private Sub fp_FindJobcodeChildren()
        Try
            For Each tnChildNode In treeviewJobCodes.SelectedNode.ChildNodes
                tnChildNode.Selected = True
                ' Expanding each child before recursing makes its sub-codes available as
                ' ChildNodes for the next level.
                tnChildNode.Expanded = True
                fp_DeleteJobCode(tnChildNode.Value)

                Dim dbPhaseJobCode As New project_phase_job_code
                dbPhaseJobCode.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(treeviewPhases.SelectedNode.Value), Guid.Parse(tnChildNode.Value), True)
                'delete from the databse with empty guid
                If tnChildNode.ChildNodes.Count > 0 Then

                    Dim udtProjJobCode As New project_job_code
                    udtProjJobCode.Delete_project_job_code(Guid.Empty, tnChildNode.Value)
                End If
                fp_FindJobcodeChildren()
            Next

        Catch ex As Exception
        End Try
    End Sub

End Class

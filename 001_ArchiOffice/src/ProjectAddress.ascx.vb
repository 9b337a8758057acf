' Manages a project's job codes as a tree on a page and links them to whichever phase is selected
' in a separate phase tree. The root level is read from project_job_code rows with no parent, and
' deeper levels are filled on demand when a node is expanded; each node's check mark reflects
' whether a project_phase_job_code link exists for the selected phase. Selecting a job code fills
' the edit controls. Checking or unchecking a code writes or removes link rows, climbing to its
' ancestors and descending through its child nodes. Add, update and delete handlers write through
' the project_job_code type, then clear the tree, rebuild it from the root and reselect a node by
' value path. Every query draws the project id and connection from session state ("pid" and
' "cnGlobal").
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Class ProjectAddress
    Inherits System.Web.UI.Page

    Protected WithEvents txtPhaseDetails As TextBox
    Protected WithEvents txtBudgetHrs As TextBox
    Protected WithEvents chkCap As CheckBox
    Protected WithEvents txtParentPhase As TextBox
    Protected WithEvents chkActive As CheckBox
    Protected WithEvents chkHourly As CheckBox
    Protected WithEvents treeviewPhases As TreeView
    Protected WithEvents txtJobCodeDetails As TextBox
    Protected WithEvents txtBillRate As TextBox
    Protected WithEvents radBasic As RadioButton
    Protected WithEvents txtJobcodeParent As TextBox
    Protected WithEvents chkJovcodeActive As CheckBox
    Protected WithEvents radAdditional As RadioButton
    Protected WithEvents treeviewJobCodes As TreeView
    ''' <summary>
    ''' Receives the first job code id of each level as it is populated, then the selected node's
    ''' value on selection, and the selected value path after an update.
    ''' </summary>
    Protected WithEvents hdn_jobcode As HiddenField
    Protected WithEvents hdnParentJojcodeId As HiddenField
    ''' <summary>
    ''' Set to the selected job code id in treeviewJobCodes_SelectedNodeChanged, the same value
    ''' written to hdn_jobcode.
    ''' </summary>
    Protected WithEvents hdnSelectedJobNodeSortOrder As HiddenField


#Region "Default code for show Cusrsor and ON Change"

    ''' <summary>
    ''' Counts time_expense rows for the current project that point at the given id. Type "Phase"
    ''' matches on phase_id, and any other Type value matches on job_code_id. Returns True only for
    ''' a positive count; a failed query or conversion yields False.
    ''' </summary>
    Private Function phase_JobcodeHasSlip(ByVal id As String, ByVal Type As String, ByVal pnode As TreeNode) As Boolean
        ' Assigning Nothing to a Boolean result makes it False, so only a positive count changes
        ' the result.
        phase_JobcodeHasSlip = Nothing

        Try
            Dim lsSQL As String
            If Type = "Phase" Then
                lsSQL = "SELECT COUNT(time_expense_id) FROM time_expense WHERE phase_id='" & Replace(id, "'", "''") & "' AND project_id='" & Replace(CStr(Session("pid")), "'", "''") & "'"
            Else
                lsSQL = "SELECT COUNT(time_expense_id) FROM time_expense WHERE job_code_id='" & Replace(id, "'", "''") & "' AND project_id='" & Replace(CStr(Session("pid")), "'", "''") & "'"
            End If
            lsSQL = gf_ExecuteQueryScalar(lsSQL, Web.HttpContext.Current.Session("cnGlobal"))

            ' An empty scalar result is read as zero so that CInt does not throw.
            If lsSQL = "" Then lsSQL = "0"

            If CInt(lsSQL) > 0 Then
                phase_JobcodeHasSlip = True
            End If

        Catch ex As Exception
            phase_JobcodeHasSlip = False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Totals the invoice line item amounts recorded against one phase of the current project and
    ''' reports whether that total is positive.
    ''' </summary>
    Private Function phase_HasInvoice(ByVal id As String) As Boolean
        phase_HasInvoice = Nothing

        Try
            Dim lsSQL As String
            ' With the WHERE clause fixed to one phase, the GROUP BY returns at most one row,
            ' carrying that phase's summed amount.
            lsSQL = "SELECT SUM(amount)as amount " & _
                    "FROM invoice_lineitems WHERE project_phase_id='" & Replace(id, "'", "''") & "'  AND project_id='" & Replace(CStr(Session("pid")), "'", "''") & "' GROUP BY project_phase_id"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, Web.HttpContext.Current.Session("cnGlobal"))

            ' An empty string result is read as zero before the numeric conversion, so a phase
            ' with no matching line items reports False.
            If lsSQL = "" Then lsSQL = "0"

            ' Any positive summed amount counts as invoiced, and a zero or negative total counts
            ' as none.
            If CDbl(lsSQL) > 0 Then
                phase_HasInvoice = True
            End If

        Catch ex As Exception
            phase_HasInvoice = False
        End Try
    End Function


#Region "Phase Methods"

    ''' <summary>
    ''' Resets the phase edit fields to empty text and unchecked boxes.
    ''' </summary>
    Public Sub fp_ClearControls()
        txtPhaseDetails.Text = ""
        txtBudgetHrs.Text = ""
        chkActive.Checked = False
        chkCap.Checked = False
        chkHourly.Checked = False
        txtParentPhase.Text = ""
    End Sub

#End Region

#Region "JobCode Methods"



    ''' <summary>
    ''' Checks the job code nodes linked to the selected phase and unchecks the others, down
    ''' through the expanded sub-codes.
    ''' </summary>
    Protected Sub fp_fillCheckList()
        Try
            If treeviewPhases.SelectedNode Is Nothing Then Exit Sub
            ' Returns one row per job code in the project. The LEFT JOIN is limited to the
            ' selected phase, so assigned_flag is 1 where a link row exists and 0 otherwise, and
            ' one query sets both checked and unchecked states.
            Dim cmd As New SqlCommand("SELECT (CASE WHEN PPJ.project_phase_job_code_id IS NULL THEN 0 ELSE 1 END) AS assigned_flag, PJC.project_job_code_id " & _
                "FROM project_job_code PJC LEFT JOIN project_phase_job_code PPJ ON PPJ.project_job_code_id = PJC.project_job_code_id AND PPJ.project_phase_id = @project_phase_id " & _
                "WHERE PJC.project_id = @project_id", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' A node value that is not a GUID makes Guid.Parse throw; the Catch then leaves every
            ' check mark as it was.
            cmd.Parameters.Add(New SqlParameter("@project_phase_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(treeviewPhases.SelectedNode.Value)
            cmd.Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(Session("pid").ToString)
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            For Each drRow As DataRow In dt.Rows
                ' FindNode takes a value path, and a bare id equals the value path only for a
                ' root-level node. Deeper nodes are handed to fp_SetChildCheck together with the
                ' full result table.
                Dim tn As TreeNode = treeviewJobCodes.FindNode(drRow("project_job_code_id").ToString())
                If tn IsNot Nothing Then
                    tn.Checked = (CInt(drRow("assigned_flag")) = 1)
                    If tn.ChildNodes.Count > 0 Then fp_SetChildCheck(tn, dt)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the project's top-level job codes in sort_order and adds them to the tree without
    ''' clearing it first. For that reason the callers in this page clear treeviewJobCodes.Nodes
    ''' beforehand.
    ''' </summary>
    Private Sub PopulateJobCodeRootLevel()
        Try
            Dim lspid As String
            lspid = Session("pid")
            Dim ldtbJobCodes As DataTable
            Dim lsSQL As String

            ' The childnodecount subquery lets PopulateJobCodeNodes decide which nodes get an
            ' expander without loading their children.
            lsSQL = "SELECT project_job_code_id,Job_code_name,(SELECT COUNT(*) FROM project_job_code WHERE parent_id=PJC.project_job_code_id) childnodecount " & _
                    "FROM project_job_code PJC WHERE parent_ID IS NULL And PJC.project_id='" & Replace(lspid, "'", "''") & "' order by sort_order asc"
            ldtbJobCodes = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
            PopulateJobCodeNodes(ldtbJobCodes, treeviewJobCodes.Nodes)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns each row of a job code table into a TreeNode under the given collection. This is
    ''' shared by the root load and by on-demand child loads.
    ''' </summary>
    Private Sub PopulateJobCodeNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Try
            Dim pnode As TreeNode
            ' This runs on every population, so expanding a node also overwrites hdn_jobcode with
            ' the id of that node's first child.
            If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                hdn_jobcode.Value = dt.Rows(0)("project_job_code_id").ToString
            End If

            Dim drow As DataRow
            For Each drow In dt.Rows
                pnode = New TreeNode

                pnode.Text = drow("job_code_name").ToString
                pnode.Value = drow("project_job_code_id").ToString
                pnode.SelectAction = TreeNodeSelectAction.SelectExpand
                ' The check state costs one database query per node, measured against the phase
                ' selected at the moment of loading.
                pnode.Checked = fp_GetCheckState(pnode.Value)
                nodes.Add(pnode)

                ' A row with childnodecount 3 gives an empty node that shows an expander and
                ' raises TreeNodePopulate when it is opened. A row with 0 gives a leaf.
                pnode.PopulateOnDemand = CInt(drow("childnodecount")) > 0
            Next



        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the job code is linked to the selected phase. With no phase selected it
    ''' returns False. It returns True only when exactly one link row exists, so a count of 0 or of
    ''' 2 gives False.
    ''' </summary>
    Private Function fp_GetCheckState(ByVal pValue As String)

        Dim lsSQL As String

        Try
            If treeviewPhases.SelectedNode Is Nothing Then
                fp_GetCheckState = False
                Exit Function
            End If

            lsSQL = "SELECT COUNT(project_phase_job_code_id) FROM project_phase_job_code WHERE project_job_code_id='" & Replace(pValue, "'", "''") & "' AND project_phase_id='" & Replace(treeviewPhases.SelectedNode.Value, "'", "''") & "'"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, Web.HttpContext.Current.Session("cnGlobal"))

            ' If the query or conversion throws, the function returns Nothing. Both callers then
            ' convert that to Boolean, which reads it as False.
            If CInt(lsSQL) = 1 Then
                fp_GetCheckState = True
                Exit Function
            Else
                fp_GetCheckState = False
                Exit Function
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Loads the direct children of one job code in sort_order. The rows are matched by parent_id
    ''' alone, and they go under the node that raised the populate event.
    ''' </summary>
    Private Sub PopulateJobCodeSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Try
            Dim ldtbJobCodes As DataTable
            Dim lsSQL As String

            lsSQL = "SELECT project_job_code_id,job_code_name,(SELECT COUNT(*) FROM project_job_code WHERE parent_id=PJC.project_job_code_id) childnodecount " & _
                    "FROM project_job_code PJC where parent_id='" & Replace(pParent_id, "'", "''") & "' order by sort_order asc;"

            ldtbJobCodes = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
            PopulateJobCodeNodes(ldtbJobCodes, pParentNode.ChildNodes)

        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "Control Events"


    '_____________jobcode select change events _______
    Protected Sub treeviewJobCodes_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeviewJobCodes.SelectedNodeChanged
        If tvSkip(e) Then Exit Sub
        Try
            Dim lsSQL As String
            Dim ldtbJobCodes As DataTable
            Dim drJobCodes As DataRow
            Dim lsNodeValue As String

            ' With no selected node this line throws, and the Catch leaves the edit controls
            ' unchanged.
            lsNodeValue = treeviewJobCodes.SelectedNode.Value

            hdnSelectedJobNodeSortOrder.Value = lsNodeValue
            hdn_jobcode.Value = lsNodeValue


            lsSQL = "SELECT job_code_name,bill_rate,flag_active,flag_cap,parent_id FROM project_job_code WHERE project_job_code_id = '" & Replace(lsNodeValue, "'", "''") & "';"

            ldtbJobCodes = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

            If ldtbJobCodes.Rows.Count > 0 Then

                drJobCodes = ldtbJobCodes.Rows(0)
                ' Appending "" turns a DBNull name into an empty string instead of failing.
                txtJobCodeDetails.Text = drJobCodes("job_code_name") & ""
                ' A null or empty bill rate is shown as 0.
                If drJobCodes("bill_rate").ToString = String.Empty Then
                    txtBillRate.Text = 0
                Else
                    txtBillRate.Text = drJobCodes("bill_rate")
                End If

                ' Any stored value other than "0" or empty counts as active. For example, "1"
                ' checks the box, and DBNull, which becomes "", leaves it unchecked.
                If ldtbJobCodes.Rows(0)("flag_active").ToString <> "0" And ldtbJobCodes.Rows(0)("flag_active").ToString <> "" Then
                    chkJovcodeActive.Checked = True
                Else
                    chkJovcodeActive.Checked = False
                End If

                ' A nonzero flag_cap selects Basic. Zero or null selects Additional, so the two
                ' radios always end in opposite states.
                If ldtbJobCodes.Rows(0)("flag_cap").ToString <> "0" And ldtbJobCodes.Rows(0)("flag_cap").ToString <> "" Then
                    radBasic.Checked = True
                    radAdditional.Checked = False

                Else
                    radBasic.Checked = False
                    radAdditional.Checked = True
                End If

            End If

            ' Child codes show their parent's name and cannot change the cap type here, because
            ' the radios are disabled. The cap type follows from the parent when the parent is
            ' saved.
            If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
                radBasic.Enabled = False
                radAdditional.Enabled = False
                txtJobcodeParent.Text = treeviewJobCodes.SelectedNode.Parent.Text

                hdnParentJojcodeId.Value = ldtbJobCodes.Rows(0)("parent_id").ToString
            Else
                txtJobcodeParent.Text = ""
                ' Root codes re-enable the radios only when position 18 of the ProjectSec session
                ' value is "1". Otherwise the radios keep their earlier Enabled state.
                If Session("ProjectSec")(18) = "1" Then
                    radBasic.Enabled = True
                    radAdditional.Enabled = True
                End If
            End If


            ldtbJobCodes.Dispose()
            drJobCodes = Nothing

            ' Refreshes the check marks against the selected phase after the details are shown.
            fp_fillCheckList()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub treeviewJobCodes_TreeNodeCheckChanged(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodeCheckChanged
        If tvSkip(e) Then Exit Sub
        Try
            ' A check change posted while the event source is the phase tree is ignored, so
            ' selecting a phase writes no link rows.
            If Request.Form(postEventSourceID).Trim = "treeviewPhases" Then Exit Sub

            ' A "0" at position 20 of ProjectSec means no edit rights. A message is shown and the
            ' check is reverted on the server, so nothing is written.
            If Session("ProjectSec")(20) = "0" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript: ShowSecurityMessage('Edit Phase','Projects')", True)
                e.Node.Checked = Not e.Node.Checked
                Exit Sub

            Else
                ' Selecting the node makes the refresh at the end of this handler show the node
                ' that was just toggled.
                e.Node.Selected = True

                ' Without a selected phase there is nothing to link to, so the node keeps its new
                ' check mark but no row is written.
                If treeviewPhases.SelectedNode Is Nothing Then
                    Exit Sub
                End If

                ' Ancestors are linked first, so checking a deep code leaves its whole path linked
                ' to the phase.
                AssignParents(e.Node.Checked, e.Node.Value, e.Node)

                ' CheckUncheckNodes walks only the nodes present in ChildNodes, so the subtree is
                ' expanded before that walk.
                e.Node.ExpandAll()
                CheckUncheckNodes(e.Node.Checked, e.Node.Value, e.Node)
                Dim lsPhaseId As String = treeviewPhases.SelectedNode.Value

                Dim vl_project_phase_job_code As New project_phase_job_code
                If e.Node.Checked Then
                    'Insert 
                    vl_project_phase_job_code.ol_client_id = Session("gs_ol_client").ToString
                    vl_project_phase_job_code.project_phase_job_code_id = Guid.NewGuid()
                    vl_project_phase_job_code.project_phase_id = Guid.Parse(lsPhaseId)
                    vl_project_phase_job_code.project_job_code_id = Guid.Parse(e.Node.Value)
                    vl_project_phase_job_code.Insert_project_phase_job_code()
                Else
                    'Delete
                    vl_project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(lsPhaseId), Guid.Parse(e.Node.Value), True)
                End If
                ' Calls the selection handler directly with Nothing arguments to reload the
                ' details and check marks for the selected node.
                treeviewJobCodes_SelectedNodeChanged(sender, Nothing)
            End If




        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Climbs from the node to the root. When checking, it marks each ancestor checked and links it
    ''' to the selected phase if it is not already linked. The caller must make sure a phase is
    ''' selected.
    ''' </summary>
    Private Sub AssignParents(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As Web.UI.WebControls.TreeNode)
        Try

            ' Recursion ends at a root node. Checking a code at depth 2 inserts one link here for
            ' the parent and one for the grandparent, each only when not already linked.
            If pnode.Parent Is Nothing Then Exit Sub
            pnode = pnode.Parent
            pValue = pnode.Value
            Dim lsPhaseId As String = treeviewPhases.SelectedNode.Value

            Dim vl_project_phase_job_code As New project_phase_job_code
            ' When pChecked is False, ancestors keep their check marks and links, and the
            ' recursion still climbs to the root without writing anything.
            If pChecked Then
                pnode.Checked = True

                'Insert 
                vl_project_phase_job_code.ol_client_id = Session("gs_ol_client").ToString
                vl_project_phase_job_code.project_phase_job_code_id = Guid.NewGuid()
                vl_project_phase_job_code.project_phase_id = Guid.Parse(lsPhaseId)
                vl_project_phase_job_code.project_job_code_id = Guid.Parse(pValue)
                If Not CBool(fp_GetCheckState(pValue)) Then vl_project_phase_job_code.Insert_project_phase_job_code()
            End If
            AssignParents(pChecked, pValue, pnode)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks the loaded descendants depth-first. It sets each one to pChecked and inserts or
    ''' deletes its link to the selected phase, so the whole loaded subtree follows the clicked
    ''' node.
    ''' </summary>
    Private Sub CheckUncheckNodes(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As Web.UI.WebControls.TreeNode)
        Try
            Dim NodesCount As String
            NodesCount = pnode.ChildNodes.Count
            Dim lsPhaseId As String = treeviewPhases.SelectedNode.Value
            Dim vl_project_phase_job_code As New project_phase_job_code
            For Each CurrentNode As Web.UI.WebControls.TreeNode In pnode.ChildNodes

                ' Reassigning pnode does not disturb the For Each loop, because the enumerator was
                ' taken from the original node's ChildNodes before the loop began.
                pnode = CurrentNode
                pValue = CurrentNode.Value
                CurrentNode.Checked = pChecked

                If pChecked Then
                    'Insert 
                    vl_project_phase_job_code.ol_client_id = Session("gs_ol_client").ToString
                    vl_project_phase_job_code.project_phase_job_code_id = Guid.NewGuid()
                    vl_project_phase_job_code.project_phase_id = Guid.Parse(lsPhaseId)
                    vl_project_phase_job_code.project_job_code_id = Guid.Parse(pValue)
                    vl_project_phase_job_code.Insert_project_phase_job_code()
                Else
                    'Delete
                    vl_project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(lsPhaseId), Guid.Parse(pValue), True)
                End If

                Dim s As String = pnode.Text
                CheckUncheckNodes(pChecked, pValue, pnode)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes a single link for one node: it deletes the link when unchecked and inserts a new one
    ''' with a fresh id when checked. No ancestors or descendants are touched.
    ''' </summary>
    Private Sub fp_AssignJobCodes(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As TreeNode)
        Try
            Dim lsPhaseId As String = treeviewPhases.SelectedNode.Value
            Dim vl_project_phase_job_code As New project_phase_job_code
            'Delete
            If Not pChecked Then
                vl_project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(lsPhaseId), Guid.Parse(pValue), True)
            Else
                'Insert 
                vl_project_phase_job_code.ol_client_id = Session("gs_ol_client").ToString
                vl_project_phase_job_code.project_phase_job_code_id = Guid.NewGuid()
                vl_project_phase_job_code.project_phase_id = Guid.Parse(lsPhaseId)
                vl_project_phase_job_code.project_job_code_id = Guid.Parse(pValue)
                vl_project_phase_job_code.Insert_project_phase_job_code()
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fills an on-demand node with its children the first time it is expanded.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodePopulate
        PopulateJobCodeSubLevel(e.Node.Value, e.Node)
    End Sub

    Protected Sub cmdAddRootJobcode_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddRootJobcode.Click

    End Sub

    ''' <summary>
    ''' Adds a child under the selected job code with the name "Edit Description". The child is
    ''' inactive, inherits its parent's flag_cap and is placed after its siblings. The handler then
    ''' marks the parent as having children, rebuilds the tree and selects the new node.
    ''' </summary>
    Protected Sub cmdAddChildJobcode_Click() Handles cmdAddChildJobcode.Click

        Try
            If treeviewJobCodes.SelectedNode Is Nothing Then Exit Sub
            Dim lsValuePath As String, lsParentId As String
            lsParentId = treeviewJobCodes.SelectedNode.Value
            lsValuePath = treeviewJobCodes.SelectedNode.ValuePath


            'Insert 
            Dim vl_project_job_code As New project_job_code
            vl_project_job_code.project_job_code_id = Guid.NewGuid()
            vl_project_job_code.project_id = Guid.Parse(Session("pid"))
            vl_project_job_code.ol_client_id = Session("gs_ol_client").ToString
            vl_project_job_code.job_code_name = "Edit Description"
            vl_project_job_code.flag_active = 0
            ' Guid.Parse needs a GUID here, so a selected node whose value is not a GUID ends the
            ' add in the Catch before anything is inserted.
            vl_project_job_code.parent_id = Guid.Parse(lsParentId)
            Dim lssql As String
            If Not lsParentId = "" Then
                Dim lsTreeValue As String
                lsTreeValue = treeviewJobCodes.SelectedNode.Value
                lssql = "SELECT flag_cap FROM project_job_code where project_job_code_id='" & Replace(lsTreeValue, "'", "''") & "';"
                lssql = gf_ExecuteQueryScalar(lssql, Web.HttpContext.Current.Session("cnGlobal"))
                vl_project_job_code.flag_cap = CInt(lssql)
            Else
                vl_project_job_code.flag_cap = 1
            End If
            ' Gets the highest sort_order among the new code's siblings. An empty result, which
            ' means no siblings, gives 1. Siblings at 1, 2 and 4 give 5.
            lssql = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = '" & Replace(vl_project_job_code.ol_client_id.ToString, "'", "''") & "' AND project_id='" & vl_project_job_code.project_id.ToString & "' AND parent_id='" & vl_project_job_code.parent_id.ToString & "';", Web.HttpContext.Current.Session("cnGlobal"))
            If lssql = "" Then
                vl_project_job_code.sort_order = 1
            Else
                vl_project_job_code.sort_order = CInt(lssql) + 1
            End If

            vl_project_job_code.Insert_project_job_code()

            Dim vl_project_job_codeParentUpdate As New project_job_code
            vl_project_job_codeParentUpdate.node_has_children = 1
            vl_project_job_codeParentUpdate.project_job_code_id = Guid.Parse(lsParentId)
            vl_project_job_codeParentUpdate.Update_project_job_code(Guid.Parse(lsParentId))

            ' The tree is rebuilt from the root so the new child appears. Its value path is the
            ' parent's value path plus "/" and the new id.
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            lsValuePath &= "/" & vl_project_job_code.project_job_code_id.ToString
            fp_SelectJobCodeNode(lsValuePath, False)
            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Selects the node at a value path. When pIsParent is False, each ancestor is expanded first,
    ''' so that each next level is in the tree before FindNode looks for it.
    ''' </summary>
    Public Sub fp_SelectJobCodeNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
        Try
            If Not pIsParent Then
                Dim larrPaths() As String, lnCount As Int32
                larrPaths = lsValuePath.Split("/")
                ' For "A/B/C" the split gives three parts, and the loop runs twice. The first pass
                ' expands "A" and builds "A/B"; the second expands "A/B" and builds "A/B/C". A
                ' one-part path runs no passes.
                For lnCount = 0 To larrPaths.Length - 2
                    treeviewJobCodes.FindNode(larrPaths(0)).Expand()
                    larrPaths(0) = larrPaths(0) & "/" & larrPaths(lnCount + 1)
                Next
            End If
            Dim pnodePhase As TreeNode
            pnodePhase = Me.treeviewJobCodes.FindNode(lsValuePath)
            If Not pnodePhase Is Nothing Then
                pnodePhase.Selected = True
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Jobcode Update Delete Events"

    Protected Sub btnDeleteJobcodes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteJobcodes.Click
        delete_JobCodes()
    End Sub


    ''' <summary>
    ''' Deletes the selected job code and its link to the selected phase, then each direct child and
    ''' that child's link. It clears the parent's node_has_children flag when no children remain,
    ''' then rebuilds the tree and selects its first root node.
    ''' </summary>
    Private Sub delete_JobCodes()

        Dim TreeIndex As TreeNode, SelectedParentNode As TreeNode
        Dim vl_project_phase_job_code As project_phase_job_code
        Try
            If treeviewJobCodes.SelectedNode Is Nothing Then Exit Sub
            Dim vl_project_job_code As New project_job_code
            vl_project_job_code.Delete_project_job_code(Guid.Parse(treeviewJobCodes.SelectedNode.Value), "")

            vl_project_phase_job_code = New project_phase_job_code
            'Delete
            If treeviewPhases.SelectedNode IsNot Nothing Then vl_project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(treeviewPhases.SelectedNode.Value), Guid.Parse(treeviewJobCodes.SelectedNode.Value), True)

            SelectedParentNode = treeviewJobCodes.SelectedNode
            For Each TreeIndex In treeviewJobCodes.SelectedNode.ChildNodes
                TreeIndex.Selected = True
                TreeIndex.Expanded = True
                fp_DeleteJobCode(TreeIndex.Value)
                'Delete
                If treeviewPhases.SelectedNode IsNot Nothing Then vl_project_phase_job_code.Delete_project_phase_job_code_By_PhaseID(Guid.Parse(treeviewPhases.SelectedNode.Value), Guid.Parse(TreeIndex.Value), True)
                fp_FindJobcodeChildren()
            Next


            SelectedParentNode.Selected = True
            If Not treeviewJobCodes.SelectedNode.Parent Is Nothing Then
                Dim li As Integer
                ' The count runs after the deletes, so removing a parent's only child returns 0
                ' and clears the parent's flag.
                li = gf_ExecuteQueryScalar("SELECT COUNT(project_job_code_id) FROM project_job_code WHERE parent_id='" & Replace(treeviewJobCodes.SelectedNode.Parent.Value, "'", "''") & "'", Web.HttpContext.Current.Session("cnGlobal"))
                If li = 0 Then
                    Dim vl_project_job_codeUpdateNode As New project_job_code
                    vl_project_job_codeUpdateNode.node_has_children = 0
                    vl_project_job_codeUpdateNode.Update_project_job_code(Guid.Parse(treeviewJobCodes.SelectedNode.Parent.Value))
                End If
            End If

            TreeIndex = treeviewJobCodes.SelectedNode
            ' A root node is removed from the tree's top-level collection; any other node is
            ' removed from its parent's ChildNodes.
            If TreeIndex.Depth = 0 Then
                treeviewJobCodes.Nodes.Remove(TreeIndex)
            Else
                TreeIndex.Parent.ChildNodes.Remove(TreeIndex)
            End If


            ' This clears every node, so the tree is then rebuilt from the database, and the first
            ' root node is selected and shown if any remain.
            fp_JobCodeClearControls()
            PopulateJobCodeRootLevel()
            LoadTemplateJobcodes()
            If treeviewJobCodes.Nodes.Count > 0 Then
                treeviewJobCodes.Nodes(0).Selected = True
                treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
                fp_fillCheckList()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the job code edit fields to empty, unchecked and Basic, and empties the tree; callers
    ''' must repopulate it afterwards.
    ''' </summary>
    Public Sub fp_JobCodeClearControls()
        txtJobCodeDetails.Text = ""
        txtBillRate.Text = ""
        chkJovcodeActive.Checked = False
        radAdditional.Checked = False
        radBasic.Checked = True
        treeviewJobCodes.Nodes.Clear()
    End Sub

    Protected Sub imgbtnSaveJobcodes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnSaveJobcodes.Click
        update_JobCodes()
    End Sub


    Private Sub update_JobCodes()

        Try


            If treeviewJobCodes.SelectedNode Is Nothing Then Exit Sub

            'Variables
            Dim lsJobCodesValues As String
            Dim lblnRootNode As Boolean
            Dim lsSelectedValue As String

            ' The value path and depth are saved before the tree is cleared, so the same node can
            ' be found and reselected after the rebuild.
            lsJobCodesValues = treeviewJobCodes.SelectedNode.ValuePath

            lblnRootNode = treeviewJobCodes.SelectedNode.Depth = 0

            lsSelectedValue = treeviewJobCodes.SelectedNode.Value

            Dim vl_project_job_code As New project_job_code
            vl_project_job_code.project_job_code_id = Guid.Parse(lsSelectedValue)
            vl_project_job_code.job_code_name = txtJobCodeDetails.Text
            ' The bill rate is converted from the application's currency text format; a value that
            ' cannot be converted throws, and nothing is saved.
            vl_project_job_code.bill_rate = System.Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtBillRate.Text.Trim))
            If radBasic.Checked = True Then
                vl_project_job_code.flag_cap = 1
            End If
            If radAdditional.Checked = True Then
                vl_project_job_code.flag_cap = 0
            End If

            ' The cap type is pushed down to every descendant, loaded in the tree or not, which
            ' keeps child codes matching their parent; child codes cannot change it themselves,
            ' because their radios are disabled.
            If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                ' This walks only the child nodes already loaded in the tree, and then marks the
                ' selected code as having children.
                updateJobcodeFlagCap(treeviewJobCodes.SelectedNode, vl_project_job_code.flag_cap.Value)
                Dim lssql As String
                lssql = "Update project_job_code SET node_has_children = 1 WHERE project_job_code_id ='" & vl_project_job_code.project_job_code_id.ToString & "'"
                gf_ExecuteQuery(Web.HttpContext.Current.Session("cnGlobal"), lssql)
            End If
            ' This walk follows parent_id in the database, so it also reaches children that were
            ' never expanded.
            If vl_project_job_code.flag_cap.HasValue Then fp_UpdateJobcodeFlagCapByParent(lsSelectedValue, vl_project_job_code.flag_cap.Value)

            ' CInt(True) is -1 in Visual Basic, so Math.Abs stores 1 for checked and 0 for
            ' unchecked.
            vl_project_job_code.flag_active = Math.Abs(CInt(chkJovcodeActive.Checked))

            vl_project_job_code.Update_project_job_code(Guid.Parse(lsSelectedValue))


            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            ' A root node is found directly, while a deeper node has its ancestors expanded first
            ' so that its value path resolves.
            fp_SelectJobCodeNode(lsJobCodesValues, lblnRootNode)
            hdn_jobcode.Value = lsJobCodesValues

            fp_fillCheckList()

            ' The confirmation script is registered only after the save and the tree rebuild have
            ' both completed without an exception.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project job code updated successfully.','MID'); </script>")


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Recursively sets flag_cap on every loaded descendant of the node. One entity instance is
    ''' reused, and each update is keyed by the node's own id.
    ''' </summary>
    Private Sub updateJobcodeFlagCap(ByVal Pnode As TreeNode, ByVal flagcap As Integer)
        Try
            Dim vl_project_job_code As New project_job_code
            For Each Node As TreeNode In Pnode.ChildNodes
                vl_project_job_code.flag_cap = flagcap
                vl_project_job_code.project_job_code_id = Guid.Parse(Node.Value)
                vl_project_job_code.Update_project_job_code(Guid.Parse(Node.Value))
                updateJobcodeFlagCap(Node, flagcap)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recursively sets flag_cap on every descendant found in the database by parent_id,
    ''' depth-first. A code with no children returns no rows, which ends the recursion.
    ''' </summary>
    Private Sub fp_UpdateJobcodeFlagCapByParent(ByVal pParentId As String, ByVal flagcap As Integer)
        Try
            Dim cmd As New SqlCommand("SELECT project_job_code_id FROM project_job_code WHERE parent_id = @parent_id", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.Add(New SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(pParentId)
            Dim ldtbJobCodes As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(ldtbJobCodes)
            Dim vl_project_job_code As New project_job_code
            For Each drow As DataRow In ldtbJobCodes.Rows
                vl_project_job_code.flag_cap = flagcap
                vl_project_job_code.project_job_code_id = Guid.Parse(drow("project_job_code_id").ToString)
                vl_project_job_code.Update_project_job_code(Guid.Parse(drow("project_job_code_id").ToString))
                fp_UpdateJobcodeFlagCapByParent(drow("project_job_code_id").ToString, flagcap)
            Next
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class

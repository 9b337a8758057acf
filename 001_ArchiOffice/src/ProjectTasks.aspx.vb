Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectTasks
  Inherits System.Web.UI.Page

  ''' <summary>
  ''' Runs on every request. An expired or foreign session stops the response here. Only on the
  ''' first load does it fix the project type, build the trees, task-type list and user grid, and
  ''' read the client's use-tasks-for-time preference.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    'check user session, if user session is null it means user has not logged in previously or user session has expired.
    If (Session("ID") <> Session.SessionID) Then
      ' With no matching session, scroll restore is turned off before the timeout message replaces
      ' the page content.
      Me.MaintainScrollPositionOnPostBack = False
      'clear all controls and show info that user has logged off.
      gp_DisplaySessionTimeOutMessage()
      Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
      ' Response.End stops the request here, so no later code in this handler or in any event
      ' handler runs for a timed-out session.
      Response.End()
    End If

    ' These two hidden fields are registered on postbacks as well as on the first load, so they
    ' are present in every render.
    JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
    JS.RegisterHiddenField("hdnMode", gs_ProductMode)

    If Page.IsPostBack = False Then

      ' Only a query-string ID of 1 selects the billable project type. Any other value, including
      ' an absent ID, falls to the RFP type.
      If Request.QueryString("ID") = 1 Then
        ' The chosen project type is kept in ViewState so that later postbacks scope phases, tasks
        ' and defaults to it without reading the query string again.
        ViewState("ID") = Session("constant_projectTypeBillable")
      Else
        ViewState("ID") = Session("constant_projectTypeRFP")
      End If

      ' The order matters: the phase tree comes first, because the task-type list, the task tree
      ' and the user grid all depend on a selected phase node, task type or task node. While none
      ' is selected, those calls leave their controls empty.
      fp_PopulateRootLevelPhase()
      fp_fillddTaskType()
      fp_PopulateRootLevelTask()
      bindGridUser()
      pnlTaskSub.Style.Add("display", "none")
      ' The delete-task-type button starts disabled on the client; ddTaskType_SelectedIndexChanged
      ' swaps in a confirm prompt once a real task type is chosen.
      cmdDeleteTaskType.Attributes.Add("OnClick", " return false;")
      Dim strSQLString As String = "SELECT flag_use_tasks_for_time" &
                                   " FROM preferences" &
                                   " WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
      strSQLString = gf_ExecuteQueryScalar(strSQLString, HttpContext.Current.Session("cnGlobal"))
      ' No preferences row, or an empty value, is treated as "0", so CBool yields False and the
      ' box starts unchecked. A stored "1" gives True.
      If strSQLString = "" Then
        strSQLString = "0"
      End If
      chkUse.Checked = CBool(strSQLString)

    End If

    ' Page views are logged only on the initial GET, not on each postback.
    If Not IsPostBack Then
      AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Tasks:ProjectTasks", "")
    End If
  End Sub

#Region "Left Navigation Tree"

  ''' <summary>
  ''' Loads the top-level phases of the current project type. A null or all-zero parent_id both
  ''' count as root. The correlated childnodecount column tells fp_PopulateNodesPhase whether each
  ''' node needs on-demand loading.
  ''' </summary>
  Private Sub fp_PopulateRootLevelPhase()
    Dim strSQLString As String

    Dim dt As DataTable
    strSQLString = "SELECT pref_phase_id,description," &
                    "(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount" &
                    " FROM pref_phases PP" &
                    " WHERE (parent_id IS NULL OR parent_id='00000000-0000-0000-0000-000000000000')" &
                    " AND pref_project_types_id ='" & ViewState("ID").ToString & "' ORDER BY sort_order ASC"
    dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)

    fp_PopulateNodesPhase(dt, tvPhase.Nodes)
  End Sub

  ''' <summary>
  ''' Root and child phase levels share this helper. Each node's Value holds the phase id, which
  ''' TreeNodePopulate and fp_fillddTaskType read back later.
  ''' </summary>
  Private Sub fp_PopulateNodesPhase(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
    ' iterate through the table rows, adding them to the tree node collection 
    For Each dr As DataRow In dt.Rows
      Dim tn As New TreeNode()
      tn.Text = dr("description").ToString
      tn.Value = dr("pref_phase_id").ToString
      tn.SelectAction = TreeNodeSelectAction.SelectExpand
      nodes.Add(tn)
      ' If node has child nodes, then enable on-demand populating 
      tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
    Next
  End Sub

  ''' <summary>
  ''' Child phases are matched by parent_id alone; only root phases are filtered by project type.
  ''' </summary>
  Private Sub fp_PopulateSubLevelPhase(ByVal pParent_id As String, ByVal pParentNode As TreeNode)

    Dim strSQLString As String
    Dim dt As DataTable
    strSQLString = "SELECT pref_phase_id,description," &
                              "(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount" &
                              " FROM pref_phases PP" &
                              " where parent_id='" & Replace(pParent_id, "'", "''") & "' " &
                              " ORDER BY sort_order ASC;"
    dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
    fp_PopulateNodesPhase(dt, pParentNode.ChildNodes)
  End Sub

  ''' <summary>
  ''' Switching phase hides the task detail panel, then reloads the task types of the new phase and
  ''' the root task nodes of whichever type is then selected.
  ''' </summary>
  Private Sub tvPhase_SelectedNodeChanged(sender As Object, e As System.EventArgs) Handles tvPhase.SelectedNodeChanged
    pnlTaskSub.Style.Add("display", "none")
    fp_fillddTaskType()
    fp_PopulateRootLevelTask()
  End Sub

  ''' <summary>
  ''' Raised when a PopulateOnDemand phase node is first expanded; its children are queried and
  ''' attached beneath it.
  ''' </summary>
  Private Sub tvPhase_TreeNodePopulate(sender As Object, e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvPhase.TreeNodePopulate
    fp_PopulateSubLevelPhase(e.Node.Value, e.Node)
  End Sub

#End Region

#Region "Right Navigation Tree"

  ''' <summary>
  ''' Shows the detail panel for the selected task and fills its text boxes and user grid. Other
  ''' handlers call this with Nothing arguments after selecting a node in code, so it expects
  ''' tvTask.SelectedNode to be set.
  ''' </summary>
  Private Sub tvTask_SelectedNodeChanged(sender As Object, e As System.EventArgs) Handles tvTask.SelectedNodeChanged

    pnlTaskSub.Style.Add("display", "block")

    ' ChildNodes counts only loaded children, so a node whose on-demand children have not been
    ' fetched yet is handled like a leaf and both sub panels show.
    If tvTask.SelectedNode.ChildNodes.Count = 0 Then
      pnlSub.Style.Add("display", "block")
      pnlSubSub.Style.Add("display", "block")
    Else
      pnlSub.Style.Add("display", "block")
      pnlSubSub.Style.Add("display", "none")
    End If
    Dim liTaskId As String = tvTask.SelectedNode.Value

    Dim dt As DataTable
    Dim dr As DataRow
    Dim strSQLString As String
    strSQLString = "SELECT description,task_comment,budget_hours" &
                    " FROM pref_task WHERE pref_task_id = '" & Replace(liTaskId, "'", "''") & "';"

    dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)

    ' If no row matches, the text boxes keep whatever values they already had.
    If dt.Rows.Count > 0 Then
      dr = dt.Rows(0)
      ' Appending "" turns a DBNull column into an empty string instead of failing the assignment.
      txtTask.Text = dr("description") & ""
      txtTaskDetails.Text = dr("task_comment") & ""
      txtHours.Text = dr("budget_hours") & ""
    End If

    dt.Dispose()
    dr = Nothing
    bindGridUser()
  End Sub

  Private Sub tvTask_TreeNodePopulate(sender As Object, e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvTask.TreeNodePopulate
    fp_PopulateSubLevelTask(e.Node.Value, e.Node)
  End Sub

#End Region

  Private Sub ddTaskType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddTaskType.SelectedIndexChanged
    ' The delete confirm is enabled only for a real task type. No selection, the blank Guid.Empty
    ' entry and the "ADD TASK TYPE" entry keep the button inert.
    If (ddTaskType.SelectedValue Is Nothing) Or (ddTaskType.SelectedValue = ViewState("ADD_TASK_TYPE").ToString()) Or (ddTaskType.SelectedValue = Guid.Empty.ToString()) Then
      cmdDeleteTaskType.Attributes.Add("OnClick", " return false;")
    Else
      cmdDeleteTaskType.Attributes.Add("OnClick", " return confirm('Are you sure you want to delete this entire task type and all its children?');")
    End If

    fp_PopulateRootLevelTask()

    ' After reloading, the first root task is expanded, selected and shown, so the details always
    ' match the new type. With no tasks, the panels are hidden.
    If tvTask.Nodes.Count > 0 Then
      tvTask.Nodes(0).ExpandAll()
      tvTask.Nodes(0).Selected = True
      tvTask_SelectedNodeChanged(Nothing, Nothing)
    Else
      pnlTaskSub.Style.Add("display", "none")
      pnlSubSub.Style.Add("display", "none")
    End If
  End Sub

  Private Sub ProjectTasks_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    ' The "ADD TASK TYPE" entry's random id exists only after fp_fillddTaskType has run. Picking
    ' it clears the description box and shows the add panel on the client, and return false ends
    ' the handler there.
    If Not ViewState("ADD_TASK_TYPE") Is Nothing Then
      ddTaskType.Attributes.Add("onchange", " javascript: if (this.value=='" & ViewState("ADD_TASK_TYPE").ToString & "'){document.getElementById('txtTaskTypeDesc').value='' ;document.getElementById('pnlAddTaskType').style.display='block'; return false; }")
    End If

    ' The prompt text follows the current selection on every render. A task with loaded children
    ' gets the stronger wording, and both delete controls share it.
    Dim msg As String = "Are you sure you want to delete this Task?"
    If Not tvTask.SelectedNode Is Nothing Then
      If tvTask.SelectedNode.ChildNodes.Count > 0 Then
        'lets see if we selected a super task.. + have children 
        msg = "Are you sure you want to delete this Task and all the sub-codes?"
      End If
    End If

    cmdDeleteTask.Attributes.Add("OnClick", "return confirm('" & msg & "');")
    lnkDeleteTask.Attributes.Add("OnClick", "return confirm('" & msg & "');")
  End Sub

#Region " Add Task Type panel "

  ''' <summary>
  ''' Creates a task type with a fresh id under the selected phase and current project type, then
  ''' refills the dropdown so it appears. A phase node must be selected, since its value is parsed
  ''' as a Guid.
  ''' </summary>
  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    Dim iTaskType As pref_task_type = New pref_task_type()

    With iTaskType
      .pref_task_type_id = Guid.NewGuid
      .pref_project_type_id = ViewState("ID")
      .ol_client_id = Session("gs_ol_client")
      .pref_phase_id = Guid.Parse(tvPhase.SelectedNode.Value)
      .description = txtTaskTypeDesc.Text
      .Insert_pref_task_type()
    End With

    fp_fillddTaskType()
  End Sub

#End Region

  '--=======================================================================================================================================================================================================
  '-- New Task
  '--=======================================================================================================================================================================================================
  Private Sub cmdAddRoot_Click(sender As Object, e As EventArgs) Handles cmdAddRoot.Click
    ' The feature is blocked in the Basic edition; ToUpper makes the comparison case-insensitive.
    If gs_ProdFlavorFullName.ToUpper = "BASIC" Then
      Alert.Show("This feature is not available in Basic edition.")
      Exit Sub
    End If

    ' No task is created for an empty selection, the "ADD TASK TYPE" entry or the blank Guid.Empty
    ' entry.
    If (ddTaskType.SelectedValue & "" = "") OrElse (ddTaskType.SelectedValue = ViewState("ADD_TASK_TYPE").ToString()) Or (ddTaskType.SelectedValue = Guid.Empty.ToString()) Then
      Exit Sub
    End If

    Dim iTask As New pref_task()

    iTask.pref_task_id = Guid.NewGuid
    iTask.ol_client_id = Session("gs_ol_client")
    ' The new task goes after its root siblings of the same type: if gf_GetSortOrder returns 3,
    ' the task gets 4.
    iTask.sort_order = gf_GetSortOrder("pref_task", " WHERE pref_task_type_id = '" & Replace(ddTaskType.SelectedValue, "'", "''") & "'", "", "sort_order") + 1
    ' The placeholder text is what the user then overwrites in the detail panel before saving.
    iTask.description = "Edit Description"
    iTask.pref_project_type_id = ViewState("ID")
    iTask.pref_task_type_id = Guid.Parse(ddTaskType.SelectedValue)
    iTask.Insert_pref_task()

    tvTask.Nodes.Clear()
    fp_PopulateRootLevelTask()

    Dim newValue As String = iTask.pref_task_id.ToString
    ' A root node's value path equals its own id, so FindNode locates the new root task directly
    ' after the reload.
    tvTask.FindNode(newValue).Selected = True
    tvTask_SelectedNodeChanged(Nothing, Nothing)
  End Sub

  '--=======================================================================================================================================================================================================
  '-- New Child Task
  '--=======================================================================================================================================================================================================
  Private Sub cmdAddChild_Click(sender As Object, e As EventArgs) Handles cmdAddChild.Click
    If gs_ProdFlavorFullName.ToUpper = "BASIC" Then
      Alert.Show("This feature is not available in Basic edition.")
      Exit Sub
    End If

    ' A child needs a selected parent task; without one nothing happens.
    If tvTask.SelectedNode Is Nothing Then
      Exit Sub
    End If

    Dim liParentId As String = tvTask.SelectedNode.Value
    ' The parent's value path is captured before the tree is cleared, because the rebuild discards
    ' the node objects.
    Dim newValue As String = tvTask.SelectedNode.ValuePath

    Dim iTask As New pref_task()

    iTask.pref_task_id = Guid.NewGuid()
    iTask.ol_client_id = Session("gs_ol_client")
    ' Sort order is one past the number gf_GetSortOrder returns for siblings under the same
    ' parent.
    iTask.sort_order = gf_GetSortOrder("pref_task", " WHERE parent_id = '" & Replace(liParentId, "'", "''") & "'", "", "sort_order") + 1
    iTask.description = "Edit Description"
    iTask.parent_id = Guid.Parse(liParentId)
    iTask.pref_project_type_id = ViewState("ID")
    iTask.pref_task_type_id = Guid.Parse(ddTaskType.SelectedValue)
    iTask.Insert_pref_task()

    tvTask.Nodes.Clear()
    fp_PopulateRootLevelTask()

    ' The new child's path is the parent's path plus "/" and its id: a parent at "A/B" gives
    ' "A/B/C".
    newValue += "/" & iTask.pref_task_id.ToString
    ' Passing False makes fp_SelectNode expand each ancestor first, so the on-demand children are
    ' loaded before the child is looked up.
    fp_SelectNode(newValue, False)
    tvTask_SelectedNodeChanged(Nothing, Nothing)
  End Sub

  Private Sub cmdDeleteTaskType_Click(sender As Object, e As EventArgs) Handles cmdDeleteTaskType.Click
    If gs_ProdFlavorFullName.ToUpper = "BASIC" Then
      Alert.Show("This feature is not available in Basic edition.")
      Exit Sub
    End If

    ' Same guard as adding a task: only a real task type can be deleted.
    If (ddTaskType.SelectedValue & "" = "") OrElse (ddTaskType.SelectedValue = ViewState("ADD_TASK_TYPE").ToString()) Or (ddTaskType.SelectedValue = Guid.Empty.ToString()) Then
      Exit Sub
    End If

    Dim iTaskType As New pref_task_type()
    iTaskType.Delete_pref_task_type(Guid.Parse(ddTaskType.SelectedValue))

    ' Refilling the dropdown and rerunning its change handler resets the delete button, the task
    ' tree and the panels for whichever type is now selected.
    fp_fillddTaskType()
    ddTaskType_SelectedIndexChanged(Nothing, Nothing)
    pnlTaskSub.Style.Add("display", "none")
  End Sub

  '--===========================================================================================================================================================================================
  '-- Delete Task
  '--===========================================================================================================================================================================================
  Private Sub cmdDeleteTask_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDeleteTask.Click
    ' Deletes the selected task and, first, all of its descendants. The node is then removed from
    ' the tree in place rather than reloading it.
    If tvTask.SelectedNode Is Nothing Then
      Exit Sub
    End If

    Dim iTask As New pref_task()

    'might have child nodes.. so delete them first.
    fp_DeleteSubTasks(tvTask.SelectedNode.Value, iTask)

    iTask.Delete_pref_task(Guid.Parse(tvTask.SelectedNode.Value))

    Dim node2 As TreeNode = tvTask.SelectedNode
    ' A root node (Depth 0) lives in tvTask.Nodes; any other node is removed from its parent's
    ' ChildNodes.
    If node2.Depth = 0 Then
      tvTask.Nodes.Remove(node2)
    Else
      node2.Parent.ChildNodes.Remove(node2)
    End If

    fp_ClearControls()
  End Sub

  ''' <summary>
  ''' Deletes depth-first: each child's own children go before the child itself, and the recursion
  ''' ends at tasks with no children. One pref_task instance is reused for every delete.
  ''' </summary>
  Private Sub fp_DeleteSubTasks(ByVal pParent_id As String, ByVal pTask As pref_task)
    Dim strSQLString As String = "SELECT pref_task_id FROM pref_task WHERE parent_id='" & Replace(pParent_id, "'", "''") & "'"
    Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
    For Each dr As DataRow In dt.Rows
      fp_DeleteSubTasks(dr("pref_task_id").ToString, pTask)
      pTask.Delete_pref_task(Guid.Parse(dr("pref_task_id").ToString))
    Next
  End Sub

  ''' <summary>
  ''' The link runs the same delete as the image button.
  ''' </summary>
  Private Sub lnkDeleteTask_Click(sender As Object, e As EventArgs) Handles lnkDeleteTask.Click
    cmdDeleteTask_Click(Nothing, Nothing)
  End Sub

  Private Sub cmdSaveAs_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSaveAs.Click

    Dim iPreferences As New preferences()
    ' CInt(True) is -1 in VB, so Math.Abs stores 1 for checked and 0 for unchecked.
    iPreferences.flag_use_tasks_for_time = Math.Abs(CInt(chkUse.Checked))

    Dim liPrefId As String
    Dim strSQLString As String = "SELECT pref_id" &
                                  " FROM preferences" &
                                  " WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
    liPrefId = gf_ExecuteQueryScalar(strSQLString, HttpContext.Current.Session("cnGlobal"))
    ' Inserts the client's preferences row with a new id when none exists; otherwise it updates
    ' the existing row.
    If liPrefId = "" Then
      iPreferences.ol_client_id = Session("gs_ol_client")
      iPreferences.pref_id = Guid.NewGuid()
      iPreferences.Insert_preferences()
    Else
      iPreferences.Update_preferences(Guid.Parse(liPrefId))
    End If
    '---------------------------------------------------------------------------------------------------------------
    If tvTask.SelectedNode Is Nothing Then
      Exit Sub
    End If

    Dim newValue As String
    Dim IsParent As Boolean
    newValue = tvTask.SelectedNode.ValuePath
    ' A depth-0 task is a root; this tells fp_SelectNode whether ancestors must be expanded when
    ' reselecting.
    IsParent = (tvTask.SelectedNode.Depth = 0)
    Dim liActiveNodeID As String = tvTask.SelectedNode.Value

    Dim iPrefTask As New pref_task()

    ' A blank description is not assigned, and hours are assigned only when numeric.
    If txtTask.Text.Trim <> "" Then
      iPrefTask.description = txtTask.Text
    End If
    iPrefTask.task_comment = txtTaskDetails.Text

    If IsNumeric(txtHours.Text.Trim) = True Then
      iPrefTask.budget_hours = txtHours.Text.Trim
    End If
    iPrefTask.Update_pref_task(Guid.Parse(liActiveNodeID))

    ' fp_RecalcTasks runs for the current task type only when a child task was saved.
    If tvTask.SelectedNode.Depth > 0 Then
      PreferenceBLL.fp_RecalcTasks(ddTaskType.SelectedValue)
    End If

    Dim sActiveTaskID As String
    sActiveTaskID = tvTask.SelectedNode.Value

    '--Binding Grid User-------------------------------------------
    Dim iPrefTaskUser As New pref_task_user()

    For liLoopCounter As Integer = 0 To gridUser.Items.Count - 1
      ' Cell 0 holds pref_task_user_id, which renders as "&nbsp;" or empty when the user has no
      ' assignment for this task. An assigned row whose box was unchecked is deleted.
      If (gridUser.Items(liLoopCounter).Cells(0).Text & "" = "&nbsp;") = False And (gridUser.Items(liLoopCounter).Cells(0).Text & "" = "") = False Then
        If (CType(gridUser.Items(liLoopCounter).FindControl("chkassigned_flag"), CheckBox).Checked = False) Then
          'remove from Table User
          iPrefTaskUser.Delete_pref_task_user(Guid.Parse(gridUser.Items(liLoopCounter).Cells(0).Text & ""))
        End If
      ElseIf ((gridUser.Items(liLoopCounter).Cells(0).Text & "" = "&nbsp;") = True Or (gridUser.Items(liLoopCounter).Cells(0).Text & "" = "") = True) AndAlso (CType(gridUser.Items(liLoopCounter).FindControl("chkassigned_flag"), CheckBox).Checked = True) Then
        'New record

        iPrefTaskUser.ol_client_id = Session("gs_ol_client")
        ' An unassigned row that was checked becomes a new assignment, with its user id taken from
        ' cell 1. Rows whose checkbox matches their current state are left unchanged.
        iPrefTaskUser.pref_task_user_id = Guid.NewGuid
        iPrefTaskUser.pref_task_id = Guid.Parse(sActiveTaskID)
        iPrefTaskUser.user_id = Guid.Parse(gridUser.Items(liLoopCounter).Cells(1).Text)
        iPrefTaskUser.Insert_pref_task_user()

      End If
    Next

    'reload the tree in same position - as if pressing reload.
    tvTask.Nodes.Clear()
    ' The tree is rebuilt from the database and the same value path is reselected, so edited
    ' descriptions show while the user keeps their place.
    fp_PopulateRootLevelTask()
    fp_SelectNode(newValue, IsParent)
    tvTask_SelectedNodeChanged(Nothing, Nothing)
  End Sub

  Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
    cmdSaveAs_Click(Nothing, Nothing)
    ' The success message is registered after the save completes.
    ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
  End Sub

  '--=============================================================================================================================================================

  Protected Sub fp_fillddTaskType()
    ' Lists the task types of the selected phase and does nothing without one. It adds a blank
    ' Guid.Empty row at the top and an "ADD TASK TYPE" row at the end. That last row gets a new
    ' random id on every fill, kept in ViewState for the client script and the guards.
    If Not tvPhase.SelectedNode Is Nothing Then
      Dim strSqlString As String
      Dim dTaskType As DataTable
      Dim lrowNew As DataRow

      strSqlString = "Select [pref_task_type_id], [description] FROM [pref_task_type] WHERE pref_phase_id='" & Replace(tvPhase.SelectedNode.Value, "'", "''") & "';"
      dTaskType = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlString)
      ddTaskType.DataTextField = "description"
      ddTaskType.DataValueField = "pref_task_type_id"

      lrowNew = dTaskType.NewRow()
      lrowNew(0) = Guid.Empty
      lrowNew(1) = ""
      dTaskType.Rows.InsertAt(lrowNew, 0)

      lrowNew = dTaskType.NewRow()
      ViewState("ADD_TASK_TYPE") = Guid.NewGuid
      lrowNew(0) = ViewState("ADD_TASK_TYPE")
      lrowNew(1) = "ADD TASK TYPE"
      dTaskType.Rows.InsertAt(lrowNew, dTaskType.Rows.Count)

      ddTaskType.DataSource = dTaskType
      ddTaskType.DataBind()

      ' More than two rows means at least one real type. For example, 3 types give 5 rows, index 1
      ' is the first real type, and the change handler then loads its tasks.
      If dTaskType.Rows.Count > 2 Then
        ddTaskType.SelectedIndex = 1
        ddTaskType_SelectedIndexChanged(Nothing, Nothing)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Rebuilds the root task nodes for the selected type. The blank Guid.Empty entry leaves the tree
  ''' empty.
  ''' </summary>
  Private Sub fp_PopulateRootLevelTask()
    tvTask.Nodes.Clear()

    If Not ddTaskType.SelectedItem Is Nothing Then
      If ddTaskType.SelectedItem.Value <> Guid.Empty.ToString() Then
        Dim strSQLstring As String
        Dim dt As DataTable
        strSQLstring = "SELECT pref_task_id,description," &
                        "(SELECT COUNT(*) FROM pref_task WHERE parent_id=PT.pref_task_id) childnodecount" &
                        " FROM pref_task PT" &
                        " WHERE ((parent_id IS NULL or parent_id = '00000000-0000-0000-0000-000000000000') AND pref_task_type_id='" & Replace(ddTaskType.SelectedItem.Value, "'", "''") & "')" &
                        " ORDER BY sort_order"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLstring)

        fp_PopulateNodesTask(dt, tvTask.Nodes)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Mirrors fp_PopulateNodesPhase for tasks: each Value holds the task id, and children load on
  ''' demand when childnodecount is above 0.
  ''' </summary>
  Private Sub fp_PopulateNodesTask(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
    ' iterate through the table rows, adding them to the tree node collection 
    For Each dr As DataRow In dt.Rows
      Dim tn As New TreeNode()
      tn.Text = dr("description").ToString
      tn.Value = dr("pref_task_id").ToString
      tn.SelectAction = TreeNodeSelectAction.SelectExpand
      nodes.Add(tn)
      ' If node has child nodes, then enable on-demand populating 
      tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
    Next
  End Sub

  ''' <summary>
  ''' Child tasks are matched by both parent_id and the currently selected type.
  ''' </summary>
  Private Sub fp_PopulateSubLevelTask(ByVal pParent_id As String, ByVal pParentNode As TreeNode)

    Dim strSQLString As String
    Dim dt As DataTable
    strSQLString = "SELECT pref_task_id,description," &
                              "(SELECT COUNT(*) FROM pref_task WHERE parent_id=PP.pref_task_id) childnodecount" &
                              " FROM pref_task PP" &
                              " where parent_id='" & Replace(pParent_id, "'", "''") & "' AND pref_task_type_id='" & Replace(ddTaskType.SelectedItem.Value, "'", "''") & "'" &
                              " ORDER BY sort_order"
    dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
    fp_PopulateNodesTask(dt, pParentNode.ChildNodes)
  End Sub

  ''' <summary>
  ''' Lists every client user not flagged deleted, left-joined to this task's assignments.
  ''' assigned_flag is 1 and pref_task_user_id is set only where an assignment exists, which is what
  ''' cmdSaveAs reads from cell 0.
  ''' </summary>
  Protected Sub bindGridUser()
    Dim strSQLString As String

    If Not tvTask.SelectedNode Is Nothing Then
      '--------------------------------------------------
      strSQLString = ""
      strSQLString = "Select (CASE WHEN pref_task_user.[pref_task_user_id] IS NULL THEN 0 ELSE 1 END) AS assigned_flag, "
      strSQLString += " [user_table].[user_id], [clc_user_name], pref_task_user.pref_task_user_id"

      strSQLString += " FROM [user_table] "
      strSQLString += " LEFT JOIN (SELECT * FROM pref_task_user WHERE pref_task_user.pref_task_id='" & Replace(tvTask.SelectedNode.Value, "'", "''") & "' ) AS pref_task_user "
      strSQLString += " ON [user_table].user_id=pref_task_user.user_id"
      ' isnull treats a missing is_deleted as 0, so users without the flag are included.
      strSQLString += " WHERE isnull(user_table.is_deleted,0) <> 1 AND user_table.ol_client_id = " & Session("gs_ol_client") & ";"

      gridUser.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQLString)
      gridUser.DataBind()
    End If
  End Sub

  ''' <summary>
  ''' Returns False for DBNull or any value CBool cannot convert; otherwise it returns the Boolean
  ''' conversion, so 1 gives True.
  ''' </summary>
  Public Function ff_IsNull(objParam As Object) As Boolean

    Try
      If IsDBNull(objParam) = True Then Return False

      Return CBool(objParam)
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' For a child path "A/B/C", the loop expands "A", then "A/B", growing strValues(0) one segment
  ''' at a time. Each expansion makes on-demand children exist before FindNode selects the full
  ''' path.
  ''' </summary>
  Public Sub fp_SelectNode(lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
    If pIsParent = False Then
      Dim strValues As String() = lsValuePath.Split("/"c)
      For liCount As Integer = 0 To strValues.Length - 2
        tvTask.FindNode(strValues(0)).Expand()
        strValues(0) += "/" & strValues(liCount + 1)
      Next
    End If

    tvTask.FindNode(lsValuePath).Selected = True
  End Sub

  ''' <summary>
  ''' Empties the detail text boxes after a delete, so stale values are not shown.
  ''' </summary>
  Public Sub fp_ClearControls()
    txtTask.Text = ""
    txtTaskDetails.Text = ""
    txtTaskTypeDesc.Text = ""
    txtHours.Text = ""
  End Sub

  ''' <summary>
  ''' Replaces this project type's tasks and task types with system defaults. Tasks are deleted
  ''' before types, and types are reloaded before tasks. The tree is then rebuilt and its first root
  ''' is shown, or the panel is hidden when there are none.
  ''' </summary>
  Private Sub cmdLoadDefaults_Click(sender As Object, e As EventArgs) Handles cmdLoadDefaults.Click
    Dim iPrefSys As New preferences()
    '--Delete from pref_task
    Dim strSQLString As String = "DELETE FROM pref_task WHERE pref_project_type_id='" & ViewState("ID").ToString & "'"
    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)

    strSQLString = "DELETE FROM pref_task_type WHERE pref_project_type_id='" & ViewState("ID").ToString & "'"
    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)

    iPrefSys.gp_LoadSystemDefaults("pref_task_type", "WHERE pref_project_type_id={" & ViewState("ID").ToString & "}")
    iPrefSys.gp_LoadSystemDefaults("pref_task", "WHERE pref_project_type_id={" & ViewState("ID").ToString & "}")

    tvTask.Nodes.Clear()
    fp_PopulateRootLevelTask()

    If tvTask.Nodes.Count > 0 Then
      tvTask.Nodes(0).Selected = True
      tvTask_SelectedNodeChanged(Nothing, Nothing)
    Else
      pnlTaskSub.Style.Add("display", "none")
    End If
  End Sub

End Class

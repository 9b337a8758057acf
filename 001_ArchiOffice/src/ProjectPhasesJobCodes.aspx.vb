Imports ArchiOffice
Imports System.Web
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

''' <summary>
''' Code-behind for a page that edits two trees for one project type: phases and job codes. Check
''' boxes on the job-code tree record which job codes belong to the selected phase, as rows in
''' pref_phases_job_codes. Both trees load child levels on demand. After every write, the affected
''' tree is cleared and rebuilt from the database. The selection is then found again by value path,
''' and the selection handler is called by hand to refill the detail controls.
''' </summary>
Public Class ProjectPhasesJobCodes
    Inherits System.Web.UI.Page

#Region "Page load form load routines"
    ''' <summary>
    ''' On the first request the phases tree is built and its first node selected before the
    ''' job-code tree is built. PopulateJobCodeNodes asks fp_GetCheckState for each node, and that
    ''' method reads treeviewPhases.SelectedNode, so reversing the two blocks would leave every
    ''' job-code box unchecked.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            ' A session whose stored "ID" differs from the current SessionID is treated as
            ' expired. Response.End stops the page, so none of the tree loading below runs for it.
            If Session("ID") <> Session.SessionID Then
                MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            'Mode hidden field for js alerts
            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            ' These hidden fields are written on every request, postbacks included, so the client
            ' script always finds the product flavour and mode.
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)


            ' The trees are built only on the initial request; on postbacks they are restored from
            ' view state, and only event handlers change them.
            If Not Page.IsPostBack Then
                ' The decimal separator goes to the client so currency text can be parsed there;
                ' Page_PreRender writes it again on every request.
                hdnDecimalSeparator.Value = gf_getDecimalSeparator()

                'Set the project type
                If CDbl(Request.QueryString("ID")) = 1 Then
                    ' A query-string ID of 1 picks the billable project type and any other value
                    ' picks the RFP type. The chosen value is kept in ViewState because every
                    ' later query, insert and sort on this page filters on it as
                    ' pref_project_types_id.
                    Me.ViewState("ID") = Session("constant_projectTypeBillable")
                Else
                    'GEN_PROPSL 
                    Me.ViewState("ID") = Session("constant_projectTypeRFP")
                End If

                '-------------------------------------------------PHASES BEGINS---------------------------------------------------------------

                'Load the template phases
                LoadTemplatePhases()

                ' Root phases are loaded first; their children come later through TreeNodePopulate
                ' when a node is expanded.
                fp_PopulateRootLevel()
                If treeviewPhases.Nodes.Count > 0 Then
                    ' Selecting the first root gives the phase detail controls and the job-code
                    ' check states something to show.
                    treeviewPhases.Nodes(0).Selected = True
                End If

                ' The handler ignores both arguments, so it can be called directly with Nothing to
                ' fill the phase details for the current selection.
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

                '-------------------------------------------------PHASES ENDS---------------------------------------------------------------

                '**************************************************************************************************************************

                '-------------------------------------------------JOBCODES BEGINS---------------------------------------------------------------

                'Load the template job codes
                LoadTemplateJobcodes()

                'Populate the root level nodes
                PopulateJobCodeRootLevel()


                ' The job-code handler reads SelectedNode.Value at once, so it is only called when
                ' the tree has at least one node to select.
                If treeviewJobCodes.Nodes.Count > 0 Then
                    treeviewJobCodes.Nodes(0).Selected = True
                    ' This fills the job-code detail fields and runs fp_fillCheckList again, now
                    ' that job-code nodes exist to be checked.
                    treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
                End If

                '-------------------------------------------------JOBCODES ENDS---------------------------------------------------------------

                treeviewJobCodes.Attributes.Add("onclick", "_TreeCheckBoxPostBack()")

            End If

            If Not IsPostBack Then
                ' The page view is recorded once, on the first request, not on every postback.
                gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Phases:ProjectPhasesJobCodes", "")
            End If

        Catch ex As Exception
            ' Any exception during loading leaves whatever was already built on the page and shows
            ' one generic alert.
            Alert.Show("The page could not be loaded completely.")
        Finally
            ' Date and currency format information is added in Finally, so the client still gets
            ' it when loading fails.
            gf_AddDateFormatAndCurrencyInfo(Me)
        End Try
    End Sub
#End Region

#Region "Phases Panel"

#Region "Template tab"

#Region "Tree View"

    Private Sub LoadTemplatePhases()
    End Sub

    Private Sub LoadTemplateJobcodes()
    End Sub

    ''' <summary>
    ''' Loads the root phases of the current project type, ordered by sort_order. The correlated
    ''' COUNT(*) gives each row its number of direct children, and fp_PopulateNodes uses that count
    ''' to mark nodes for on-demand loading.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()

        Dim vSql As String
        ' The root condition is wrapped in parentheses, so the project-type filter applies to both
        ' ways a row can count as a root.
        vSql = "SELECT pref_phase_id,description,(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount FROM pref_phases PP WHERE (parent_id IS NULL OR parent_id='00000000-0000-0000-0000-000000000000') AND pref_project_types_id ='" + Me.ViewState("ID").ToString() + "' ORDER BY sort_order ASC"
        Dim _dt As DataTable
        _dt = mdlData.gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), vSql)

        ' Root rows go straight into the tree's top-level collection.
        fp_PopulateNodes(_dt, treeviewPhases.Nodes)

    End Sub

    ''' <summary>
    ''' Turns query rows into tree nodes. Text is HTML-encoded because the TreeView renders it as
    ''' markup, and the selection handlers HtmlDecode it again when they copy a parent's name into a
    ''' text box. Value holds the row's GUID string, which FindNode and ValuePath later use to find
    ''' the node again.
    ''' </summary>
    Private Sub fp_PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        For Each dr As DataRow In dt.Rows
            Dim tn As New TreeNode
            tn.Text = HttpUtility.HtmlEncode(dr("description").ToString())
            tn.Value = dr("pref_phase_id").ToString()
            ' SelectExpand makes a click both select the node and expand it, so one click posts
            ' back for selection and on-demand loading.
            tn.SelectAction = TreeNodeSelectAction.SelectExpand
            nodes.Add(tn)
            ''If node has child nodes, then enable on-demand populating
            tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
        Next
    End Sub

    ''' <summary>
    ''' Raised when a phase node marked PopulateOnDemand is expanded; it loads that node's children
    ''' from the database.
    ''' </summary>
    Private Sub TreeView1_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles treeviewPhases.TreeNodePopulate

        fp_PopulateSubLevel(e.Node.Value, e.Node)

    End Sub

    ''' <summary>
    ''' Children are found only by parent id, through the parameterised fp_GetChildRows, and get the
    ''' same child count so deeper levels also load on demand.
    ''' </summary>
    Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)

        Dim vSql As String
        vSql = "SELECT pref_phase_id,description,(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount FROM pref_phases PP where parent_id=@parent_id  ORDER BY sort_order ASC;"

        Dim _dt As DataTable
        _dt = fp_GetChildRows(vSql, pParent_id)

        fp_PopulateNodes(_dt, pParentNode.ChildNodes)

    End Sub
#End Region

#Region "Check list"

    ''' <summary>
    ''' Sets the job-code check boxes to match the links of the selected phase. The query left-joins
    ''' every job code of the client to that phase's links, so each job code appears once with
    ''' assigned_flag 1 (linked) or 0 (not linked). Only nodes already present in the job-code tree
    ''' are changed.
    ''' </summary>
    Protected Sub fp_fillCheckList()
        Dim lsSql As String
        Dim _tn As TreeNode
        If Not treeviewPhases.SelectedNode Is Nothing Then
            Dim pPhaseId As String = treeviewPhases.SelectedNode.Value

            lsSql = " SELECT (CASE WHEN [pref_phases_job_codes].pref_phase_id IS NULL THEN 0 ELSE 1 END) AS assigned_flag, "
            lsSql += " pref_job_codes.pref_job_code_id, pref_job_codes.description, [pref_phases_job_codes].pref_phase_job_code_id"
            lsSql += " FROM pref_job_codes"
            ' The phase filter sits inside the derived table rather than in the outer WHERE;
            ' otherwise unlinked job codes, whose joined columns are NULL, would drop out of the
            ' result.
            lsSql += " LEFT JOIN (SELECT * FROM pref_phases_job_codes WHERE pref_phases_job_codes.pref_phase_id = '" & pPhaseId & "') AS pref_phases_job_codes"
            lsSql += " ON pref_job_codes.pref_job_code_id=pref_phases_job_codes.pref_job_code_id"

            ' Job codes are limited by the client id held in session, not by project type, so the
            ' result can hold rows that have no node in the tree.
            lsSql += " WHERE  pref_job_codes.ol_client_id = " & Session("gs_ol_client") & "  ORDER BY sort_order ASC"

            Dim _dt As New DataTable
            _dt = mdlData.gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)

            'put the checks
            For Each drRow As DataRow In _dt.Rows
                ' FindNode takes a value path, and a bare id matches only a root node, because a
                ' child's path also contains its ancestors' ids. Deeper nodes are reached through
                ' fp_SetChildCheck instead.
                _tn = treeviewJobCodes.FindNode(drRow("pref_job_code_id").ToString())
                If Not _tn Is Nothing Then
                    ' A linked job code is checked and any other is unchecked, so earlier check
                    ' marks that no longer match the database are cleared.
                    If drRow("assigned_flag") = 1 Then
                        _tn.Checked = True
                    Else : _tn.Checked = False
                    End If

                    'If the Node is expanded then only call the set child logic
                    If _tn.ChildNodes.Count > 0 Then
                        ' Children exist in the tree only after their parent has been expanded;
                        ' unloaded children get their state from fp_GetCheckState when they are
                        ' created.
                        fp_SetChildCheck(_tn, _dt)
                    End If
                End If
            Next
        End If
    End Sub
#End Region

#Region "Sorting"

    ''' <summary>
    ''' Renumbers every phase of the current project type in alphabetical order of description. It
    ''' fills a DataSet, writes positions 1..n into sort_order, and saves the changes through a
    ''' command builder. For example, rows Design, Admin and Build become Admin=1, Build=2 and
    ''' Design=3. All levels share one sequence, so siblings under each parent also end up in
    ''' alphabetical order.
    ''' </summary>
    Protected Sub lnkPhaseSortAToZ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseSortAToZ.Click
        Dim lsSql As String
        Dim ds As New DataSet
        lsSql = ("select pref_phase_id,sort_order,description from pref_phases where pref_project_types_id='" + Me.ViewState("ID").ToString() + "' order by description Asc")


        Dim MyDataAdapter As New SqlDataAdapter(lsSql, CType(Session("cnGlobal"), SqlConnection))
        MyDataAdapter.Fill(ds)

        ' SqlCommandBuilder creates the UPDATE command from the SELECT, which is why pref_phase_id
        ' must stay in the column list. With OverwriteChanges, the generated WHERE matches on the
        ' key alone and ignores the original column values.
        Dim cmd As New SqlCommandBuilder(MyDataAdapter)
        cmd.ConflictOption = ConflictOption.OverwriteChanges

        If Not ds Is Nothing Then
            For Each dr As DataRow In ds.Tables(0).Rows
                dr.BeginEdit()
                ' IndexOf gives the zero-based position in the order the rows were filled, so
                ' adding 1 makes the first description sort_order 1.
                dr("sort_order") = ds.Tables(0).Rows.IndexOf(dr) + 1
                dr.EndEdit()
            Next
        End If

        ' Update sends only rows whose sort_order changed, through the generated UPDATE command.
        MyDataAdapter.Update(ds)

        ' The tree is rebuilt so the nodes appear in the new sort_order.
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()

    End Sub

    ''' <summary>
    ''' Same renumbering as the A-to-Z handler, but with descriptions in descending order, so the
    ''' last name alphabetically gets sort_order 1.
    ''' </summary>
    Protected Sub lnkPhaseSortZToA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseSortZToA.Click
        Dim lsSql As String
        Dim ds As New DataSet
        lsSql = ("select pref_phase_id,sort_order,description from pref_phases where pref_project_types_id='" + Me.ViewState("ID").ToString() + "' order by description desc")


        Dim MyDataAdapter As New SqlDataAdapter(lsSql, CType(Session("cnGlobal"), SqlConnection))
        MyDataAdapter.Fill(ds)

        Dim cmd As New SqlCommandBuilder(MyDataAdapter)
        cmd.ConflictOption = ConflictOption.OverwriteChanges

        If Not ds Is Nothing Then
            For Each dr As DataRow In ds.Tables(0).Rows
                dr.BeginEdit()
                dr("sort_order") = ds.Tables(0).Rows.IndexOf(dr) + 1
                dr.EndEdit()
            Next
        End If

        MyDataAdapter.Update(ds)

        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()

    End Sub

    ''' <summary>
    ''' Renumbers the job codes of the current project type alphabetically, in the same way as the
    ''' phase sort, then rebuilds the job-code tree.
    ''' </summary>
    Protected Sub lnkSortTasksAToZ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSortTasksAToZ.Click
        Dim lsSql As String
        Dim ds As New DataSet
        lsSql = ("select pref_job_code_id,sort_order,description from pref_job_codes where pref_project_types_id = '" + Me.ViewState("ID").ToString() + "' order by description Asc")

        Dim MyDataAdapter As New SqlDataAdapter(lsSql, CType(Session("cnGlobal"), SqlConnection))
        MyDataAdapter.Fill(ds)

        Dim cmd As New SqlCommandBuilder(MyDataAdapter)
        cmd.ConflictOption = ConflictOption.OverwriteChanges

        If Not ds Is Nothing Then
            For Each dr As DataRow In ds.Tables(0).Rows
                dr.BeginEdit()
                dr("sort_order") = ds.Tables(0).Rows.IndexOf(dr) + 1
                dr.EndEdit()
            Next
        End If

        MyDataAdapter.Update(ds)

        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()

    End Sub

    ''' <summary>
    ''' Renumbers job codes in reverse alphabetical order, the first row of the descending query
    ''' getting 1.
    ''' </summary>
    Protected Sub lnkSortTasksZToA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSortTasksZToA.Click
        Dim lsSql As String
        Dim ds As New DataSet
        lsSql = ("select pref_job_code_id,sort_order,description from pref_job_codes where pref_project_types_id = '" + Me.ViewState("ID").ToString() + "' order by description Desc")

        Dim MyDataAdapter As New SqlDataAdapter(lsSql, CType(Session("cnGlobal"), SqlConnection))
        MyDataAdapter.Fill(ds)

        Dim cmd As New SqlCommandBuilder(MyDataAdapter)
        cmd.ConflictOption = ConflictOption.OverwriteChanges

        If Not ds Is Nothing Then
            For Each dr As DataRow In ds.Tables(0).Rows
                dr.BeginEdit()
                dr("sort_order") = ds.Tables(0).Rows.IndexOf(dr) + 1
                dr.EndEdit()
            Next
        End If

        MyDataAdapter.Update(ds)

        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
    End Sub

#End Region

    ''' <summary>
    ''' Walks the loaded descendants of a job-code node depth first. Each one is set checked or
    ''' unchecked from the assigned_flag of its row in the checklist table that fp_fillCheckList
    ''' built. The table is searched with DataTable.Select on the node's GUID.
    ''' </summary>
    Private Sub fp_SetChildCheck(ByVal pNode As TreeNode, ByVal _dt As DataTable)

        Dim drRow As DataRow
        Dim _tn As TreeNode

        For Each _tn In pNode.ChildNodes
            drRow = _dt.Select("pref_job_code_id = '" + _tn.Value + "'")(0)
            If Not drRow Is Nothing Then

                If drRow("assigned_flag") = 1 Then
                    _tn.Checked = True
                Else : _tn.Checked = False
                End If

                If _tn.ChildNodes.Count > 0 Then
                    ' Recursion goes only through nodes already in the tree, so unexpanded
                    ' subtrees are left to fp_GetCheckState.
                    fp_SetChildCheck(_tn, _dt)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Looks for a node with the given value only one level below the job-code roots. It returns
    ''' the first match, or Nothing when no root's direct child has that value.
    ''' </summary>
    Private Function fp_GetChildNote(ByVal pValue As String) As TreeNode

        Dim _tn As TreeNode

        For Each _tn In treeviewJobCodes.Nodes

            If _tn.ChildNodes.Count > 0 Then
                For Each _tn1 As TreeNode In _tn.ChildNodes
                    If _tn1.Value = pValue Then
                        Return _tn1
                    End If
                Next
            End If
        Next

        Return Nothing

    End Function

#End Region

#Region "JobCodes Panel"

    ''' <summary>
    ''' Loads the root job codes of the current project type. Because AND binds tighter than OR, the
    ''' WHERE reads as two branches, each repeating the project-type test: type match with a NULL
    ''' parent, or type match with the other parent value shown.
    ''' </summary>
    Private Sub PopulateJobCodeRootLevel()

        Dim vSql As String
        vSql = "SELECT pref_job_code_id,description,(SELECT COUNT(*) FROM pref_job_codes WHERE parent_id=PJC.pref_job_code_id) childnodecount FROM pref_job_codes PJC WHERE pref_project_types_id = '" & Me.ViewState("ID").ToString() & "' AND parent_ID IS NULL OR parent_id='00000000-0000-0000-0000-000000000000' AND  pref_project_types_id='" & Me.ViewState("ID").ToString() & "'  ORDER BY sort_order ASC"

        Dim _dt As DataTable
        _dt = mdlData.gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), vSql)

        ' Each created node gets its check state from the selected phase while it is built.
        PopulateJobCodeNodes(_dt, treeviewJobCodes.Nodes)
    End Sub

    ''' <summary>
    ''' Builds job-code nodes in the same way as phases, but also sets Checked. That costs one COUNT
    ''' query per node through fp_GetCheckState.
    ''' </summary>
    Private Sub PopulateJobCodeNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        For Each dr As DataRow In dt.Rows
            Dim tn As New TreeNode
            tn.Text = HttpUtility.HtmlEncode(dr("description").ToString())
            tn.Value = dr("pref_job_code_id").ToString()
            tn.SelectAction = TreeNodeSelectAction.SelectExpand
            tn.Checked = fp_GetCheckState(tn.Value)
            nodes.Add(tn)
            ''If node has child nodes, then enable on-demand populating
            tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
        Next
    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns an Object holding a Boolean. The result is True
    ''' only when the selected phase has exactly one link row for this job code. A count of 0, more
    ''' than 1, or no selected phase gives False.
    ''' </summary>
    Private Function fp_GetCheckState(ByVal pValue As String)


        If treeviewPhases.SelectedNode Is Nothing Then
            Return False
        Else
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(pref_phase_job_code_id) FROM pref_phases_job_codes WHERE pref_job_code_id='" & pValue & "' AND pref_phase_id='" & treeviewPhases.SelectedNode.Value & "'", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))) = 1 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Loads the children of an expanded job-code node, ordered by sort_order, with the same child
    ''' count so they can load on demand too.
    ''' </summary>
    Private Sub PopulateJobCodeSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)

        Dim vSql As String
        vSql = "SELECT pref_job_code_id,description,(SELECT COUNT(*) FROM pref_job_codes WHERE parent_id=PJC.pref_job_code_id) childnodecount FROM pref_job_codes PJC where parent_id=@parent_id  ORDER BY sort_order ASC;"

        Dim _dt As DataTable
        _dt = fp_GetChildRows(vSql, pParent_id)

        PopulateJobCodeNodes(_dt, pParentNode.ChildNodes)

    End Sub

    Private Function fp_GetChildRows(ByVal pSql As String, ByVal pParent_id As String) As DataTable
        Dim _dt As New DataTable
        Using cmd As New SqlCommand(pSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.AddWithValue("@parent_id", pParent_id)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(_dt)
            End Using
        End Using
        Return _dt
    End Function

#End Region

#Region "Select Jobcode"
    ''' <summary>
    ''' Fills the job-code detail panel from the selected node's row, sets up the parent fields, and
    ''' then refreshes the check boxes against the current phase. Many handlers call it directly
    ''' after rebuilding the tree, so a node must be selected before each call.
    ''' </summary>
    Protected Sub treeviewJobCodes_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeviewJobCodes.SelectedNodeChanged
        Dim pJobcodeId As String = treeviewJobCodes.SelectedNode.Value
        Dim _dt As DataTable
        Dim _dr As DataRow
        Dim lsSql As String


        lsSql = "SELECT description,bill_rate,active_flag,cap_flag,add_flag,parent_id FROM pref_job_codes WHERE pref_job_code_id = '" + pJobcodeId + "';"

        _dt = mdlData.gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)

        If _dt.Rows.Count > 0 Then
            _dr = _dt.Rows(0)
            ' Appending "" turns a DBNull description into an empty string instead of raising an
            ' error.
            txtJobCodeDetails.Text = _dr("description") & ""
            If _dr("bill_rate").ToString() <> String.Empty Then
                ' A missing bill rate shows as 0. Otherwise the stored value is parsed and turned
                ' back into text, and gf_ApplyFormat at the end formats it as currency.
                txtBillRate.Text = CStr(Decimal.Parse(_dr("bill_rate")))
            Else
                txtBillRate.Text = CStr(0)
            End If

            ' Flags are compared as text against "0", so any other stored value, including NULL
            ' shown as "", counts as set.
            If _dt.Rows(0)("active_flag").ToString() <> "0" Then
                chkJovcodeActive.Checked = True
            Else : chkJovcodeActive.Checked = False
            End If
            ' A nonzero cap_flag selects Basic and zero selects Additional; the two radios are
            ' always set as a pair.
            If _dt.Rows(0)("cap_flag").ToString() <> "0" Then
                radBasic.Checked = True
                radAdditional.Checked = False
            Else : radBasic.Checked = False
                radAdditional.Checked = True
            End If
            If _dt.Rows(0)("add_flag").ToString() <> "0" Then
                chkJobAdd.Checked = True
            Else
                chkJobAdd.Checked = False
            End If
        End If

        'DETAILS PANEL - PARENT TO SET
        If treeviewJobCodes.SelectedNode.Parent Is Nothing = False Then
            radBasic.Enabled = False
            radAdditional.Enabled = False
            txtJobcodeParent.Text = HttpUtility.HtmlDecode(treeviewJobCodes.SelectedNode.Parent.Text)
            hdnParentJojcodeId.Value = _dt.Rows(0).Item("parent_id").ToString
        Else
            txtJobcodeParent.Text = ""
            radBasic.Enabled = True
            radAdditional.Enabled = True
        End If

        _dt.Dispose()
        _dr = Nothing

        ' Each selection change reapplies the phase links to the visible check boxes.
        fp_fillCheckList()

        ' The bill rate is shown in the application's currency format; update_JobCodes converts it
        ' back before saving.
        gf_ApplyFormat(AOCulture.Format.AOCurrency, txtBillRate)

    End Sub
#End Region

#Region "Treecheckchanged"

    ''' <summary>
    ''' Re-entry guard for the check-changed handler. That handler sets Checked on other nodes and
    ''' selects nodes, which can raise the same events again within one request. It is an instance
    ''' field, so it lasts only for the current request.
    ''' </summary>
    Private _inCheckChanged As Boolean
    ''' <summary>
    ''' Runs only when a box's posted state differs from the database. On a check it first links
    ''' every ancestor, then cascades to all descendants, then links the node itself. On an uncheck
    ''' it removes the node's links and its descendants' links but leaves ancestors alone.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodeCheckChanged(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodeCheckChanged
        ' Mono raises this whenever Checked is set (by this code too, and for every posted box): act only on a real change
        If _inCheckChanged OrElse e.Node.Checked = fp_GetCheckState(e.Node.Value) Then Exit Sub
        _inCheckChanged = True

        If Not treeviewPhases.SelectedNode Is Nothing Then
            ' Ancestors are handled before the node, so a checked child never exists without its
            ' parents also being linked to the phase.
            AssignParents(e.Node.Checked, e.Node.Value, e.Node)

            ' Expanding every level first makes on-demand children load, so the cascade below
            ' reaches the whole subtree and not only the loaded part.
            e.Node.ExpandAll()
            ' Descendants are changed in the database and in the tree before the node's own row is
            ' written.
            CheckUncheckNodes(e.Node.Checked, e.Node.Value, e.Node)

            Dim pPhaseId As String = treeviewPhases.SelectedNode.Value

            Dim dbPhasescodes As New pref_phases_job_codes

            If e.Node.Checked Then

                dbPhasescodes.ol_client_id = CInt(Session("gs_ol_client").ToString())
                ' Each link row gets a new GUID key; the phase and job code ids are parsed from
                ' the node values, which must be GUID strings.
                dbPhasescodes.pref_phase_job_code_id = Guid.NewGuid
                dbPhasescodes.pref_phase_id = Guid.Parse(pPhaseId)
                dbPhasescodes.pref_job_code_id = Guid.Parse(e.Node.Value)

                dbPhasescodes.Insert_pref_phases_job_codes()
            Else
                ' An uncheck deletes by the phase and job code pair, so it does not need to know
                ' the link row's key.
                dbPhasescodes.Delete_pref_phase_job_code_By_PhaseID(Guid.Parse(pPhaseId), Guid.Parse(e.Node.Value))
            End If

            ' selected after the write: Mono raises SelectedNodeChanged here, which reloads every box from the database
            e.Node.Selected = True
            ' The handler is called directly with the same sender, and it resets the detail panel
            ' and every box from the database.
            treeviewJobCodes_SelectedNodeChanged(sender, Nothing)
        End If
        ' The guard is cleared at the end so later check changes in the same request are
        ' processed.
        _inCheckChanged = False

    End Sub

    ''' <summary>
    ''' Walks from a node up to the root, one ancestor per call. When checking, it marks each
    ''' ancestor checked and inserts a link row for it and the selected phase. When unchecking, it
    ''' changes nothing but still walks to the root. For example, checking C under B under A inserts
    ''' links for B and then A.
    ''' </summary>
    Private Sub AssignParents(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As TreeNode)

        If Not pnode.Parent Is Nothing Then

            pnode = pnode.Parent
            ' The parameters are reassigned to the parent, so the recursive call continues from
            ' one level higher.
            pValue = pnode.Value

            ' Reads the selected phase directly; the only caller checks beforehand that one is
            ' selected.
            Dim pPhaseId As String = treeviewPhases.SelectedNode.Value

            Dim dbPhasescodes As New pref_phases_job_codes

            If pChecked Then
                pnode.Checked = pChecked

                dbPhasescodes.ol_client_id = CInt(Session("gs_ol_client").ToString())
                dbPhasescodes.pref_phase_job_code_id = Guid.NewGuid
                dbPhasescodes.pref_phase_id = Guid.Parse(pPhaseId)
                dbPhasescodes.pref_job_code_id = Guid.Parse(pValue)

                dbPhasescodes.Insert_pref_phases_job_codes()
            End If

            AssignParents(pChecked, pValue, pnode)
        End If

    End Sub

    ''' <summary>
    ''' Depth first over the node's current children: each child gets the new Checked value, and its
    ''' link row for the selected phase is inserted or deleted. One pref_phases_job_codes object is
    ''' reused for every insert, each with a new key.
    ''' </summary>
    Private Sub CheckUncheckNodes(ByVal pChecked As Boolean, ByVal pValue As String, ByVal pnode As TreeNode)

        'Assign for Node Node has been selected
        Dim pPhaseId As String = treeviewPhases.SelectedNode.Value

        Dim dbPhasescodes As New pref_phases_job_codes
        Dim _tn As TreeNode

        For Each _tn In pnode.ChildNodes
            ' Reassigning the parameter only changes the node passed to the recursive call; the
            ' For Each keeps enumerating the original node's children.
            pnode = _tn
            pValue = _tn.Value

            _tn.Checked = pChecked

            If pChecked Then

                dbPhasescodes.ol_client_id = CInt(Session("gs_ol_client").ToString())
                dbPhasescodes.pref_phase_job_code_id = Guid.NewGuid
                dbPhasescodes.pref_phase_id = Guid.Parse(pPhaseId)
                dbPhasescodes.pref_job_code_id = Guid.Parse(pValue)

                dbPhasescodes.Insert_pref_phases_job_codes()

            Else
                dbPhasescodes.Delete_pref_phase_job_code_By_PhaseID(Guid.Parse(pPhaseId), Guid.Parse(pValue))
            End If

            'If the node heirarchy has more children, then delete the records of those childs as well

            CheckUncheckNodes(pChecked, pValue, pnode)

        Next

    End Sub

    ''' <summary>
    ''' Raised when a job-code node marked PopulateOnDemand is expanded, including by ExpandAll in
    ''' the check-changed handler.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodePopulate
        PopulateJobCodeSubLevel(e.Node.Value, e.Node)
    End Sub

#End Region

#Region "Delete Phase"

    ''' <summary>
    ''' The image button and the link button in the template tab share delete_Phases.
    ''' </summary>
    Protected Sub imgbtnDeletePhases_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnDeletePhases.Click

        delete_Phases()

    End Sub

    ''' <summary>
    ''' Deletes the selected phase and everything under it. For each phase the order is: tasks and
    ''' task types, job-code links, child phases, and then the phase row, so child rows are gone
    ''' before their parent. For a root, the loaded child nodes are also walked and the same deletes
    ''' run for their ids.
    ''' </summary>
    Private Sub delete_Phases()

        If Not treeviewPhases.SelectedNode Is Nothing Then

            Dim pph As New pref_phases

            fp_DeletPhaseTasks(treeviewPhases.SelectedNode.Value)
            fp_DeletPhaseJobCodes(treeviewPhases.SelectedNode.Value)
            fp_DeleteChildPhases(treeviewPhases.SelectedNode.Value)

            pph.Delete_pref_phases(Guid.Parse(treeviewPhases.SelectedNode.Value))
            ' The node reference is kept because the loop below selects each child in turn, and
            ' the original selection is restored afterwards.
            Dim selectnode As TreeNode = treeviewPhases.SelectedNode
            'delete the child records of the slected record if the selected record is the root node
            If treeviewPhases.SelectedNode.Parent Is Nothing Then
                Dim _tn As TreeNode
                For Each _tn In treeviewPhases.SelectedNode.ChildNodes

                    _tn.Selected = True
                    fp_DeletePhase(_tn.Value)
                    fp_DeletPhaseJobCodes(_tn.Value)
                    fp_DeletPhaseTasks(_tn.Value)

                    ' fp_FindChildren works from treeviewPhases.SelectedNode, which is why each
                    ' child is selected just before the call.
                    fp_FindChildren()
                Next
            End If
            selectnode.Selected = True
            ' built again: Mono's Remove leaves the later nodes' indices, which the rendered links name
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            ' The detail controls are emptied, since the deleted phase no longer has a row to
            ' display.
            fp_ClearControls()
            LoadTemplatePhases()
        End If

    End Sub

    ''' <summary>
    ''' Recursively runs the delete steps for every loaded descendant of the selected node. Each
    ''' node is selected before its own children are processed, so SelectedNode moves down the tree
    ''' as it goes. The loop variable is Object, so its members are reached late-bound.
    ''' </summary>
    Private Sub fp_FindChildren()
        For Each node As Object In treeviewPhases.SelectedNode.ChildNodes
            node.Selected = True
            fp_DeletePhase(node.Value)
            fp_DeletPhaseJobCodes(node.Value)
            fp_DeletPhaseTasks(node.value)
            fp_FindChildren()
        Next
    End Sub

    ''' <summary>
    ''' Deletes only the pref_phases row; the callers remove its tasks and links first.
    ''' </summary>
    Private Sub fp_DeletePhase(pPhaseId As String)
        Dim pph As New pref_phases
        pph.Delete_pref_phases(Guid.Parse(pPhaseId))
    End Sub

    ''' <summary>
    ''' Database-driven subtree delete. For phase A with child B and grandchild C, it clears B's
    ''' tasks and links, recurses into B (clearing C's tasks and links and deleting C), and then
    ''' deletes B. Unexpanded children are covered too, because it reads the table instead of the
    ''' tree.
    ''' </summary>
    Private Sub fp_DeleteChildPhases(pParentId As String)
        Dim _dt As DataTable = fp_GetChildRows("SELECT pref_phase_id FROM pref_phases WHERE parent_id=@parent_id;", pParentId)
        For Each dr As DataRow In _dt.Rows
            fp_DeletPhaseTasks(dr("pref_phase_id").ToString())
            fp_DeletPhaseJobCodes(dr("pref_phase_id").ToString())
            fp_DeleteChildPhases(dr("pref_phase_id").ToString())
            fp_DeletePhase(dr("pref_phase_id").ToString())
        Next
    End Sub

    ''' <summary>
    ''' Resets the phase detail panel, for example after the displayed phase has been deleted.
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

#Region "Add Child Phase"

    ''' <summary>
    ''' Adds a placeholder child under the selected phase and selects it. Its sort_order is one
    ''' above the highest sort_order of any phase of the client, not only its siblings. For example,
    ''' a maximum of 7 gives 8, and no rows (an empty scalar) gives 1.
    ''' </summary>
    Protected Sub cmdAddChild_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddChild.Click
        If Not treeviewPhases.SelectedNode Is Nothing Then

            Dim pParentId As String = treeviewPhases.SelectedNode.Value
            Dim pParentPath As String = treeviewPhases.SelectedNode.ValuePath
            Dim dbPhases As New pref_phases

            dbPhases.pref_phase_id = Guid.NewGuid
            dbPhases.ol_client_id = CInt(Session("gs_ol_client").ToString())

            Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = " & dbPhases.ol_client_id & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If sortorder = "" Then
                dbPhases.sort_order = 1
            Else
                dbPhases.sort_order = CInt(sortorder) + 1
            End If

            ' New phases start inactive with placeholder text that the user is expected to
            ' replace.
            dbPhases.description = "Edit Description"

            dbPhases.active_flag = 0

            dbPhases.hourly_flag = 0

            dbPhases.parent_id = Guid.Parse(pParentId)

            dbPhases.Insert_pref_phases()

            'Reload the parent and then reload the full pathe Node

            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()

            ' The TreeView joins value paths with "/", so the new node's path is the parent's path
            ' plus its new id.
            pParentPath = pParentPath & "/" & dbPhases.pref_phase_id.ToString()

            ' Passing False makes fp_SelectNode expand each level of the path first, so the
            ' on-demand levels exist before the final lookup.
            fp_SelectNode(pParentPath, False)

            ' Fills the detail panel for the newly selected child.
            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Selects a node by value path after a rebuild. When pIsParent is False, it expands each
    ''' leading part of the path in turn, using vSplitArr(0) as the growing prefix. For "A/B/C" it
    ''' expands "A", then "A/B", and then looks up "A/B/C". When True, it looks the path up
    ''' directly, which only works when every level is already loaded, such as a root. A path that
    ''' is not found selects nothing.
    ''' </summary>
    Sub fp_SelectNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)

        Dim vSplitArr() As String

        If pIsParent = False Then
            'Split the Value Path

            vSplitArr = lsValuePath.Split("/")

            For i As Integer = 0 To vSplitArr.Length - 2
                treeviewPhases.FindNode(vSplitArr(0)).Expand()
                vSplitArr(0) = vSplitArr(0) & "/" & vSplitArr(i + 1)
            Next
        End If

        Dim _tn As TreeNode
        _tn = treeviewPhases.FindNode(lsValuePath)

        If Not _tn Is Nothing Then
            _tn.Selected = True
        End If

    End Sub
#End Region

#Region "Add Root Phase Node"

    ''' <summary>
    ''' Adds a placeholder root phase for the current project type. The type must be set, because
    ''' the root query filters on it; without it the new row would not show. The id is found
    ''' directly, because a root's value path is just its id.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddRoot.Click

        Dim dbPhases As New pref_phases

        dbPhases.pref_phase_id = Guid.NewGuid
        dbPhases.ol_client_id = CInt(Session("gs_ol_client").ToString())

        Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = " & dbPhases.ol_client_id & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If sortorder = "" Then
            dbPhases.sort_order = 1
        Else
            dbPhases.sort_order = CInt(sortorder) + 1
        End If

        dbPhases.description = "Edit Description"

        dbPhases.active_flag = 0

        dbPhases.hourly_flag = 0

        dbPhases.pref_project_types_id = Me.ViewState("ID")

        dbPhases.Insert_pref_phases()

        'Reload the parent and then reload the full pathe Node

        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()

        treeviewPhases.FindNode(dbPhases.pref_phase_id.ToString()).Selected = True

        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

    End Sub
#End Region

#Region "Save Phases"

    ''' <summary>
    ''' Saves the phase detail panel and the checklist grid through update_Phases.
    ''' </summary>
    Protected Sub imgbtnSavePhases_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnSavePhases.Click

        update_Phases()

    End Sub

    ''' <summary>
    ''' Saves the selected phase's fields and sets its active flag on every descendant. It then
    ''' removes links for unchecked grid rows, rebuilds the tree, selects the same node again and
    ''' shows a confirmation.
    ''' </summary>
    Private Sub update_Phases()

        If Not treeviewPhases.SelectedNode Is Nothing Then

            ' Path and depth are read before the tree is cleared, since the node objects are
            ' replaced by the rebuild.
            Dim pValuePath As String = treeviewPhases.SelectedNode.ValuePath
            Dim pIsRootNode As Boolean = (treeviewPhases.SelectedNode.Depth = 0)

            Dim pPhaseId As String = treeviewPhases.SelectedNode.Value

            'Save the current node information
            Dim dbPhases As New pref_phases

            'This is not set from the controls so need to be set different way (done below)

            dbPhases.pref_phase_id = Guid.Parse(pPhaseId)
            'Fill up all the members with the controls data
            If txtPhaseDetails.Text.Trim() <> String.Empty Then
                ' A blank description is not assigned, so the record's default is used instead of
                ' an empty name.
                dbPhases.description = txtPhaseDetails.Text
            End If

            If IsNumeric(txtBudgetHrs.Text.Trim) Then
                ' CInt rounds half to even, so "2.5" budget hours are stored as 2 and "3.5" as 4.
                dbPhases.allocated = CInt(txtBudgetHrs.Text.Trim)
            End If

            ' In VB CInt(True) is -1, so Math.Abs turns a checked box into 1 and an unchecked box
            ' into 0.
            dbPhases.active_flag = Math.Abs(CInt(chkActive.Checked))
            dbPhases.hourly_flag = Math.Abs(CInt(chkHourly.Checked))

            dbPhases.add_flag = Math.Abs(CInt(chkPhaseAdd.Checked))

            dbPhases.Update_pref_phases(Guid.Parse(pPhaseId))
            dbPhases = Nothing

            'Update the active flag of the child nodes

            Dim lsSQL As String

            ' The recursive CTE starts from every phase, tagged with its own id in
            ' pref_phase_id_all. Each step climbs to the parent and carries the tag along. Rows
            ' whose pref_phase_id is the saved phase therefore have, as tags, that phase and all
            ' its descendants. For A→B→C, saving A updates A, B and C. DISTINCT removes the
            ' repeats that the LEFT JOIN creates.
            lsSQL = lsSQL & "WITH DirectReports ([pref_phase_id], [parent_id], pref_phase_id_all) AS"
            lsSQL = lsSQL & " ( SELECT a.[pref_phase_id], a.[parent_id], a.[pref_phase_id] AS pref_phase_id_all"
            lsSQL = lsSQL & " FROM pref_phases a LEFT JOIN pref_phases b	ON a.pref_phase_id=b.parent_id"

            lsSQL = lsSQL & ""
            lsSQL = lsSQL & " UNION ALL"
            lsSQL = lsSQL & ""
            lsSQL = lsSQL & " SELECT e.[pref_phase_id], e.[parent_id], pref_phase_id_all "
            lsSQL = lsSQL & " FROM [pref_phases] AS e INNER JOIN DirectReports AS d ON e.[pref_phase_id] = d.[parent_id] )"

            lsSQL = lsSQL & ""
            lsSQL = lsSQL & " UPDATE pref_phases SET active_flag = " & (Math.Abs(CInt(chkActive.Checked)))
            lsSQL = lsSQL & " WHERE pref_phase_id IN ("
            lsSQL = lsSQL & " SELECT DISTINCT pref_phase_id_all"
            lsSQL = lsSQL & " FROM DirectReports"
            lsSQL = lsSQL & " WHERE [pref_phase_id] = '" & pPhaseId & "'"
            lsSQL = lsSQL & " );"

            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

            'Save the checked information
            Dim dbPhasescodes As New pref_phases_job_codes
            Dim i As Integer
            ' Each grid row with a link key in its first cell and an unchecked box has that link
            ' deleted by key. Rows rendered as blank (&nbsp; or empty) are padding, and the delete
            ' is skipped for them.
            For i = 0 To gridCheckList.Items.Count - 1

                'if the row is not blank (blank rows are avialble to force the horizontal scroll bar), then
                'if the checkbox is unchecked, delete the record in pref_phases_job_code

                If gridCheckList.Items().Item(i).Cells(0).Text & "" <> "&nbsp;" And gridCheckList.Items().Item(i).Cells(0).Text & "" <> "" Then
                    If (DirectCast(gridCheckList.Items().Item(i).FindControl("chkAssignedFlag"), CheckBox).Checked = False) Then
                        dbPhasescodes.Delete_pref_phases_job_codes(Guid.Parse(gridCheckList.Items().Item(i).Cells(0).Text & ""))
                    End If
                ElseIf gridCheckList.Items().Item(i).Cells(0).Text & "" = "&nbsp;" Or gridCheckList.Items().Item(i).Cells(0).Text & "" = "" Then
                    Dim cbCurrentValue As Integer = CInt(DirectCast(gridCheckList.Items().Item(i).FindControl("chkAssignedFlag"), CheckBox).Checked)
                End If
            Next

            ' Roots are selected by path directly, and deeper nodes have their path expanded
            ' first, because pIsRootNode is passed as pIsParent.
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            fp_SelectNode(pValuePath, pIsRootNode)
            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
            ' The confirmation runs through the client function gf_DisplayUpdateAddMessage when
            ' the page renders.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project phase updated successfully.','MID'); </script>")

        End If

    End Sub

#End Region

#Region "Cancel Phases"

    ''' <summary>
    ''' Makes the selected phase a root by setting its parent_id to NULL, but only when a parent is
    ''' shown. It then rebuilds the tree and clears the parent box.
    ''' </summary>
    Private Sub clear_Phase_Parent()


        If txtParentPhase.Text <> "" Then
            If Not treeviewPhases.SelectedNode Is Nothing Then
                Dim pPhaseId As String = treeviewPhases.SelectedNode.Value


                Dim dbPhase As New pref_phases
                dbPhase.pref_phase_id = Guid.Parse(pPhaseId)
                dbPhase.description = txtPhaseDetails.Text
                dbPhase.parent_id = Nothing

                Dim lsSQL As String

                ' The change is written with this UPDATE statement; the pref_phases object filled
                ' above is not saved.
                lsSQL = "UPDATE pref_phases SET parent_id= NULL  WHERE pref_phase_id = '" & pPhaseId & "';"

                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

                treeviewPhases.Nodes.Clear()
                fp_PopulateRootLevel()
                txtParentPhase.Text = ""

            End If
        End If

    End Sub

#End Region

#End Region

#Region "JobCodes Panel"

#Region "Add Child JobCode"

    ''' <summary>
    ''' Adds a placeholder job code under the selected one and selects it. Here sort_order is one
    ''' above the highest among that parent's children, so the first child of a parent gets 1.
    ''' cap_flag follows the radios; if neither is checked, it keeps the record's default.
    ''' </summary>
    Protected Sub cmdAddChildJobcode_Click()
        If Not treeviewJobCodes.SelectedNode Is Nothing Then

            Dim pParentId As String = treeviewJobCodes.SelectedNode.Value
            Dim pParentPath As String = treeviewJobCodes.SelectedNode.ValuePath
            Dim dbJobCodes As New pref_job_codes

            dbJobCodes.pref_job_code_id = Guid.NewGuid
            dbJobCodes.ol_client_id = CInt(Session("gs_ol_client").ToString())


            Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = " & dbJobCodes.ol_client_id & "  AND parent_id='" & pParentId.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If sortorder = "" Then
                dbJobCodes.sort_order = 1
            Else
                dbJobCodes.sort_order = CInt(sortorder) + 1
            End If

            dbJobCodes.description = "Edit Description"
            If radBasic.Checked Then
                dbJobCodes.cap_flag = 1
            ElseIf radAdditional.Checked Then
                dbJobCodes.cap_flag = 0
            End If

            dbJobCodes.active_flag = 0
            dbJobCodes.parent_id = Guid.Parse(pParentId)
            ' The project type is set on children too, so the sort-by-description handlers, which
            ' filter on type, include them.
            dbJobCodes.pref_project_types_id = Me.ViewState("ID")

            dbJobCodes.Insert_pref_job_codes()

            'Reload the parent and then reload the full pathe Node

            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()

            ' Same value-path building as for phases: parent path, "/", new id.
            pParentPath = pParentPath & "/" & dbJobCodes.pref_job_code_id.ToString()

            fp_SelectJobCodeNode(pParentPath, False)

            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Job-code version of fp_SelectNode with the same prefix expansion. Here the FindNode result
    ''' is used directly, so the path must exist in the rebuilt tree.
    ''' </summary>
    Sub fp_SelectJobCodeNode(ByVal lsValuePath As String, Optional ByVal pIsParent As Boolean = True)

        Dim vSplitArr() As String

        If pIsParent = False Then
            'Split the Value Path
            vSplitArr = lsValuePath.Split("/")

            For i As Integer = 0 To vSplitArr.Length - 2
                treeviewJobCodes.FindNode(vSplitArr(0)).Expand()
                vSplitArr(0) = vSplitArr(0) & "/" & vSplitArr(i + 1)
            Next
        End If

        treeviewJobCodes.FindNode(lsValuePath).Selected = True
    End Sub
#End Region

#Region "Delete job codes"

    ''' <summary>
    ''' The image button and the link button share delete_JobCodes; the confirm text comes from
    ''' Page_PreRender.
    ''' </summary>
    Protected Sub btnDeleteJobcodes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteJobcodes.Click
        delete_JobCodes()
    End Sub

    ''' <summary>
    ''' Deletes the selected job code unless slips use it. "In use" means the query, with NODEID
    ''' replaced by an id, counts time_expense rows reached through project_job_code. For a root,
    ''' loaded children are checked and deleted one by one until the first used child. For root R
    ''' with children X (unused), Y (used) and Z, X is deleted, Y stops the loop, and Z and R are
    ''' kept with an alert.
    ''' </summary>
    Private Sub delete_JobCodes()
        If Not treeviewJobCodes.SelectedNode Is Nothing Then
            Dim strCount As String = ""
            Dim jobFoundForDeleted As Boolean = False
            Dim strQuery As String = "SELECT COUNT(PJC.pref_job_code_id) FROM pref_job_codes PJC INNER JOIN project_job_code JC ON PJC.pref_job_code_id = JC.pref_job_code_id INNER JOIN time_expense TE  ON JC.project_job_code_id = TE.job_code_id WHERE PJC.pref_job_code_id ='NODEID'"
            Dim dbJobCodes As New pref_job_codes
            'delete the child records of the slected record if the selected record is the root node
            If treeviewJobCodes.SelectedNode.Parent Is Nothing Then
                Dim _tn As TreeNode
                For Each _tn In treeviewJobCodes.SelectedNode.ChildNodes
                    strCount = strQuery.Replace("NODEID", _tn.Value)
                    strCount = gf_ExecuteQueryScalar(strCount, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    ' An empty scalar result counts as zero uses.
                    If strCount = "" Then
                        strCount = "0"
                    End If
                    If CInt(strCount) > 0 Then
                        jobFoundForDeleted = True
                        Exit For
                    End If
                    ' A child is deleted as soon as it passes its own check, before later siblings
                    ' are checked.
                    dbJobCodes.Delete_pref_job_codes(Guid.Parse(_tn.Value))
                Next
            End If
            If jobFoundForDeleted = False Then
                strCount = strQuery.Replace("NODEID", treeviewJobCodes.SelectedNode.Value)
                strCount = gf_ExecuteQueryScalar(strCount, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                If strCount = "" Then
                    strCount = "0"
                End If
                If CInt(strCount) > 0 Then
                    jobFoundForDeleted = True
                Else

                    dbJobCodes.Delete_pref_job_codes(Guid.Parse(treeviewJobCodes.SelectedNode.Value))

                    ' After a child is deleted, its parent's remaining children are counted in the
                    ' database. When none are left, Update_pref_job_codes is called on the parent
                    ' with a new, unfilled object.
                    If treeviewJobCodes.SelectedNode.Parent Is Nothing = False Then
                        ' if deleted child node exist then update child count check ,change starts
                        strCount = "SELECT COUNT(pref_job_code_id) FROM pref_job_codes WHERE parent_id='" + treeviewJobCodes.SelectedNode.Parent.Value + "'"
                        strCount = gf_ExecuteQueryScalar(strCount, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If CInt(strCount) = 0 Then
                            Dim dsg As New pref_job_codes
                            dsg.Update_pref_job_codes(Guid.Parse(treeviewJobCodes.SelectedNode.Parent.Value))
                        End If
                        ' if deleted child node exist then update child count check ,change ends
                    End If

                    ' The tree is rebuilt only when a delete actually happened; on the in-use path
                    ' the tree stays as it was.
                    treeviewJobCodes.Nodes.Clear()
                    PopulateJobCodeRootLevel()
                    fp_JobCodeClearControls()
                    LoadTemplateJobcodes()
                End If
            End If
            ' The flag is reset before the alert, although it is a local variable.
            If jobFoundForDeleted = True Then
                jobFoundForDeleted = False
                Alert.Show("This Job code cannot be deleted as it is in use by the slips.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the job-code panel, with Basic as the default cap choice.
    ''' </summary>
    Public Sub fp_JobCodeClearControls()
        txtJobCodeDetails.Text = ""
        txtBillRate.Text = ""
        chkJovcodeActive.Checked = False
        radAdditional.Checked = False
        radBasic.Checked = True
    End Sub
#End Region

#Region "Save"

    Protected Sub imgbtnSaveJobcodes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnSaveJobcodes.Click

        update_JobCodes()

    End Sub

    ''' <summary>
    ''' Saves the selected job code's fields and sets its active flag on all its descendants. It
    ''' then rebuilds the tree, selects the node again and shows a confirmation.
    ''' </summary>
    Private Sub update_JobCodes()
        If Not treeviewJobCodes.SelectedNode Is Nothing Then


            ' The bill rate is converted from the application's currency text to a system decimal
            ' string first, so IsNumeric and CDbl below can read it; it is formatted again at the
            ' end.
            txtBillRate.Text = gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtBillRate.Text.Trim())


            Dim pValuePath As String = treeviewJobCodes.SelectedNode.ValuePath
            Dim pIsRootNode As Boolean = (treeviewJobCodes.SelectedNode.Depth = 0)

            Dim pJobcodeId As String = treeviewJobCodes.SelectedNode.Value

            Dim dbJc As New pref_job_codes

            dbJc.pref_job_code_id = Guid.Parse(pJobcodeId)

            If txtJobCodeDetails.Text.Trim() <> String.Empty Then
                dbJc.description = txtJobCodeDetails.Text
            End If

            If IsNumeric(txtBillRate.Text.Trim()) Then
                ' A non-numeric rate is not assigned, so the record keeps its default for
                ' bill_rate.
                dbJc.bill_rate = CDbl(txtBillRate.Text.Trim())
            End If

            'make cap_flag value 1 if basic radiobutton is selected, 0 if Add
            If radBasic.Checked = True Then
                ' If neither radio is checked, cap_flag is not assigned.
                dbJc.cap_flag = 1
            End If

            If radAdditional.Checked = True Then
                dbJc.cap_flag = 0
            End If

            dbJc.active_flag = Math.Abs(CInt(chkJovcodeActive.Checked))

            dbJc.add_flag = Math.Abs(CInt(chkJobAdd.Checked))

            dbJc.Update_pref_job_codes(Guid.Parse(pJobcodeId))

            'Update the active flag of the child nodes

            Dim lsSQL As String

            ' Same climbing CTE as update_Phases: every job code tagged with itself, each tag
            ' carried up to its ancestors. Filtering on the saved id gives that code plus all its
            ' descendants, and all of them get the new active flag.
            lsSQL = lsSQL & "WITH DirectReports ([pref_job_code_id], [parent_id], pref_job_code_id_all) AS"
            lsSQL = lsSQL & " ( SELECT a.[pref_job_code_id], a.[parent_id], a.[pref_job_code_id] AS pref_job_code_id_all"
            lsSQL = lsSQL & " FROM pref_job_codes a LEFT JOIN pref_job_codes b	ON a.pref_job_code_id=b.parent_id"

            lsSQL = lsSQL & ""
            lsSQL = lsSQL & " UNION ALL"
            lsSQL = lsSQL & ""
            lsSQL = lsSQL & " SELECT e.[pref_job_code_id], e.[parent_id], pref_job_code_id_all "
            lsSQL = lsSQL & " FROM [pref_job_codes] AS e INNER JOIN DirectReports AS d ON e.[pref_job_code_id] = d.[parent_id] )"

            lsSQL = lsSQL & ""
            lsSQL = lsSQL & " UPDATE pref_job_codes SET active_flag = " & (Math.Abs(CInt(chkJovcodeActive.Checked)))
            lsSQL = lsSQL & " WHERE pref_job_code_id IN ("
            lsSQL = lsSQL & " SELECT DISTINCT pref_job_code_id_all"
            lsSQL = lsSQL & " FROM DirectReports"
            lsSQL = lsSQL & " WHERE [pref_job_code_id] = '" & pJobcodeId & "'"
            lsSQL = lsSQL & " );"

            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

            'Reload the parent and then reload the full pathe Node

            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            ' Same selection restore as for phases: roots by path, deeper nodes through expansion.
            fp_SelectJobCodeNode(pValuePath, pIsRootNode)
            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project job code updated successfully.','MID'); </script>")

            gf_ApplyFormat(AOCulture.Format.AOCurrency, txtBillRate)

        End If

    End Sub


    ''' <summary>
    ''' Writes one link change for the selected phase. Unchecking passes pValue to
    ''' Delete_pref_phases_job_codes; checking inserts a new link with pValue as the job code id. A
    ''' phase must be selected before it is called.
    ''' </summary>
    Private Sub fp_AssignJobCodes(ByVal pChecked As Boolean, ByVal pValue As String)

        Dim pPhaseId As String = treeviewPhases.SelectedNode.Value

        Dim dbPhasescodes As New pref_phases_job_codes


        If Not pChecked Then

            dbPhasescodes.Delete_pref_phases_job_codes(Guid.Parse(pValue))

        Else

            dbPhasescodes.ol_client_id = CInt(Session("gs_ol_client").ToString())
            dbPhasescodes.pref_phase_job_code_id = Guid.NewGuid
            dbPhasescodes.pref_phase_id = Guid.Parse(pPhaseId)
            dbPhasescodes.pref_job_code_id = Guid.Parse(pValue)

            dbPhasescodes.Insert_pref_phases_job_codes()

        End If

    End Sub

#End Region

#Region "Select Phase"
    ''' <summary>
    ''' Fills the phase detail panel and decides whether the job-code tree is shown for the selected
    ''' phase. Many handlers call it directly after changing the selection; it returns early when
    ''' nothing is selected.
    ''' </summary>
    Protected Sub treeviewPhases_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeviewPhases.SelectedNodeChanged

        Try
            If treeviewPhases.SelectedValue = "" Then
                Exit Sub
            End If

            Dim pPhaseId As String = treeviewPhases.SelectedNode.Value
            Dim _dt As DataTable
            Dim _dr As DataRow
            Dim lsSQL As String


            lsSQL = "SELECT description,active_flag,hourly_flag,add_flag,parent_id, allocated FROM pref_phases WHERE pref_phase_id = '" + pPhaseId + "';"

            _dt = mdlData.gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

            If _dt.Rows.Count > 0 Then
                _dr = _dt.Rows(0)
                txtPhaseDetails.Text = _dr("description") & ""

                ' Children are counted in the database, not in the tree, so an unexpanded parent
                ' is still treated as a parent.
                If CDbl(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM pref_phases WHERE parent_id = '" + pPhaseId + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "") = 0 Then
                    'child.  We get these budget hours form the pref_phases table
                    txtBudgetHrs.Text = _dr("allocated") & ""
                    txtBudgetHrs.Enabled = True
                Else
                    'get the overall total of all the lowest level children
                    lsSQL = "WITH DirectReports ([pref_phase_id], [parent_id], total_allocated)"
                    lsSQL = lsSQL & " AS"
                    lsSQL = lsSQL & " ("
                    lsSQL = lsSQL & "	SELECT a.[pref_phase_id], a.[parent_id], "
                    lsSQL = lsSQL & "	CASE WHEN b.[pref_phase_id] IS NULL THEN a.[allocated] END AS total_allocated"
                    lsSQL = lsSQL & "	FROM pref_phases a LEFT JOIN pref_phases b"
                    lsSQL = lsSQL & "	ON a.pref_phase_id=b.parent_id "
                    lsSQL = lsSQL & " "
                    lsSQL = lsSQL & "   UNION ALL"
                    lsSQL = lsSQL & " "
                    lsSQL = lsSQL & " "
                    lsSQL = lsSQL & "   SELECT e.[pref_phase_id], e.[parent_id], total_allocated"
                    lsSQL = lsSQL & "   FROM [pref_phases] AS e"
                    lsSQL = lsSQL & "   INNER JOIN DirectReports AS d"
                    lsSQL = lsSQL & "   ON e.[pref_phase_id] = d.[parent_id]"
                    lsSQL = lsSQL & " )"
                    lsSQL = lsSQL & " "
                    lsSQL = lsSQL & " SELECT SUM(total_allocated)"
                    lsSQL = lsSQL & " FROM DirectReports"
                    lsSQL = lsSQL & " WHERE [pref_phase_id] = '" + pPhaseId + "'"

                    txtBudgetHrs.Text = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    ' A parent's hours are computed, so the box is read-only; only leaves are
                    ' edited directly.
                    txtBudgetHrs.Enabled = False
                End If
                ' Same text test as for job codes: any value other than "0" counts as set.
                If _dt.Rows(0)("active_flag").ToString() <> "0" Then
                    chkActive.Checked = True
                Else : chkActive.Checked = False
                End If
                If _dt.Rows(0)("hourly_flag").ToString() <> "0" Then
                    chkHourly.Checked = True
                Else : chkHourly.Checked = False
                End If
                If _dt.Rows(0)("add_flag").ToString() <> "0" Then
                    chkPhaseAdd.Checked = True
                Else : chkPhaseAdd.Checked = False
                End If
                If treeviewPhases.SelectedNode.Parent Is Nothing = False Then

                    ' The node text was HTML-encoded when the node was built, so it is decoded
                    ' before being shown as plain text.
                    txtParentPhase.Text = HttpUtility.HtmlDecode(treeviewPhases.SelectedNode.Parent.Text)
                    hdnParentPhaseId.Value = _dr("parent_id").ToString


                Else : txtParentPhase.Text = ""
                End If
            End If

            _dt.Dispose()
            _dr = Nothing

            ' Hourly can only be changed on root phases; for child phases the box is disabled.
            If treeviewPhases.SelectedNode.Parent Is Nothing = False Then
                ' General Phase
                chkHourly.Enabled = False
            Else
                ' Labor Phase
                chkHourly.Enabled = True
            End If


            Dim blnChildPresent As Boolean
            ' The job-code tree is hidden when the selected phase has loaded children. It is also
            ' hidden when the phase has children still waiting to load on demand. Only when
            ' neither applies is it shown, with check states from fp_fillCheckList.
            If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                treeviewJobCodes.Visible = False

                blnChildPresent = True
            Else
                treeviewJobCodes.Visible = True

                fp_fillCheckList()

            End If


            If blnChildPresent = False Then
                If treeviewPhases.SelectedNode.PopulateOnDemand Then

                    treeviewJobCodes.Visible = False

                Else
                    treeviewJobCodes.Visible = True
                End If
            End If


        Catch ex As Exception
            ' Errors while loading a phase are shown as an alert and do not stop the page.
            Alert.Show("The selected phase could not be loaded.")
        End Try

    End Sub
#End Region

#Region "Template Tab"

    ''' <summary>
    ''' update_Phases registers its own message as well; this adds a second message as a startup
    ''' script.
    ''' </summary>
    Protected Sub lnkbtnSavePhases_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnSavePhases.Click
        update_Phases()
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Protected Sub lnkbtnDeletePhases_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnDeletePhases.Click
        delete_Phases()
    End Sub

    Protected Sub lnkbtnDeleteJobcodes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnDeleteJobcodes.Click
        delete_JobCodes()
    End Sub

    Protected Sub cmdClearPhaseParent_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearPhaseParent.Click
        clear_Phase_Parent()
    End Sub

    Protected Sub btnPhaseOk_Click(sender As Object, e As EventArgs) Handles btnPhaseOk.Click
    End Sub

    ''' <summary>
    ''' Inserts a copy of a DataRow as a pref_phases record with active_flag 1. The new GUID is
    ''' replaced by the row's own pref_phase_id before insert, so the copy keeps the source id. Rows
    ''' with a parent return the text phase id, ";", parent id and a quote character; others return
    ''' "".
    ''' </summary>
    Private Function fp_InsertPhase(dRow As DataRow) As String
        Dim dbPhases As New pref_phases
        Dim lsbackupkey As String = ""

        dbPhases.pref_phase_id = Guid.NewGuid
        dbPhases.ol_client_id = CInt(Session("gs_ol_client").ToString())


        ' Sort order is one above the highest of the client's phases, as in the other add
        ' handlers.
        Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = " & dbPhases.ol_client_id & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If sortorder = "" Then
            dbPhases.sort_order = 1
        Else
            dbPhases.sort_order = CInt(sortorder) + 1
        End If


        dbPhases.description = CType(dRow.Item("description"), String)


        dbPhases.active_flag = 1

        dbPhases.hourly_flag = 0
        dbPhases.pref_phase_id = CType(dRow.Item("pref_phase_id"), Guid)

        If dRow("parent_id").ToString <> "" AndAlso dRow("parent_id").ToString <> "00000000-0000-0000-0000-000000000000" Then
            lsbackupkey = dbPhases.pref_phase_id.ToString + ";" + dRow("parent_id").ToString + "'"
        End If

        dbPhases.Insert_pref_phases()
        Return lsbackupkey

    End Function
    ''' <summary>
    ''' Inserts every row of dtTemp whose parent_id is pParentID, and goes down recursively from
    ''' each inserted row. lsTemp is passed by value and the recursive call's return value is
    ''' dropped, so the result holds keys of direct children only.
    ''' </summary>
    Private Function fp_FindPrefPhaseChildren(dtTemp As DataTable, pParentID As String, lsTemp As String) As String

        Dim dRows() As DataRow
        dRows = dtTemp.Select("parent_id='" + pParentID + "'")
        For Each dr As DataRow In dRows
            lsTemp += fp_InsertPhase(dr)
            Call fp_FindPrefPhaseChildren(dtTemp, dr.Item("pref_phase_id").ToString, lsTemp)
        Next

        Return lsTemp

    End Function

#Region "Tree View"

    ''' <summary>
    ''' Link-button version of adding a root phase; same steps as cmdAddRoot_Click.
    ''' </summary>
    Protected Sub linkAddMainphase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkAddMainphase.Click
        Dim dbPhases As New pref_phases

        dbPhases.pref_phase_id = Guid.NewGuid
        dbPhases.ol_client_id = CInt(Session("gs_ol_client").ToString())

        Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = " & dbPhases.ol_client_id & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If sortorder = "" Then
            dbPhases.sort_order = 1
        Else
            dbPhases.sort_order = CInt(sortorder) + 1
        End If

        dbPhases.description = "Edit Description"

        dbPhases.active_flag = 0

        dbPhases.hourly_flag = 0

        dbPhases.pref_project_types_id = Me.ViewState("ID")

        dbPhases.Insert_pref_phases()

        'Reload the parent and then reload the full pathe Node

        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()

        treeviewPhases.FindNode(dbPhases.pref_phase_id.ToString()).Selected = True

        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Adds a child phase from the template tab. Unlike cmdAddChild_Click, its sort_order counts
    ''' only siblings under the same parent, and it sets the project type. It then calls
    ''' Update_pref_phases on the parent before rebuilding and selecting the new node.
    ''' </summary>
    Protected Sub linkAddChildPhase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkAddChildPhase.Click
        If Not treeviewPhases.SelectedNode Is Nothing Then

            Dim pParentId As String = treeviewPhases.SelectedNode.Value
            Dim pParentPath As String = treeviewPhases.SelectedNode.ValuePath
            Dim dbPhases As New pref_phases

            dbPhases.pref_phase_id = Guid.NewGuid
            dbPhases.ol_client_id = CInt(Session("gs_ol_client").ToString())

            Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = " & dbPhases.ol_client_id & " AND parent_id='" + pParentId + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If sortorder = "" Then
                dbPhases.sort_order = 1
            Else
                dbPhases.sort_order = CInt(sortorder) + 1
            End If

            dbPhases.description = "Edit Description"

            dbPhases.active_flag = 0

            dbPhases.hourly_flag = 0

            dbPhases.parent_id = Guid.Parse(pParentId)

            dbPhases.pref_project_types_id = Me.ViewState("ID")

            dbPhases.Insert_pref_phases()

            'Update Parent
            Dim PP As New pref_phases()
            PP.Update_pref_phases(dbPhases.parent_id)
            'Reload the parent and then reload the full pathe Node

            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()

            pParentPath = pParentPath & "/" & dbPhases.pref_phase_id.ToString()

            fp_SelectNode(pParentPath, False)

            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

        End If
    End Sub

#End Region

#Region "Tree View"

    ''' <summary>
    ''' Reuses the add-child routine, which takes no event arguments.
    ''' </summary>
    Private Sub linkAddChildJobcode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkAddChildJobcode.Click
        cmdAddChildJobcode_Click()
    End Sub

    ''' <summary>
    ''' Makes the selected job code a root by setting parent_id to NULL with a direct UPDATE, then
    ''' rebuilds the tree and clears the parent box. The pref_job_codes object filled here is not
    ''' saved.
    ''' </summary>
    Protected Sub cmdClearJobCodeParent_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearJobCodeParent.Click
        If txtJobcodeParent.Text <> "" Then
            If Not treeviewJobCodes.SelectedNode Is Nothing Then
                Dim pJobcodeId As String = treeviewJobCodes.SelectedNode.Value


                Dim dbPhase As New pref_job_codes
                dbPhase.pref_job_code_id = Guid.Parse(pJobcodeId)
                dbPhase.description = txtJobCodeDetails.Text

                Dim lsSQL As String

                lsSQL = "UPDATE pref_job_codes SET parent_id= NULL  WHERE  pref_job_code_id = '" & pJobcodeId & "';"

                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

                treeviewJobCodes.Nodes.Clear()
                PopulateJobCodeRootLevel()
                txtJobcodeParent.Text = ""

            End If
        End If

    End Sub

#Region "Add Root Phase Node"

    Protected Sub linkAddMainJobcode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkAddMainJobcode.Click
        AddRootJobcodes()
    End Sub

    ''' <summary>
    ''' Adds a placeholder root job code. Its sort_order is one above the highest of all the
    ''' client's job codes, and its cap_flag follows the radios. The new root is selected by bare
    ''' id, which works because roots have single-part value paths.
    ''' </summary>
    Private Sub AddRootJobcodes()
        Dim dbJobCodes As New pref_job_codes

        dbJobCodes.pref_job_code_id = Guid.NewGuid
        dbJobCodes.ol_client_id = CInt(Session("gs_ol_client").ToString())

        Dim sortorder As String = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = " & dbJobCodes.ol_client_id & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If sortorder = "" Then
            dbJobCodes.sort_order = 1
        Else
            dbJobCodes.sort_order = CInt(sortorder) + 1
        End If

        dbJobCodes.description = "Edit Description"

        If radBasic.Checked = True Then
            dbJobCodes.cap_flag = 1
        ElseIf radAdditional.Checked = True Then
            dbJobCodes.cap_flag = 0
        End If

        dbJobCodes.active_flag = 0

        dbJobCodes.pref_project_types_id = Me.ViewState("ID")

        dbJobCodes.Insert_pref_job_codes()

        'Reload the parent and then reload the full pathe Node

        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()

        treeviewJobCodes.FindNode(dbJobCodes.pref_job_code_id.ToString()).Selected = True

        treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Saves job codes and adds a second confirmation message as a startup script.
    ''' </summary>
    Protected Sub lnkbtnSaveJobcodes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnSaveJobcodes.Click
        update_JobCodes()
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

#End Region

    ''' <summary>
    ''' Runs after all event handlers, so the delete confirmations match the selection as it stands
    ''' after this request's changes. A phase or job code with loaded children gets the wording that
    ''' warns about sub-items. Returning false from confirm cancels the postback. Any exception here
    ''' is ignored.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try
            Dim lsConfirmString As String = "Are you sure you want to delete this job code?"
            If Not treeviewJobCodes.SelectedNode Is Nothing AndAlso treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                lsConfirmString = "Are you sure you want to delete this job code and all the sub-codes?"
            End If
            btnDeleteJobcodes.Attributes.Add("OnClick", "return confirm('" & lsConfirmString & "');")
            lnkbtnDeleteJobcodes.Attributes.Add("OnClick", "return confirm('" & lsConfirmString & "');")

            lsConfirmString = "Are you sure you want to delete this phase?"
            If Not treeviewPhases.SelectedNode Is Nothing AndAlso treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                lsConfirmString = "Are you sure you want to delete this phase and all the sub-phases?"
            End If

            imgbtnDeletePhases.Attributes.Add("OnClick", "return confirm('" & lsConfirmString & "');")
            lnkbtnDeletePhases.Attributes.Add("OnClick", "return confirm('" & lsConfirmString & "');")


            'Set custom Decimal separator and thus thousand separator at server side, i.e. dot '.' or comma ','
            hdnDecimalSeparator.Value = gf_getDecimalSeparator() '',' or '.'

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces every job code of the current project type with system defaults. It deletes them,
    ''' asks gp_LoadSystemDefaults to load the defaults with a brace-wrapped type filter, and
    ''' rebuilds the tree. It then refreshes the phase panel so the check boxes match the new job
    ''' codes.
    ''' </summary>
    Private Sub linkLoadDefJobcodes_Click(sender As Object, e As EventArgs) Handles linkLoadDefJobcodes.Click
        Dim pref As New preferences
        Dim lsSQL As String = "DELETE FROM pref_job_codes WHERE pref_project_types_id='" & Me.ViewState("ID").ToString & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        pref.gp_LoadSystemDefaults("pref_job_codes", "WHERE pref_project_types_id={" & Me.ViewState("ID").ToString & "}")
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same replacement for phases. The tree is rebuilt and its first root selected before the
    ''' panel refresh, because the handler returns early without a selection.
    ''' </summary>
    Private Sub linkLoadDefPhases_Click(sender As Object, e As EventArgs) Handles linkLoadDefPhases.Click
        Dim pref As New preferences
        Dim lsSQL As String = "DELETE FROM pref_phases WHERE pref_project_types_id='" & Me.ViewState("ID").ToString & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        pref.gp_LoadSystemDefaults("pref_phases", "WHERE pref_project_types_id={" & Me.ViewState("ID").ToString & "}")
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        If treeviewPhases.Nodes.Count > 0 Then
            treeviewPhases.Nodes(0).Selected = True
        End If
        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shared by the up and down links; sender.ID, read late-bound, tells which one was clicked.
    ''' For a child node its own full value path is kept so it can be found again by expansion. A
    ''' root is found again by its id alone.
    ''' </summary>
    Private Sub lnkPhaseMoveUp_Click(sender As Object, e As EventArgs) Handles lnkPhaseMoveUp.Click, lnkPhaseMoveDown.Click
        If Not treeviewPhases.SelectedNode Is Nothing Then

            Dim pChildPhaseId As String = treeviewPhases.SelectedNode.Value
            Dim pParentPath As String = ""

            If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                pParentPath = treeviewPhases.SelectedNode.ValuePath
            End If


            If sender.ID = lnkPhaseMoveUp.ID Then
                SetPhaseSortOrder(pChildPhaseId, treeviewPhases.SelectedNode, "MoveUp", "pref_phases")
            Else
                SetPhaseSortOrder(pChildPhaseId, treeviewPhases.SelectedNode, "MoveDown", "pref_phases")
            End If


            'Reload the parent and then reload the full path Node
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()

            If pParentPath = "" Then
                fp_SelectNode(pChildPhaseId, True)
            Else
                fp_SelectNode(pParentPath, False)
            End If

            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Job-code version of the move handler. Ordering is done by SetJobCodeSortOrder, which steps
    ''' past gaps in sort_order.
    ''' </summary>
    Private Sub lnkJobCodeMoveUp_Click(sender As Object, e As EventArgs) Handles lnkJobCodeMoveUp.Click, lnkJobCodeMoveDown.Click
        If Not treeviewJobCodes.SelectedNode Is Nothing Then

            Dim pChildJobCodeId As String = treeviewJobCodes.SelectedNode.Value
            Dim pParentPath As String = ""

            If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
                pParentPath = treeviewJobCodes.SelectedNode.ValuePath
            End If


            If sender.ID = lnkJobCodeMoveUp.ID Then
                SetJobCodeSortOrder(treeviewJobCodes.SelectedNode.Value, treeviewJobCodes.SelectedNode, "MoveUp")
            Else
                SetJobCodeSortOrder(treeviewJobCodes.SelectedNode.Value, treeviewJobCodes.SelectedNode, "MoveDown")
            End If

            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()

            If pParentPath = "" Then
                fp_SelectJobCodeNode(pChildJobCodeId, True)
            Else
                fp_SelectJobCodeNode(pParentPath, False)
            End If

            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Swaps sort_order with the sibling whose sort_order is exactly one lower (MoveUp) or one
    ''' higher (MoveDown) under the same parent. For a phase at 4, MoveUp finds the sibling at 3;
    ''' that sibling gets 4 and the phase gets 3. A gap, such as siblings at 2 and 5, means no
    ''' sibling is found and nothing moves.
    ''' </summary>
    Private Sub SetPhaseSortOrder(selNodeVal As String, _node As TreeNode, sortType As String, pTable As String)

        Dim _scurOrder As String
        Dim _sQuery As String
        Dim _sPrimaryKey As String

        If _node Is Nothing Then
            Return
        End If

        Dim dbPhases As New pref_phases()
        ' The table name chooses the key column. Only the two table names shown are handled.
        If pTable = "pref_phases" Then
            _sPrimaryKey = "pref_phase_id"
        ElseIf pTable = "pref_job_codes" Then
            _sPrimaryKey = "pref_job_code_id"
        End If


        _sQuery = "SELECT sort_order FROM " & pTable & " WHERE " & _sPrimaryKey & " = '" & selNodeVal & "';"
        _scurOrder = gf_ExecuteQueryScalar(_sQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If _scurOrder <> "" Then
            Dim _ssecRecordOrder As String
            Dim _sWhereClause As String
            Dim _ssecondRecSelNode As String

            'Select the second record

            If _node.Parent Is Nothing Then
                ' Root siblings are the rows with a NULL parent_id; children are matched by their
                ' parent's GUID.
                _sWhereClause = " AND parent_id IS NULL"
            Else
                _sWhereClause = " AND parent_id = '" & _node.Parent.Value & "'"
            End If

            If sortType = "MoveUp" Then
                _ssecRecordOrder = CStr(CInt(_scurOrder) - 1)
            Else
                _ssecRecordOrder = CStr(CInt(_scurOrder) + 1)
            End If


            _sQuery = "SELECT " & _sPrimaryKey & " FROM " & pTable & " WHERE sort_order='" & _ssecRecordOrder & "'" & _sWhereClause & ";"
            _ssecondRecSelNode = gf_ExecuteQueryScalar(_sQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If _ssecondRecSelNode <> "" Then
                'Swap the sort order
                _sQuery = "UPDATE " & pTable & " SET sort_order='" & CInt(_scurOrder) & "' WHERE " & _sPrimaryKey & "='" & _ssecondRecSelNode & "'" & _sWhereClause & ";"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                _sQuery = "UPDATE " & pTable & " SET sort_order='" & _ssecRecordOrder & "' WHERE " & _sPrimaryKey & "='" & selNodeVal & "'" & _sWhereClause & ";"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Task rows are deleted through a join on their task type before the task types themselves,
    ''' because the tasks are found through the type's phase id. Exceptions are rethrown to the
    ''' caller.
    ''' </summary>
    Private Sub fp_DeletPhaseTasks(pPhaseId As String)
        Dim lsSql As String
        Try
            lsSql = "delete pt from pref_task pt inner join pref_task_type ptt on pt.pref_task_type_id=ptt.pref_task_type_id where ptt.pref_phase_id='" + pPhaseId + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)

            lsSql = "delete from pref_task_type WHERE pref_phase_id='" + pPhaseId + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)
        Catch ex As Exception
            Throw


        End Try


    End Sub

    ''' <summary>
    ''' Removes every job-code link of a phase. Any exception is caught and ignored, so a phase
    ''' delete goes on even if this step fails.
    ''' </summary>
    Private Sub fp_DeletPhaseJobCodes(pPhaseId As String)
        Dim lsSql As String
        Try

            lsSql = "delete from pref_phases_job_codes WHERE pref_phase_id='" + pPhaseId + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSql)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Moves a job code one place up or down among its siblings. Unlike phases, it finds the
    ''' nearest lower order with MAX(sort_order &lt; current) or the nearest higher with MIN(&gt;
    ''' current), so gaps are stepped over. For siblings at 3 and 6, MoveDown on 3 gives the sibling
    ''' 3 and the selected code 6. Any exception ends the move silently.
    ''' </summary>
    Private Sub SetJobCodeSortOrder(selNodeVal As String, _node As TreeNode, sortType As String)

        Dim _scurOrder As String
        Dim _slastChildren As String
        Dim _sQuery As String


        Try

            If _node Is Nothing Then
                Return
            End If

            Dim dbJobCodes As New pref_job_codes()

            _sQuery = "SELECT sort_order FROM pref_job_codes WHERE pref_job_code_id = '" & selNodeVal & "';"
            _scurOrder = gf_ExecuteQueryScalar(_sQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            Dim lsLastChildrenPath As String = treeviewJobCodes.SelectedNode.ValuePath

            Dim _ssecRecordOrder As String
            Dim _sWhereClause As String
            Dim _ssecondRecSelNode As String

            ' The starting order is kept as an integer, because _scurOrder is reused for the
            ' neighbour's order.
            Dim selNodeOrder As Integer = CInt(_scurOrder)
            If _node.Parent Is Nothing Then


                'Get the max sort order for root poperaties
                _slastChildren = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id IS NULL;"
                _slastChildren = gf_ExecuteQueryScalar(_slastChildren, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                ' For roots, fp_ManageSortOrder is called first. If several roots share the
                ' current order, it moves them to the end before the neighbour is looked up.
                fp_ManageSortOrder(selNodeOrder)

                If sortType = "MoveUp" Then
                    ' A root already at order 1 or with no order is not moved up;
                    ' fp_ManageSortOrder runs again first.
                    If _scurOrder = "" Or _scurOrder = "1" Then
                        fp_ManageSortOrder(selNodeOrder)
                        Exit Sub
                    End If

                    _scurOrder = gf_ExecuteQueryScalar(" SELECT MAX(sort_order) FROM pref_job_codes WHERE sort_order <" & CInt(_scurOrder) & " AND parent_id IS NULL;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If _scurOrder = "" Then
                        fp_ManageSortOrder(selNodeOrder)
                    End If

                    _ssecondRecSelNode = gf_ExecuteQueryScalar("SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" & CInt(_scurOrder) & " AND parent_id IS NULL;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If _ssecondRecSelNode = "" Then
                        Exit Sub
                    End If
                    ' Swap: the neighbour takes the selected node's old order and the selected
                    ' node takes the neighbour's.
                    _sQuery = "UPDATE pref_job_codes SET sort_order='" & selNodeOrder & "' WHERE pref_job_code_id='" & _ssecondRecSelNode & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & CInt(_scurOrder) & " WHERE pref_job_code_id='" & selNodeVal & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                Else
                    ' A root whose order equals the highest root order is not moved down.
                    If _scurOrder = "" Or _scurOrder = _slastChildren Then
                        Exit Sub
                    End If
                    _scurOrder = gf_ExecuteQueryScalar(" SELECT MIN(sort_order) FROM pref_job_codes WHERE sort_order >" & CInt(_scurOrder) & " AND parent_id IS NULL;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If _scurOrder = "" Then
                        fp_ManageSortOrder(selNodeOrder)
                    End If

                    _ssecondRecSelNode = gf_ExecuteQueryScalar("SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" & CInt(_scurOrder) & " AND parent_id IS NULL;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If _ssecondRecSelNode = "" Then
                        Exit Sub
                    End If
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & selNodeOrder & "  WHERE pref_job_code_id='" & _ssecondRecSelNode & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & CInt(_scurOrder) & " WHERE pref_job_code_id='" & selNodeVal & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                End If
            Else
                ' For a child, the last position is the highest sort_order among the children of
                ' the same parent.
                If _node.ChildNodes.Count > 0 Then
                    _slastChildren = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id='" & _node.Parent.Value & "';"
                    _slastChildren = gf_ExecuteQueryScalar(_slastChildren, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                Else
                    _slastChildren = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id='" & _node.Parent.Value & "';"
                    _slastChildren = gf_ExecuteQueryScalar(_slastChildren, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                End If

                If sortType = "MoveUp" Then
                    ' A child already at order 1 is not moved up.
                    If _scurOrder = "" Or _scurOrder = "1" Then
                        Exit Sub
                    End If
                    _scurOrder = gf_ExecuteQueryScalar(" SELECT MAX(sort_order) FROM pref_job_codes WHERE sort_order <" & CInt(_scurOrder) & " AND parent_id='" & _node.Parent.Value & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    _sQuery = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" & CInt(_scurOrder) & " AND parent_id='" & _node.Parent.Value & "';"
                    If _scurOrder = "" Then
                        fp_ManageSortOrder(selNodeOrder, _node.Parent.Value)
                    End If
                    _ssecondRecSelNode = gf_ExecuteQueryScalar(_sQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & selNodeOrder & " WHERE pref_job_code_id='" & _ssecondRecSelNode & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & CInt(_scurOrder) & " WHERE  pref_job_code_id='" & selNodeVal & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                Else
                    ' A child already at its parent's highest order is not moved down.
                    If _scurOrder = _slastChildren Then
                        Exit Sub
                    End If
                    _scurOrder = gf_ExecuteQueryScalar(" SELECT MIN(sort_order) FROM pref_job_codes WHERE sort_order >" & CInt(_scurOrder) & " AND parent_id='" & _node.Parent.Value & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    _sQuery = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" & CInt(_scurOrder) & " AND parent_id='" & _node.Parent.Value & "';"
                    If _scurOrder = "" Then
                        fp_ManageSortOrder(selNodeOrder, _node.Parent.Value)
                    End If
                    _ssecondRecSelNode = gf_ExecuteQueryScalar(_sQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & selNodeOrder & " WHERE  pref_job_code_id='" & _ssecondRecSelNode & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & CInt(_scurOrder) & " WHERE pref_job_code_id='" & selNodeVal & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                End If
            End If


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Spreads out job codes that share one sort_order under the same parent (or among roots when
    ''' parentId is empty). Only when more than one row has curSortOrder, each of them moves past
    ''' the current maximum. With a maximum of 7 and two rows at 3, they become 8 and 9. Exceptions
    ''' are ignored.
    ''' </summary>
    Private Sub fp_ManageSortOrder(curSortOrder As Integer, Optional ByVal parentId As String = "")

        Dim _sQuery As String
        Dim _dt As DataTable

        Try
            If parentId <> "" Then
                _sQuery = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" & curSortOrder & " AND parent_id ='" & parentId & "';"
            Else
                _sQuery = "SELECT pref_job_code_id FROM pref_job_codes WHERE  sort_order=" & curSortOrder & " AND parent_id IS NULL;"
            End If


            _dt = New DataTable

            _dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)

            If Not _dt Is Nothing AndAlso _dt.Rows.Count > 1 Then

                If parentId <> "" Then
                    _sQuery = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id ='" & parentId & "';"
                Else
                    _sQuery = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1 AND parent_id IS NULL;"
                End If
                Dim _intNextSort As Integer

                ' The scalar result is converted to Integer on assignment, so the highest order
                ' becomes the base for the new numbers.
                _intNextSort = gf_ExecuteQueryScalar(_sQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))


                For irow As Integer = 0 To _dt.Rows.Count - 1
                    _sQuery = "UPDATE pref_job_codes SET sort_order=" & CInt(_intNextSort + 1) & " WHERE pref_job_code_id='" & _dt.Rows(irow)("pref_job_code_id").ToString & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sQuery)
                    ' The counter increases after each update, so every duplicate gets its own new
                    ' value.
                    _intNextSort += 1
                Next

            End If


        Catch ex As Exception

        End Try
    End Sub


#End Region

#End Region

End Class

' Reorders job codes in a project's job code tree and makes other project-level updates, building
' each statement as SQL text and running it through mdlData on the session connection.
' SetJobCodeSortOrder swaps the selected node's sort_order, then its invoice_sort_order, with a
' sibling above or below. Before the swap it calls fp_ManageSortOrder to spread out siblings that
' share one order value, and afterwards it rebuilds and reselects the tree. Add_Project_Job_Codes
' links a project phase to the project's job codes named by its preference phase.
' btnDialogAll_Click applies a dialog's role and rate to a member's time entries. Values embedded
' in the SQL pass through fp_SqlText, or an inline quote-doubling Replace, first.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Exception
Imports System.Web.HttpContext
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Security.Cryptography
Imports System.Web.UI.ScriptManager
Imports System.Math
Imports System.Reflection.MethodBase
Imports System.Globalization

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

#Region "Declaration"
    ''' <summary>
    ''' The session's connection, which the job code sorting below runs its queries on.
    ''' </summary>
    Private ReadOnly Property cnGlobal As SqlConnection
        Get
            Return CType(Session("cnGlobal"), SqlConnection)
        End Get
    End Property


#End Region

#Region "Method"

    ''' <summary>
    ''' Moves a job code one place up or down among the nodes that share its parent, where sortType
    ''' "MoveUp" means up and any other value means down. The sort_order swap uses the nearest
    ''' existing neighbour value, so gaps are allowed; the invoice_sort_order swap only looks at the
    ''' value exactly one away. prjId and selNodeVal are raw ids that are quoted here before use.
    ''' </summary>
    Private Sub SetJobCodeSortOrder(ByVal selNodeVal As String, ByVal _node As TreeNode, ByVal sortType As String, ByVal prjId As String)
        ' Any exception raised in the steps below, such as a non-numeric sort order in CInt, is
        ' caught and discarded, and the tree is then left as it was before the rebuild.
        Try
            ' A null node means there is nothing to move and nothing to redraw.
            If (_node Is Nothing) Then
                Exit Sub
            End If
            Dim prjIdSql As String = fp_SqlText(prjId)
            Dim selNodeSql As String = fp_SqlText(selNodeVal)
            ' For a root node this stays empty, because root-level queries filter with parent_id
            ' IS NULL instead.
            Dim parentIdSql As String = String.Empty
            If _node.Parent IsNot Nothing Then
                parentIdSql = fp_SqlText(_node.Parent.Value)
            End If
            Dim objProjJobCode As New project_job_code
            ' The selected node's current sort_order, read as text; the code takes an empty result
            ' to mean there is no value.
            Dim preSortOrder As String = mdlData.gf_ExecuteQueryScalar("SELECT sort_order FROM project_job_code WHERE project_job_code_id = '" + selNodeSql + "';", cnGlobal)
            Dim sqlcmdsort As String
            Dim maxSortOrder As String
            ' Captured before the tree is cleared, since the rebuild below loses the selection;
            ' this needs a selected node in the tree.
            Dim selPath As String = treeviewJobCodes.SelectedNode.ValuePath
            ' Despite its name, this holds the selected node's own current order. The neighbour
            ' receives this value in the swap, and CInt requires it to be numeric.
            Dim maxsrtOrdInt As Integer = CInt(preSortOrder)

            If _node.Parent Is Nothing Then ' Parent Level

                ' The highest sort_order among root nodes of this project, used to stop a MoveDown
                ' from the last place.
                sqlcmdsort = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + prjIdSql + "' AND parent_id IS NULL;"
                maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal)
                ' Runs before either direction, so root siblings that share the selected node's
                ' order are moved to the end before the swap.
                fp_ManageSortOrder(prjId, maxsrtOrdInt)
                If sortType = "MoveUp" Then
                    ' A node at order 1 or with no order is taken to be first already.
                    If preSortOrder = "" Or preSortOrder = "1" Then
                        fp_ManageSortOrder(prjId, maxsrtOrdInt)
                        Exit Sub
                    Else
                        ' The nearest lower order among root siblings, e.g. siblings at 2, 5 and 7
                        ' with the node at 5 give 2.
                        preSortOrder = mdlData.gf_ExecuteQueryScalar(" SELECT MAX(sort_order) FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order <" + CStr(CInt(preSortOrder)) + " AND parent_id IS NULL;", cnGlobal)
                        If preSortOrder = "" Then
                            fp_ManageSortOrder(prjId, maxsrtOrdInt)
                        End If
                    End If
                    ' Finds the sibling that holds the neighbour order; if none is found the swap
                    ' is skipped.
                    Dim projNodeId As String = mdlData.gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order=" + CStr(CInt(preSortOrder)) + " AND parent_id IS NULL;", cnGlobal)
                    If projNodeId = "" Then
                        Exit Sub
                    End If
                    Dim updatesqlcmd As String
                    ' The two updates swap the orders: in the 2/5/7 example the sibling at 2 gets
                    ' 5 and the selected node gets 2.
                    updatesqlcmd = "UPDATE project_job_code SET sort_order='" + CStr(maxsrtOrdInt) + "' WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + fp_SqlText(projNodeId) + "';"
                    mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                    updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(CInt(preSortOrder)) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + selNodeSql + "';"
                    mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                Else
                    ' A node already at the root maximum, or with no order, cannot move down.
                    If preSortOrder = "" Or preSortOrder = maxSortOrder Then
                        Exit Sub
                    Else
                        ' The nearest higher order, e.g. siblings at 2, 5 and 7 with the node at 5
                        ' give 7. The sibling at 7 then gets 5 and the selected node gets 7.
                        preSortOrder = mdlData.gf_ExecuteQueryScalar(" SELECT MIN(sort_order) FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order >" + CStr(CInt(preSortOrder)) + " AND parent_id IS NULL;", cnGlobal)
                        If preSortOrder = "" Then
                            fp_ManageSortOrder(prjId, maxsrtOrdInt)
                        End If
                    End If
                    Dim projNodeId As String = mdlData.gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order=" + CStr(CInt(preSortOrder)) + " AND parent_id IS NULL;", cnGlobal)
                    If projNodeId = "" Then
                        Exit Sub
                    End If
                    Dim updatesqlcmd As String
                    updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(maxsrtOrdInt) + "  WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + fp_SqlText(projNodeId) + "';"
                    mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                    updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(CInt(preSortOrder)) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + selNodeSql + "';"
                    mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                End If
            Else ' Sub Level
                ' Both branches take the maximum over the siblings that share the node's parent,
                ' whatever the node's own child count.
                If _node.ChildNodes.Count > 0 Then
                    sqlcmdsort = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + prjIdSql + "' AND parent_id='" + parentIdSql + "';"
                    maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal)
                Else
                    sqlcmdsort = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + prjIdSql + "' AND parent_id='" + parentIdSql + "';"
                    maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal)
                End If
                If sortType = "MoveUp" Then
                    ' A child node at order 1 or with no order stays where it is.
                    If preSortOrder = "" Or preSortOrder = "1" Then
                        Exit Sub
                    Else
                        ' The nearest lower order among siblings under the same parent. The lookup
                        ' query is built from this value before the empty check below.
                        preSortOrder = mdlData.gf_ExecuteQueryScalar(" SELECT MAX(sort_order) FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order <" + CStr(CInt(preSortOrder)) + " AND parent_id='" + parentIdSql + "';", cnGlobal)
                        Dim qrycmd As String = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order=" + CStr(CInt(preSortOrder)) + " AND parent_id='" + parentIdSql + "';"
                        If preSortOrder = "" Then
                            ' Passing the parent id makes fp_ManageSortOrder check duplicates only
                            ' among this parent's children.
                            fp_ManageSortOrder(prjId, maxsrtOrdInt, _node.Parent.Value)
                        End If
                        Dim projNodeId As String = mdlData.gf_ExecuteQueryScalar(qrycmd, cnGlobal)
                        Dim updatesqlcmd As String
                        updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(maxsrtOrdInt) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + fp_SqlText(projNodeId) + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                        updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(CInt(preSortOrder)) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + selNodeSql + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                    End If
                Else
                    ' At sub level, MoveDown only stops when the node already holds the largest
                    ' sibling order.
                    If preSortOrder = maxSortOrder Then
                        Exit Sub
                    Else
                        ' The nearest higher order under the same parent, and the swap below then
                        ' mirrors the MoveUp branch.
                        preSortOrder = mdlData.gf_ExecuteQueryScalar(" SELECT MIN(sort_order) FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order >" + CStr(CInt(preSortOrder)) + " AND parent_id='" + parentIdSql + "';", cnGlobal)
                        Dim qrycmd As String = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order=" + CStr(CInt(preSortOrder)) + " AND parent_id='" + parentIdSql + "';"
                        If preSortOrder = "" Then
                            fp_ManageSortOrder(prjId, maxsrtOrdInt, _node.Parent.Value)
                        End If
                        Dim projNodeId As String = mdlData.gf_ExecuteQueryScalar(qrycmd, cnGlobal)
                        Dim updatesqlcmd As String
                        updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(maxsrtOrdInt) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + fp_SqlText(projNodeId) + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                        updatesqlcmd = "UPDATE project_job_code SET sort_order=" + CStr(CInt(preSortOrder)) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + selNodeSql + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                    End If
                End If
            End If

            ' Invoice sort order modification
            preSortOrder = mdlData.gf_ExecuteQueryScalar("SELECT invoice_sort_order FROM project_job_code WHERE project_job_code_id = '" + selNodeSql + "';", cnGlobal)

            ' invoice_sort_order is swapped on its own, so it can differ from sort_order. Here the
            ' neighbour must hold exactly one less or one more than the node.
            If _node.Parent Is Nothing Then ' Parent Level
                sqlcmdsort = "SELECT max(invoice_sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + prjIdSql + "' AND parent_id IS NULL;"
                maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal)
                If sortType = "MoveUp" Then
                    If Not (preSortOrder = "" Or preSortOrder = "1") Then
                        ' With the node at invoice order 4, this looks for the root sibling at 3.
                        ' If one is found, that sibling gets 4 and the node gets 3; a gap at 3
                        ' leaves both unchanged.
                        Dim invoiceIdSortUp As String = mdlData.gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND invoice_sort_order = '" + CStr(CInt(preSortOrder) - 1) + "' AND parent_id IS NULL;", cnGlobal)
                        Dim updatesqlcmd As String
                        If (invoiceIdSortUp <> "") Then
                            updatesqlcmd = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder)) + "' WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + fp_SqlText(invoiceIdSortUp) + "';"
                            mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                            updatesqlcmd = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder) - 1) + "' WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + selNodeSql + "';"
                            mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                        End If
                    End If
                Else
                    If Not (preSortOrder = "" Or preSortOrder = maxSortOrder) Then
                        ' The MoveDown case looks for exactly one more, e.g. 5 when the node holds
                        ' 4, and swaps only if that sibling exists.
                        Dim invoiceIdSortUp As String = mdlData.gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE project_id = '" + prjIdSql + "' AND invoice_sort_order = '" + CStr(CInt(preSortOrder) + 1) + "' AND parent_id IS NULL;", cnGlobal)
                        Dim updatesqlcmd As String
                        If (invoiceIdSortUp <> "") Then
                            updatesqlcmd = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder)) + "' WHERE project_id = '" + prjIdSql + "' AND project_job_code_id = '" + fp_SqlText(invoiceIdSortUp) + "';"
                            mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                            updatesqlcmd = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder) + 1) + "' WHERE project_id = '" + prjIdSql + "' AND project_job_code_id = '" + selNodeSql + "';"
                            mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                        End If
                    End If
                End If
            Else ' Sub Level
                ' As above, the maximum is taken over the siblings under the same parent in both
                ' branches.
                If _node.ChildNodes.Count > 0 Then
                    sqlcmdsort = "SELECT max(invoice_sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id = '" + prjIdSql + "' AND parent_id = '" + parentIdSql + "';"
                    maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal)
                Else
                    sqlcmdsort = "SELECT max(invoice_sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id = '" + prjIdSql + "' AND parent_id = '" + parentIdSql + "';"
                    maxSortOrder = mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal)
                End If
                If sortType = "MoveUp" Then
                    If Not (preSortOrder = "" Or preSortOrder = "1") Then
                        ' Unlike the root level, the sub level runs both invoice updates without
                        ' first checking that a sibling was found at the adjacent value.
                        Dim invoiceIdSortUp As String = mdlData.gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND invoice_sort_order = '" + CStr(CInt(preSortOrder) - 1) + "' AND parent_id = '" + parentIdSql + "';", cnGlobal)
                        Dim updatesqlcmd As String = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder)) + "' WHERE project_id = '" + prjIdSql + "' AND project_job_code_id = '" + fp_SqlText(invoiceIdSortUp) + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                        updatesqlcmd = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder) - 1) + "' WHERE project_id = '" + prjIdSql + "' AND project_job_code_id = '" + selNodeSql + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                    End If
                Else
                    ' Sub-level MoveDown is skipped when the node has no invoice order or already
                    ' holds the sibling maximum.
                    If Not (preSortOrder = "" Or preSortOrder = maxSortOrder) Then
                        Dim invoiceIdSortUp As String = mdlData.gf_ExecuteQueryScalar("SELECT project_job_code_id FROM project_job_code WHERE project_id = '" + prjIdSql + "' AND invoice_sort_order = '" + CStr(CInt(preSortOrder) + 1) + "' AND parent_id = '" + parentIdSql + "';", cnGlobal)
                        Dim updatesqlcmd As String = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder)) + "' WHERE project_id = '" + prjIdSql + "' AND project_job_code_id = '" + fp_SqlText(invoiceIdSortUp) + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                        updatesqlcmd = "UPDATE project_job_code SET invoice_sort_order = '" + CStr(CInt(preSortOrder) + 1) + "' WHERE project_id = '" + prjIdSql + "' AND project_job_code_id = '" + selNodeSql + "';"
                        mdlData.gf_ExecuteQuery(cnGlobal, updatesqlcmd)
                    End If
                End If
            End If

            ' The tree is rebuilt from the database so that it shows the new orders.
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()

            Dim selectNodeParentLvl As TreeNode
            Dim selectNodeSubLvl As TreeNode = New TreeNode
            ' A child node is only visible after its parent's children are loaded again and the
            ' parent is expanded, so both happen before the moved node is selected.
            If _node.Parent IsNot Nothing Then
                PopulateJobCodeSubLevel(_node.Parent.Value, _node.Parent)
                selectNodeParentLvl = treeviewJobCodes.FindNode(_node.Parent.Value)
                If Not IsNothing(selectNodeParentLvl) Then
                    selectNodeParentLvl.Expand()
                    For Each item As TreeNode In selectNodeParentLvl.ChildNodes
                        If item.Value = _node.Value Then
                            item.Selected = True
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Root nodes are present right after PopulateJobCodeRootLevel, so they can be
                ' selected directly.
                selectNodeSubLvl = treeviewJobCodes.FindNode(_node.Value)
                If selectNodeSubLvl IsNot Nothing Then
                    selectNodeSubLvl.Selected = True
                End If
            End If
            ' Reapplies the value path captured before the tree was cleared.
            fp_SelectJobCodeNode(selPath, False)
            ' Runs the selection handler directly with Nothing for both arguments, so the rest of
            ' the page refreshes as if the user had picked the node.
            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As System.Exception
        End Try
    End Sub
    Protected Sub btniInactive_Click(sender As Object, e As EventArgs) Handles btniInactive.Click
        fp_ActiveInactiveTeam("InActive")
    End Sub

    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal by doubling each quote, e.g. it's
    ''' becomes it''s. A Nothing value becomes an empty string instead of raising.
    ''' </summary>
    Private Function fp_SqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return String.Empty
        End If
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Links phase sPhID to this project's job codes that match the job codes listed for the
    ''' preference phase sPrefPhaseId. The project is the one whose id is in Session("pid").
    ''' </summary>
    Private Sub Add_Project_Job_Codes(ByVal sPrefPhaseId As String, ByVal sPhID As String)
        Dim sSelSql As String
        Dim dtPhJobCID As DataTable, dtPrjJobCID As DataTable
        Dim Idx As Integer

        Try
            ' Guid.Parse raises if the session project id is missing or not a GUID, and the Catch
            ' below rethrows it.
            Dim pId As Guid = Guid.Parse(CStr(Session("pid")))

            ' Lists the preference job codes attached to the preference phase for the current
            ' client, together with their descriptions.
            sSelSql = "SELECT PPJC.pref_job_code_id, PJC.description FROM pref_phases_job_codes PPJC " &
                       "INNER JOIN pref_job_codes PJC ON PPJC.pref_job_code_id = PJC.pref_job_code_id " &
                       "WHERE PPJC.ol_client_id = '" & fp_SqlText(Session("gs_ol_client").ToString()) & "'" &
                       " AND PPJC.pref_phase_id = '" & fp_SqlText(sPrefPhaseId.ToString()) & "';"

            dtPhJobCID = New DataTable()
            dtPrjJobCID = New DataTable()

            dtPhJobCID = mdlData.gf_GetDataTable2(cnGlobal, sSelSql)

            ' For each preference job code, this looks for the project job code made from it in
            ' the current project.
            For Idx = 0 To dtPhJobCID.Rows.Count - 1
                sSelSql = "SELECT PJC.project_job_code_id FROM project_job_code PJC" &
                          " WHERE PJC.ol_client_id =  '" & fp_SqlText(Session("gs_ol_client").ToString()) & "'" &
                          " AND PJC.pref_job_code_id = '" & fp_SqlText(dtPhJobCID.Rows(Idx)("pref_job_code_id").ToString()) & "'" &
                          " AND PJC.project_id = '" & pId.ToString() & "';"

                dtPrjJobCID = mdlData.gf_GetDataTable2(cnGlobal, sSelSql)

                ' A link is made only when exactly one project job code matches; zero or several
                ' matches are skipped, so the loop never inserts more than one link per preference
                ' job code.
                If Not dtPrjJobCID Is Nothing AndAlso dtPrjJobCID.Rows.Count = 1 Then
                    Dim project_phase_job_code As New project_phase_job_code
                    With project_phase_job_code
                        .project_phase_job_code_id = System.Guid.NewGuid()
                        .project_phase_id = System.Guid.Parse(sPhID)
                        ' The client id from the session must fit in a Short, or CShort raises.
                        .ol_client_id = CShort(Session("gs_ol_client").ToString())
                        .project_job_code_id = dtPrjJobCID.Rows(0)(0)
                        .Insert_project_phase_job_code()
                    End With
                End If
            Next
            ' The tables are disposed only when the loop completes; on an exception the rethrow
            ' skips these lines.
            dtPhJobCID.Dispose()
            dtPrjJobCID.Dispose()
        Catch ex As System.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' If more than one sibling holds curSortOrder, each of them is moved past the current maximum
    ''' in turn. For example, two rows at 3 with a maximum of 6 become 7 and 8. An empty parentId
    ''' means root level, which uses parent_id IS NULL.
    ''' </summary>
    Private Sub fp_ManageSortOrder(ByVal prjId As String, ByVal curSortOrder As Integer, Optional ByVal parentId As String = "")
        Try
            Dim sqlcmdsort As String
            Dim prjIdSql As String = fp_SqlText(prjId)
            Dim parentIdSql As String = fp_SqlText(parentId)
            'check same sort order exist or not
            If parentId <> "" Then
                ' Selects every sibling under the given parent that holds curSortOrder, so that
                ' duplicates can be detected.
                sqlcmdsort = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order=" + CStr(curSortOrder) + " AND parent_id ='" + parentIdSql + "';"
            Else
                sqlcmdsort = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" + prjIdSql + "' AND sort_order=" + CStr(curSortOrder) + " AND parent_id IS NULL;"
            End If
            Dim dtJobCodeExist As DataTable = New DataTable()
            dtJobCodeExist = mdlData.gf_GetDataTable2(cnGlobal, sqlcmdsort)
            'if exist then rearrange sort order
            If Not dtJobCodeExist Is Nothing AndAlso dtJobCodeExist.Rows.Count > 1 Then
                'get max sort order based on project & parent id
                If parentId <> "" Then
                    sqlcmdsort = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + prjIdSql + "'  AND parent_id ='" + parentIdSql + "';"
                Else
                    sqlcmdsort = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" + prjIdSql + "' AND parent_id IS NULL;"
                End If

                ' CInt needs the maximum to be numeric; an exception from it or from any update is
                ' discarded by the empty Catch.
                Dim maxSortOrder As Integer = CInt(mdlData.gf_ExecuteQueryScalar(sqlcmdsort, cnGlobal))

                ' maxSortOrder grows by one per row, so each duplicate gets its own new value at
                ' the end of the list.
                For i As Integer = 0 To dtJobCodeExist.Rows.Count - 1
                    sqlcmdsort = "UPDATE project_job_code SET sort_order=" + CStr(maxSortOrder + 1) + " WHERE project_id='" + prjIdSql + "' AND project_job_code_id='" + fp_SqlText(dtJobCodeExist.Rows(i)("project_job_code_id").ToString()) + "';"
                    mdlData.gf_ExecuteQuery(cnGlobal, sqlcmdsort)
                    maxSortOrder += 1
                Next
                Exit Sub
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the role, rate, apply flag and user from the comma-separated strValues and applies
    ''' them to this project's time entries for that user.
    ''' </summary>
    Protected Sub btnDialogAll_Click(sender As Object, e As EventArgs) Handles btnDialogAll.Click
        ' Index 5 is read below, so strValues must hold at least six comma-separated fields; a
        ' comma inside any field shifts the fields after it.
        Dim ArrString As Array = strValues.Split(","c)

        Dim role As String = ArrString(1)
        ' Resolves the role description to its id. The result may be empty when no value matches
        ' the description.
        Dim sql As String = "Select vl_values_id FROM [value_lists_values] WHERE vl_id=4 and description = '" & role.Replace("'", "''") & "'"
        Dim roleid As String = mdlData.gf_ExecuteQueryScalar(sql, cnGlobal)
        Dim userid As String = ArrString(5)
        ' Receives the lookup result as it is, before the empty-role substitution made further
        ' down.
        fnUpdateProjectMember(roleid)
        Dim applyrateflag As String = ArrString(3)
        ' Convert.ToDecimal parses the rate with the current culture, but the SQL below writes it
        ' with InvariantCulture. For example, a rate of 75.5 always appears as 75.5 in the
        ' statement.
        Dim user_rate As Decimal = Convert.ToDecimal(ArrString(2))
        Dim projId As String = fp_SqlText(Session("pid").ToString())


        ' Rates are applied only when the flag is exactly the lowercase text "true".
        If (applyrateflag = "true") Then
            ' Only type-1 slips that are neither billed nor draft are repriced. rate_type_id 1
            ' multiplies the rate by hours, and rate_type_id 2 uses the rate as the total.
            sql = "update time_expense set bill_rate ='" & user_rate.ToString(CultureInfo.InvariantCulture) & "',total = Case rate_type_id When 1 then  " & user_rate.ToString(CultureInfo.InvariantCulture) & " * hours When 2 then  " & user_rate.ToString(CultureInfo.InvariantCulture) & " End where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%')   and project_id = '" & projId & "' and user_id = '" & userid.Replace("'", "''") & "'"
            mdlData.gf_ExecuteQuery(cnGlobal, sql)
            ' Must run after the total update so that the tax is computed from the new total. With
            ' a total of 100, tax1 of 0.05 and tax2 of 0.08, TWO_RATES gives 113, NO_TAX or a null
            ' method gives 100, and any other method gives 105.
            sql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END where slip_type_id = 1 and (completion_image not like '%slip_billed%' and completion_image not like '%slip_draft%')   and project_id = '" & projId & "' and user_id = '" & userid.Replace("'", "''") & "'"
            mdlData.gf_ExecuteQuery(cnGlobal, sql)
            If String.IsNullOrEmpty(roleid) Then
                roleid = Guid.Empty.ToString()
            End If

            ' The role is written to every type-1 slip of this user in the project, whether
            ' billed, draft or open. A role lookup that found nothing stores Guid.Empty.
            sql = "update time_expense set role_id = '" & fp_SqlText(roleid) & "',employee_role = '" & role.Replace("'", "''") & "' where slip_type_id = 1 and project_id = '" & projId & "' and user_id = '" & userid.Replace("'", "''") & "'"
            mdlData.gf_ExecuteQuery(cnGlobal, sql)

        Else
            ' Without rate changes, only the role fields are updated, with the same substitution
            ' for a missing role id.
            If String.IsNullOrEmpty(roleid) Then
                roleid = Guid.Empty.ToString()
            End If

            sql = "update time_expense set role_id = '" & fp_SqlText(roleid) & "',employee_role = '" & role.Replace("'", "''") & "' where slip_type_id = 1 and project_id = '" & projId & "' and user_id = '" & userid.Replace("'", "''") & "'"
            mdlData.gf_ExecuteQuery(cnGlobal, sql)

        End If

    End Sub
#End Region

End Class

Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web
Imports System.Web.UI.WebControls
Imports Jayrock.Json.Conversion
Imports ArchiOffice.mdlGeneral
Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set sort order for selected node.
    ''' </summary>
    Private Sub SetPhaseSortOrder(ByVal selNodeVal As String, ByVal _node As TreeNode, ByVal sortType As String, ByVal prjId As String)
        ' Moves the selected phase one place up or down among its siblings by swapping values with
        ' a neighbour. It does this in two passes: first on sort_order, then on
        ' invoice_sort_order. It then rebuilds the phase tree and reselects the moved node. The
        ' Catch is empty, so an exception at any step ends the method quietly. Any swaps that
        ' already ran stay in the database.
        Try
            ' With no node selected there is nothing to move, and the tree is not rebuilt.
            If _node Is Nothing Then Exit Sub
            ' Doubling single quotes lets the id, project id and parent id below sit inside SQL
            ' string literals.
            selNodeVal = Replace(selNodeVal, "'", "''")
            prjId = Replace(prjId, "'", "''")
            ' For a root node sParentId stays empty. Only the child branches, which filter on
            ' parent_id, use it.
            Dim sParentId As String = If(_node.Parent Is Nothing, "", Replace(_node.Parent.Value, "'", "''"))
            Dim objphase As New project_phase()
            ' The current position is read before any update, so it is the value the swap starts
            ' from. An empty result sends both direction checks straight to the refresh.
            Dim sOLDOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT sort_order FROM project_phase WHERE project_phase_id = '" & selNodeVal & "';", HttpContext.Current.Session("cnGlobal"))
            Dim sOrderNo As String
            Dim sOrderQuery As String
            Dim sReUpdateOrderQueryforChildnodes As String
            ' Root phases are siblings of each other through parent_id IS NULL. A child's siblings
            ' are the rows sharing its parent_id.
            If _node.Parent Is Nothing Then
                ' The highest root sort_order (for ol_client_id 1) is used only to tell whether a
                ' move-down starts from the last place.
                sOrderNo = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id IS NULL;"
                sOrderNo = mdlData.gf_ExecuteQueryScalar(sOrderNo, HttpContext.Current.Session("cnGlobal"))
                If sortType = "MoveUp" Then
                    ' A position of "1" counts as the top. This GoTo skips the invoice_sort_order
                    ' pass as well as the sort_order swap, not just the rest of this branch.
                    If sOLDOrderNo = "" Or sOLDOrderNo = "1" Then GoTo lblRefresh
                    ' The nearest lower value is used rather than old minus one, so gaps are
                    ' allowed. Example: root orders 2, 5, 9 and moving 9 up finds 5.
                    Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT MAX(sort_order) FROM project_phase WHERE project_id='" & prjId & "' AND sort_order < '" & CInt(sOLDOrderNo) & "' AND parent_id IS NULL;", HttpContext.Current.Session("cnGlobal"))
                    ' Looks up which sibling holds that neighbouring value. If none is found,
                    ' nothing is swapped.
                    Dim sPhasePrevID As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND sort_order='" & sNewOrderNo & "' AND parent_id IS NULL;", HttpContext.Current.Session("cnGlobal"))
                    If sPhasePrevID = "" Then GoTo lblRefresh

                    ' The neighbour takes the selected phase's old value and the selected phase
                    ' takes the neighbour's value. In the 2, 5, 9 example, the phase at 5 becomes
                    ' 9 and the selected one becomes 5.
                    sReUpdateOrderQueryforChildnodes = "UPDATE project_phase SET sort_order='" & CInt(sOLDOrderNo) & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & sPhasePrevID & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sReUpdateOrderQueryforChildnodes)
                    sOrderQuery = "UPDATE project_phase SET sort_order='" & sNewOrderNo & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & selNodeVal & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery)
                Else
                    ' The string comparison with the maximum stops a move-down from the last
                    ' place. Example: orders 1, 2, 4 with the node at "4" goes straight to the
                    ' refresh.
                    If sOLDOrderNo = "" Or sOLDOrderNo = sOrderNo Then GoTo lblRefresh
                    ' The next higher value among root siblings, found by MIN, so gaps between
                    ' values are skipped over.
                    Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT MIN(sort_order) FROM project_phase WHERE project_id='" & prjId & "' AND sort_order > '" & CInt(sOLDOrderNo) & "' AND parent_id IS NULL;", HttpContext.Current.Session("cnGlobal"))
                    Dim sPhasePrevID As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND sort_order='" & sNewOrderNo & "' AND parent_id IS NULL;", HttpContext.Current.Session("cnGlobal"))
                    If sPhasePrevID = "" Then GoTo lblRefresh


                    ' The same two-update swap as the move-up case, but with the following
                    ' sibling.
                    sReUpdateOrderQueryforChildnodes = "UPDATE project_phase SET sort_order='" & CInt(sOLDOrderNo) & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & sPhasePrevID & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sReUpdateOrderQueryforChildnodes)
                    sOrderQuery = "UPDATE project_phase SET sort_order='" & sNewOrderNo & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & selNodeVal & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery)
                End If
            Else
                ' Both arms run the same maximum query under the parent, so whether the node has
                ' children does not change sOrderNo.
                If _node.ChildNodes.Count > 0 Then
                    sOrderNo = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id='" & sParentId & "';"
                    sOrderNo = mdlData.gf_ExecuteQueryScalar(sOrderNo, HttpContext.Current.Session("cnGlobal"))
                Else
                    sOrderNo = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id='" & sParentId & "';"
                    sOrderNo = mdlData.gf_ExecuteQueryScalar(sOrderNo, HttpContext.Current.Session("cnGlobal"))
                End If
                ' This repeats the root logic, with every neighbour lookup limited to rows sharing
                ' the node's parent_id.
                If sortType = "MoveUp" Then
                    If sOLDOrderNo = "" Or sOLDOrderNo = "1" Then GoTo lblRefresh

                    ' Nearest lower sort_order among siblings under the same parent. Example:
                    ' siblings at 1, 3, 4 and moving 3 up finds 1.
                    Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT MAX(sort_order) FROM project_phase WHERE project_id='" & prjId & "' AND sort_order < '" & CInt(sOLDOrderNo) & "' AND parent_id='" & sParentId & "';", HttpContext.Current.Session("cnGlobal"))
                    Dim sPhasePrevID As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND sort_order='" & sNewOrderNo & "' AND parent_id='" & sParentId & "';", HttpContext.Current.Session("cnGlobal"))
                    If sPhasePrevID = "" Then GoTo lblRefresh

                    ' Swap for a child node: the previous sibling takes the old value and the
                    ' selected node takes the neighbour's value.
                    sReUpdateOrderQueryforChildnodes = "UPDATE project_phase SET sort_order='" & CInt(sOLDOrderNo) & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & sPhasePrevID & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sReUpdateOrderQueryforChildnodes)
                    sOrderQuery = "UPDATE project_phase SET sort_order='" & sNewOrderNo & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & selNodeVal & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery)
                Else
                    ' A child already holding the highest order under its parent is not moved
                    ' down.
                    If sOLDOrderNo = "" Or sOLDOrderNo = sOrderNo Then GoTo lblRefresh
                    ' Nearest higher sort_order among siblings under the same parent.
                    Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT MIN(sort_order) FROM project_phase WHERE project_id='" & prjId & "' AND sort_order > '" & CInt(sOLDOrderNo) & "' AND parent_id='" & sParentId & "';", HttpContext.Current.Session("cnGlobal"))
                    Dim sPhasePrevID As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND sort_order='" & sNewOrderNo & "' AND parent_id='" & sParentId & "';", HttpContext.Current.Session("cnGlobal"))

                    ' Swap for a child node moving down, in the same order as the other branches.
                    sReUpdateOrderQueryforChildnodes = "UPDATE project_phase SET sort_order='" & CInt(sOLDOrderNo) & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & sPhasePrevID & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sReUpdateOrderQueryforChildnodes)
                    sOrderQuery = "UPDATE project_phase SET sort_order='" & sNewOrderNo & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & selNodeVal & "';"
                    mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery)
                End If
            End If


            ''for Invoice Sort Order''
            sOLDOrderNo = mdlData.gf_ExecuteQueryScalar("SELECT invoice_sort_order FROM project_phase WHERE project_phase_id = '" & selNodeVal & "';", HttpContext.Current.Session("cnGlobal"))

            ' The invoice pass runs only if the sort_order pass reached here without a GoTo. It
            ' re-reads invoice_sort_order and, unlike the first pass, swaps only with the sibling
            ' at exactly the old value plus or minus one.
            If _node.Parent Is Nothing Then
                ' The highest invoice_sort_order among root phases, used only for the move-down
                ' check.
                sOrderNo = "SELECT max(invoice_sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id IS NULL;"
                sOrderNo = mdlData.gf_ExecuteQueryScalar(sOrderNo, HttpContext.Current.Session("cnGlobal"))
                If sortType = "MoveUp" Then
                    ' An empty Then arm is how the code skips the swap when the value is missing
                    ' or already "1".
                    If sOLDOrderNo = "" Or sOLDOrderNo = "1" Then
                    Else
                        ' Despite its name, sNewOrderNo holds the project_phase_id of the root
                        ' sibling at old minus one. Example: with invoice orders 1, 3, moving 3 up
                        ' looks for 2, finds nothing, and leaves both unchanged.
                        Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND invoice_sort_order = '" & CInt(sOLDOrderNo) - 1 & "' AND parent_id IS NULL;", HttpContext.Current.Session("cnGlobal"))
                        If sNewOrderNo = "" Then
                        Else
                            ' The neighbour moves to the old value and the selected phase to old
                            ' minus one. Example: old 4 gives the neighbour 4 and the selected
                            ' phase 3.
                            Dim sOrderQuery1 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & sNewOrderNo & "';"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery1)
                            Dim sOrderQuery2 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) - 1 & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & selNodeVal & "';"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery2)
                        End If
                    End If
                Else
                    ' The string comparison with the maximum blocks a move-down from the last
                    ' invoice position.
                    If sOLDOrderNo = "" Or sOLDOrderNo = sOrderNo Then
                    Else
                        ' Finds the root sibling at old plus one. Example: old 2 looks for 3.
                        Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id = '" & prjId & "' AND invoice_sort_order = '" & CInt(sOLDOrderNo) + 1 & "' AND parent_id IS NULL;", HttpContext.Current.Session("cnGlobal"))
                        If sNewOrderNo = "" Then
                        Else
                            ' The neighbour takes the old value and the selected phase takes old
                            ' plus one, which swaps the two positions.
                            Dim sOrderQuery1 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) & "' WHERE project_id = '" & prjId & "' AND project_phase_id = '" & sNewOrderNo & "';"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery1)
                            Dim sOrderQuery2 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) + 1 & "' WHERE project_id = '" & prjId & "' AND project_phase_id = '" & selNodeVal & "';"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery2)
                        End If
                    End If
                End If
            Else
                ' As in the first pass, both arms run the same query under the parent.
                If _node.ChildNodes.Count > 0 Then
                    sOrderNo = "SELECT max(invoice_sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id = '" & prjId & "' AND parent_id = '" & sParentId & "';"
                    sOrderNo = mdlData.gf_ExecuteQueryScalar(sOrderNo, HttpContext.Current.Session("cnGlobal"))
                Else
                    sOrderNo = "SELECT max(invoice_sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id = '" & prjId & "' AND parent_id = '" & sParentId & "';"
                    sOrderNo = mdlData.gf_ExecuteQueryScalar(sOrderNo, HttpContext.Current.Session("cnGlobal"))
                End If
                ' The child-level invoice swap, limited to siblings with the same parent_id.
                If sortType = "MoveUp" Then
                    If sOLDOrderNo = "" Or sOLDOrderNo = "1" Then
                    Else
                        ' The id of the sibling under the same parent whose invoice_sort_order is
                        ' exactly one lower.
                        Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND invoice_sort_order = '" & CInt(sOLDOrderNo) - 1 & "' AND parent_id = '" & sParentId & "';", HttpContext.Current.Session("cnGlobal"))
                        If sNewOrderNo = "" Then
                        Else
                            ' Swap: the neighbour gets the old value and the selected phase gets
                            ' old minus one.
                            Dim sOrderQuery1 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) & "' WHERE project_id = '" & prjId & "' AND project_phase_id = '" & sNewOrderNo & "';"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery1)
                            Dim sOrderQuery2 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) - 1 & "' WHERE project_id = '" & prjId & "' AND project_phase_id = '" & selNodeVal & "';"
                            mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery2)
                        End If
                    End If
                Else
                    ' Moving down from the highest invoice position under the parent does nothing.
                    If sOLDOrderNo = "" Or sOLDOrderNo = sOrderNo Then
                    Else
                        ' The id of the sibling under the same parent whose invoice_sort_order is
                        ' exactly one higher.
                        Dim sNewOrderNo As String = mdlData.gf_ExecuteQueryScalar("SELECT project_phase_id FROM project_phase WHERE project_id = '" & prjId & "' AND invoice_sort_order = '" & CInt(sOLDOrderNo) + 1 & "' AND parent_id = '" & sParentId & "';", HttpContext.Current.Session("cnGlobal"))
                        ' Swap: the neighbour gets the old value and the selected phase gets old
                        ' plus one.
                        Dim sOrderQuery1 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) & "' WHERE project_id = '" & prjId & "' AND project_phase_id = '" & sNewOrderNo & "';"
                        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery1)
                        Dim sOrderQuery2 As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(sOLDOrderNo) + 1 & "' WHERE project_id = '" & prjId & "' AND project_phase_id = '" & selNodeVal & "';"
                        mdlData.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sOrderQuery2)
                    End If
                End If
            End If

' Reached by every GoTo in the sort_order pass and after the invoice pass, so the tree is rebuilt
' even when nothing moved.
lblRefresh:
            ' The tree is cleared and rebuilt from the root, so its nodes show the new order.
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            If _node.Parent IsNot Nothing Then
                ' The parent's children are loaded again after the rebuild, so the moved child and
                ' its siblings appear in their new order.
                fp_PopulateSubLevel(_node.Parent.Value, _node.Parent)
                ' The parent is found by its value in the rebuilt tree, then expanded. The child
                ' with the moved node's value is selected so the user can keep moving it.
                Dim parentNode As TreeNode = treeviewPhases.FindNode(_node.Parent.Value)
                If Not IsNothing(parentNode) Then
                    parentNode.Expand()
                    For Each childNode As TreeNode In parentNode.ChildNodes
                        If childNode.Value = _node.Value Then
                            childNode.Selected = True
                            Exit For
                        End If
                    Next
                End If
            Else
                ' A root node is reselected by value. If FindNode returns Nothing, the exception
                ' ends up in the empty Catch.
                treeviewPhases.FindNode(_node.Value).Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' gets the selected node and updates the sort order. This move-up moves the selected above the previous row
    ''' </summary>
    Protected Sub lnkPhaseMoveup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseMoveup.Click
        ' The hidden field value is used as the project_phase_id in every query, and the project
        ' id comes from the session.
        SetPhaseSortOrder(hdnSelectedPhaseNodeSortOrder.Value, treeviewPhases.SelectedNode, "MoveUp", Session("pid"))
    End Sub

    ''' <summary>
    ''' gets the selected node and updates the sort order. This move-down moves the selected below the succeeding row
    ''' </summary>
    Protected Sub lnkPhaseMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseMoveDown.Click
        ' The same call as move-up, with "MoveDown" choosing the MIN and plus-one paths.
        SetPhaseSortOrder(hdnSelectedPhaseNodeSortOrder.Value, treeviewPhases.SelectedNode, "MoveDown", Session("pid"))
    End Sub
    ''' <summary>
    ''' gets the selected node and updates the sort order. This move-up moves the selected above the previous row
    ''' </summary>
    Protected Sub lnkJobCodeMoveup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkJobCodeMoveup.Click
        ' Passes the job code tree's selected node and hidden field to SetJobCodeSortOrder in the
        ' same way as the phase handlers.
        SetJobCodeSortOrder(hdnSelectedJobNodeSortOrder.Value, treeviewJobCodes.SelectedNode, "MoveUp", Session("pid"))
    End Sub

    ''' <summary>
    ''' gets the selected node and updates the sort order. This move-down moves the selected below the succeeding row
    ''' </summary>
    Protected Sub lnkJobCodeMovedown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkJobCodeMovedown.Click
        ' The move-down counterpart for job codes.
        SetJobCodeSortOrder(hdnSelectedJobNodeSortOrder.Value, treeviewJobCodes.SelectedNode, "MoveDown", Session("pid"))
    End Sub

    ''' <summary>
    ''' updates the sort order. this sorts se a-z
    ''' </summary>
    Protected Sub lnkPhaseSortAToZ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseSortAToZ.Click
        'UPDATE PHASE SORTORDER
        Dim sqlQuery As String
        ' Renumbers sort_order for every phase of the project, roots and children alike, as one
        ' sequence in ascending phase_name order. It then writes the values back and rebuilds the
        ' root level of the tree.
        Dim dsorder As New DataSet
        Dim adorder As SqlDataAdapter
        Dim cbSort As SqlCommandBuilder
        Dim rdrow As DataRow
        ' The row order here decides the numbering. Example: phases named B, A, C load as A, B, C.
        sqlQuery = "Select project_phase_id,sort_order,invoice_sort_order,phase_name from project_phase where project_id = '" & Replace(Convert.ToString(Session("pid")), "'", "''") & "' order by phase_name Asc"
        adorder = New SqlDataAdapter(sqlQuery, CStr(Session("cnGlobal")))
        adorder.Fill(dsorder)
        ' The builder derives the UPDATE from this SELECT, which needs the result set to include a
        ' primary key or unique column.
        cbSort = New SqlCommandBuilder(adorder)
        ' OverwriteChanges makes the generated UPDATE match rows by key only. Edits made by others
        ' since Fill are overwritten instead of raising a concurrency error.
        cbSort.ConflictOption = ConflictOption.OverwriteChanges
        If Not dsorder Is Nothing Then
            For Each rdrow In dsorder.Tables(0).Rows
                rdrow.BeginEdit()
                ' The row's position plus one becomes its order. For A, B, C this gives 1, 2, 3.
                rdrow("sort_order") = dsorder.Tables(0).Rows.IndexOf(rdrow) + 1
                rdrow.EndEdit()
            Next
        End If
        ' Sends the changed rows to the database through the builder's UPDATE command.
        adorder.Update(dsorder)
        ' Runs after the new numbers are saved, so fp_UpdateSortOrder works on them.
        project_phase.fp_UpdateSortOrder(Session("pid").ToString)
        ' Only the root level is rebuilt, so any nodes that were expanded are collapsed after
        ' sorting.
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
    End Sub
    ''' <summary>
    ''' updates the sort order. this sorts se z-a
    ''' </summary>
    Protected Sub lnkPhaseSortZToA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseSortZToA.Click
        'UPdate order for all  labels
        Dim sqlQuery As String
        ' The same renumbering as the A-to-Z handler, but by descending phase_name. Example: names
        ' A, B, C get C=1, B=2, A=3.
        Dim dsorder As New DataSet
        Dim adorder As SqlDataAdapter
        Dim cbSort As SqlCommandBuilder
        Dim rdrow As DataRow
        sqlQuery = "Select project_phase_id,sort_order,invoice_sort_order,phase_name from project_phase where project_id = '" & Replace(Convert.ToString(Session("pid")), "'", "''") & "' order by phase_name desc"
        adorder = New SqlDataAdapter(sqlQuery, CStr(Session("cnGlobal")))
        adorder.Fill(dsorder)
        cbSort = New SqlCommandBuilder(adorder)
        cbSort.ConflictOption = ConflictOption.OverwriteChanges
        If Not dsorder Is Nothing Then
            For Each rdrow In dsorder.Tables(0).Rows
                rdrow.BeginEdit()
                ' The position in the descending list plus one becomes the new sort_order.
                rdrow("sort_order") = dsorder.Tables(0).Rows.IndexOf(rdrow) + 1
                rdrow.EndEdit()
            Next
        End If
        ' Writes the descending numbering, then calls fp_UpdateSortOrder and rebuilds the tree as
        ' in the A-to-Z handler.
        adorder.Update(dsorder)
        project_phase.fp_UpdateSortOrder(Session("pid").ToString)
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
    End Sub
    ''' <summary>
    ''' Renumbers sort_order for all job codes of the project by ascending job_code_name, using the
    ''' same adapter and builder steps as the phase sort. It then calls fp_UpdateJobCodeSortOrder
    ''' and rebuilds the job code tree's root level.
    ''' </summary>
    Protected Sub lnkSortTasksAToZ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSortTasksAToZ.Click
        'UPDATE JOB CODE SORTORDER
        Dim sqlQuery As String
        Dim dsorder As New DataSet
        Dim adorder As SqlDataAdapter
        Dim cbSort As SqlCommandBuilder
        Dim rdrow As DataRow
        sqlQuery = "select project_job_code_id,sort_order,job_code_name,invoice_sort_order from project_job_code where project_id = '" & Replace(Convert.ToString(Session("pid")), "'", "''") & "' order by job_code_name Asc"
        adorder = New SqlDataAdapter(sqlQuery, CStr(Session("cnGlobal")))
        adorder.Fill(dsorder)
        cbSort = New SqlCommandBuilder(adorder)
        cbSort.ConflictOption = ConflictOption.OverwriteChanges
        If Not dsorder Is Nothing Then
            For Each rdrow In dsorder.Tables(0).Rows
                rdrow.BeginEdit()
                ' The position in the name-ordered table plus one becomes the job code's
                ' sort_order. invoice_sort_order is loaded but not changed.
                rdrow("sort_order") = dsorder.Tables(0).Rows.IndexOf(rdrow) + 1
                rdrow.EndEdit()
            Next
        End If
        adorder.Update(dsorder)
        project_job_code.fp_UpdateJobCodeSortOrder(Session("pid").ToString)
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
    End Sub
    ''' <summary>
    ''' The descending counterpart for job codes. Example: names A, B, C get C=1, B=2, A=3.
    ''' </summary>
    Protected Sub lnkSortTasksZToA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSortTasksZToA.Click
        'UPDATE JOB CODE SORTORDER
        Dim sqlQuery As String
        Dim dsorder As New DataSet
        Dim adorder As SqlDataAdapter
        Dim cbSort As SqlCommandBuilder
        Dim rdrow As DataRow
        sqlQuery = "select project_job_code_id,sort_order,job_code_name,invoice_sort_order from project_job_code where project_id = '" & Replace(Convert.ToString(Session("pid")), "'", "''") & "' order by job_code_name Desc"
        adorder = New SqlDataAdapter(sqlQuery, CStr(Session("cnGlobal")))
        adorder.Fill(dsorder)
        cbSort = New SqlCommandBuilder(adorder)
        cbSort.ConflictOption = ConflictOption.OverwriteChanges
        If Not dsorder Is Nothing Then
            For Each rdrow In dsorder.Tables(0).Rows
                rdrow.BeginEdit()
                ' The position plus one becomes sort_order, as in the ascending handler.
                rdrow("sort_order") = dsorder.Tables(0).Rows.IndexOf(rdrow) + 1
                rdrow.EndEdit()
            Next
        End If
        ' Saves the new order before fp_UpdateJobCodeSortOrder runs and the tree is rebuilt.
        adorder.Update(dsorder)
        project_job_code.fp_UpdateJobCodeSortOrder(Session("pid").ToString)
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
    End Sub
End Class

' Fills the option controls of the Reports page and keeps them in step with the standard-report
' tree and the custom-report grid. Each fp_Fill method reads the saved report_filters row for
' Session("Reports_report_id") and the user in Session("sUserID"). It then rebuilds a DataTable
' held in ViewState from the passed option array, binds that table to a list or grid, and
' preselects or checks items from the saved mreports_param columns. The grid handler sets
' Session("sUserID") from the selected custom report. The tree and grid handlers call each other
' with string senders ("CUSTOMCALL", "SELECTTREENODE"), so a pick in either one selects the match
' in the other without endless recursion.
Imports CrystalDecisions.Shared
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the additional-options drop-down from arrVals and preselects the saved
    ''' mreports_param08 text. When ShowDropDown is False, it empties and hides the list and its
    ''' label.
    ''' </summary>
    Private Sub fp_FillddTwo(ByVal arrVals() As String, Optional ByVal ShowDropDown As Boolean = True)
        'List of Additional Options
        ViewState("dtDropDownTable").Clear()
        Dim drNew As DataRow
        ' Both branches below append the same value, because the first branch only runs when the
        ' two session IDs are equal. The filter row is therefore always looked up for
        ' Session("sUserID").
        Dim strSQL As String = "SELECT mreports_param08 FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id " &
                                "WHERE R.report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "' "
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strSQL &= "AND RF.user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
        Else
            strSQL &= "AND RF.user_id = '" & Session("sUserID").ToString.Replace("'", "''") & "';"
        End If
        Dim oSQL As New SQLNative
        Dim dr As Data.SqlClient.SqlDataReader = oSQL.ExecuteSqlReader(strSQL)
        ' The result of Read is ignored. Every column access below is guarded by HasRows, so an
        ' empty result never touches a missing row.
        dr.Read()
        If ShowDropDown Then
            ' Rows are filled by index 0, while binding reads the DropDownItem column. The table
            ' kept in this ViewState key is expected to carry that column first.
            For i As Integer = 0 To arrVals.Length - 1
                drNew = ViewState("dtDropDownTable").NewRow
                drNew(0) = arrVals(i)
                ViewState("dtDropDownTable").rows.add(drNew)
            Next
            ddTwo.DataSource = ViewState("dtDropDownTable")
            ddTwo.DataTextField = "DropDownItem"
            ddTwo.DataValueField = "DropDownItem"
            ddTwo.DataBind()

            If dr.HasRows Then
                ' FindByText returns Nothing when the saved text is not among the items, so
                ' IndexOf gives -1 and the list ends with no selection.
                ddTwo.SelectedIndex = ddTwo.Items.IndexOf(ddTwo.Items.FindByText(dr("mreports_param08").ToString()))
            ElseIf ddTwo.Items.IndexOf(ddTwo.Items.FindByText("Only Summary Totals")) >= 0 Then
                ddTwo.SelectedIndex = ddTwo.Items.IndexOf(ddTwo.Items.FindByText("Only Summary Totals"))
            End If
            ddTwo.DataTextField = "DropDownItem"
            ddTwo.DataValueField = "DropDownItem"
            ddTwo.Visible = True
            lblDropDownTwo.Visible = True
        Else
            ddTwo.Items.Clear()
            ddTwo.DataSource = Nothing
            ddTwo.DataBind()
            ddTwo.Visible = False
            lblDropDownTwo.Visible = False
        End If
        If Not dr.IsClosed Then dr.Close()

    End Sub
    ''' <summary>
    ''' Same pattern as fp_FillddTwo, applied to the first sort drop-down and the saved
    ''' mreports_param01. There is no fallback default when no row exists.
    ''' </summary>
    Private Sub fp_FillddSort(ByVal arrVals() As String, Optional ByVal ShowDropDown As Boolean = True)
        'List of Sort Options
        ViewState("dtDropDownTable").Clear()
        Dim drNew As DataRow
        Dim strSQL As String = "SELECT mreports_param01 FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id " &
                                "WHERE R.report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "' "
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strSQL &= "AND RF.user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
        Else
            strSQL &= "AND RF.user_id = '" & Session("sUserID").ToString.Replace("'", "''") & "';"
        End If
        Dim oSQL As New SQLNative
        Dim dr As Data.SqlClient.SqlDataReader = oSQL.ExecuteSqlReader(strSQL)
        dr.Read()

        If ShowDropDown Then
            For i As Integer = 0 To arrVals.Length - 1
                drNew = ViewState("dtDropDownTable").NewRow
                drNew(0) = arrVals(i)
                ViewState("dtDropDownTable").rows.add(drNew)
            Next
            firstSortDD.DataSource = ViewState("dtDropDownTable")
            firstSortDD.DataTextField = "DropDownItem"
            firstSortDD.DataValueField = "DropDownItem"
            firstSortDD.DataBind()
            If dr.HasRows Then
                firstSortDD.SelectedIndex = firstSortDD.Items.IndexOf(firstSortDD.Items.FindByText(dr("mreports_param01").ToString()))
            End If
            firstSortDD.Visible = True
            lblSortddOne.Visible = True
        Else
            firstSortDD.Items.Clear()
            firstSortDD.DataSource = Nothing
            firstSortDD.DataBind()
            firstSortDD.Visible = False
            lblSortddOne.Visible = False
        End If
        If Not dr.IsClosed Then dr.Close()
    End Sub
    ''' <summary>
    ''' Fills the employee-role and project lists and sets the group checkboxes from one saved
    ''' filter row. Which checkboxes appear depends on the report name. For a custom report, the
    ''' name comes from the parent report, so a custom copy gets the same layout as its base report.
    ''' </summary>
    Private Sub fp_FillMultiSelectOptions(ByVal arrddEmployee() As String, ByVal arrddProject() As String, Optional ByVal ShowDropDown As Boolean = True)

        Dim strSQL As String = "SELECT R.report_id, mreports_param02, mreports_param03, mreports_param04, mreports_param05, mreports_param06 FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id "
        strSQL &= " WHERE R.report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "' "

        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strSQL &= "AND RF.user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
        Else
            strSQL &= "AND RF.user_id = '" & Session("sUserID").ToString.Replace("'", "''") & "';"
        End If

        Dim oSQL As New SQLNative
        Dim dr As Data.SqlClient.SqlDataReader = oSQL.ExecuteSqlReader(strSQL)
        ' The reader is opened before the Try block, so the Finally below closes it even when name
        ' lookup or binding throws.
        dr.Read()
        Dim reportname As String
        Try
            ' An unset ViewState value compares as False here, so pages that never picked a custom
            ' report use Reports_report_id.
            If ViewState("CustomReportSelected") = True Then
                reportname = report.GetReportName(Session("Reports_Parent_report_id").ToString)
            Else
                reportname = report.GetReportName(Session("Reports_report_id").ToString)
            End If


            Dim drNew As DataRow
            Dim drNew1 As DataRow
            ' The two lists use separate ViewState tables because each one is bound as its own
            ' DataSource.
            ViewState("dtDropDownTable").Clear()
            ViewState("dtDropDownTable2").Clear()
            If ShowDropDown Then
                For i As Integer = 0 To arrddEmployee.Length - 1
                    drNew = ViewState("dtDropDownTable").NewRow
                    drNew(0) = arrddEmployee(i)
                    ViewState("dtDropDownTable").rows.add(drNew)
                Next

                For i As Integer = 0 To arrddProject.Length - 1
                    drNew1 = ViewState("dtDropDownTable2").NewRow
                    drNew1(0) = arrddProject(i)
                    ViewState("dtDropDownTable2").rows.add(drNew1)
                Next

                ddEmpRole.DataSource = ViewState("dtDropDownTable")
                ddEmpRole.DataTextField = "DropDownItem"
                ddEmpRole.DataValueField = "DropDownItem"
                ddEmpRole.DataBind()

                If dr.HasRows Then
                    ' A saved role checks chkEmployee and selects the matching item. A null or
                    ' empty value unchecks it. With no saved row, both checkbox and selection keep
                    ' their earlier state.
                    If Not (IsDBNull(dr("mreports_param02")) Or String.IsNullOrEmpty(dr("mreports_param02").ToString)) Then
                        chkEmployee.Checked = True
                        ddEmpRole.SelectedIndex = ddEmpRole.Items.IndexOf(ddEmpRole.Items.FindByText(dr("mreports_param02").ToString()))
                    Else
                        chkEmployee.Checked = False
                    End If
                End If

                ddProject.DataSource = ViewState("dtDropDownTable2")
                ddProject.DataTextField = "DropDownItem"
                ddProject.DataValueField = "DropDownItem"
                ddProject.DataBind()

                If dr.HasRows Then
                    If Not (IsDBNull(dr("mreports_param04")) Or String.IsNullOrEmpty(dr("mreports_param04").ToString)) Then
                        chkProject.Checked = True
                        ddProject.SelectedIndex = ddProject.Items.IndexOf(ddProject.Items.FindByText(dr("mreports_param04").ToString()))
                    Else
                        chkProject.Checked = False
                    End If
                End If


                'chk box control
                lblSortBy.Visible = True
                chkEmployee.Visible = True
                lblEmployee.Visible = True

                ' Report names are compared after ToUpper, so the stored name's case does not
                ' matter.
                If reportname.ToUpper = "EXPENSE CARD REPORT" Then
                    chkServiceType.Visible = False
                    lblServiceType.Visible = False
                Else
                    If dr.HasRows Then
                        ' AndAlso stops before the numeric compare, so a null or empty
                        ' mreports_param03 never reaches "= 1" and simply leaves the box
                        ' unchecked.
                        If Not (IsDBNull(dr("mreports_param03"))) AndAlso Not String.IsNullOrEmpty(dr("mreports_param03").ToString) AndAlso dr("mreports_param03") = 1 Then
                            chkServiceType.Checked = True
                        Else
                            chkServiceType.Checked = False
                        End If
                    End If
                    chkServiceType.Visible = True
                    lblServiceType.Visible = True
                End If

                chkProject.Visible = True
                lblProject.Visible = True

                ' Time card reports hide the expense-type option, just as the expense card report
                ' hides service type above.
                If (reportname.ToUpper = "TIME CARD REPORT" Or reportname.ToUpper = "TIME CARD PROFITABILITY REPORT") Then
                    chkExpenseType.Visible = False
                    lblExpenseType.Visible = False

                Else
                    If dr.HasRows Then
                        If Not (IsDBNull(dr("mreports_param06"))) AndAlso Not String.IsNullOrEmpty(dr("mreports_param06").ToString) AndAlso dr("mreports_param06") = 1 Then
                            chkExpenseType.Checked = True
                        Else
                            chkExpenseType.Checked = False
                        End If
                    End If
                    chkExpenseType.Visible = True
                    lblExpenseType.Visible = True
                End If

                If dr.HasRows Then
                    ' mreports_param05 packs two flags by position after trimming. Character 1
                    ' drives chkPhase and character 3 drives chkJobCode. For example, "1,0" checks
                    ' Phase only, "0,1" checks Job Code only, and a one-character "1" checks Phase
                    ' and unchecks Job Code because Mid returns "".
                    If Not (IsDBNull(dr("mreports_param05")) Or String.IsNullOrEmpty(dr("mreports_param05").ToString)) Then
                        Dim mreport_param05 As String
                        mreport_param05 = dr("mreports_param05")
                        Dim origValue As String = dr("mreports_param05")

                        mreport_param05 = Mid(Trim(mreport_param05), 1, 1)
                        Dim jobrule As String = Mid(Trim(origValue), 3, 1)
                        If (mreport_param05 = "1") Then
                            chkPhase.Checked = True
                        Else
                            chkPhase.Checked = False
                        End If
                        If (jobrule = "1") Then
                            chkJobCode.Checked = True
                        Else
                            chkJobCode.Checked = False
                        End If
                    End If


                End If
            Else
                ' The hide branch does not change chkPhase or chkJobCode, so their visibility is
                ' left to other code.
                ddEmpRole.Items.Clear()
                ddEmpRole.DataSource = Nothing
                ddEmpRole.DataBind()

                ddProject.Items.Clear()
                ddProject.DataSource = Nothing
                ddProject.DataBind()

                lblSortBy.Visible = False
                chkEmployee.Visible = False
                lblEmployee.Visible = False

                chkServiceType.Visible = False
                lblServiceType.Visible = False

                chkProject.Visible = False
                lblProject.Visible = False

                chkExpenseType.Visible = False
                lblExpenseType.Visible = False
            End If
        Catch ex As Exception
            ' Any failure is shown to the user instead of propagating, and the controls stay in
            ' whatever partial state they reached.
            Alert.Show(ex.Message)
        Finally
            If Not dr.IsClosed Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds the address grid from parallel arrays: arrVals gives column 0 and arrChks gives
    ''' column 1. arrChks must hold at least as many entries as arrVals. chkAddressToUse is checked
    ''' when a saved mreports_param09 value exists.
    ''' </summary>
    Private Sub fp_FillAddressToUseGrid(ByVal arrVals() As String, ByVal arrChks() As Integer, Optional ByVal ShowGrid As Boolean = True)
        Dim drNew As DataRow
        Dim strSQL As String = "SELECT R.report_id, mreports_param09 FROM report R INNER JOIN report_filters RF ON R.report_id = RF.report_id " &
                                "WHERE R.report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "' "
        If Session("sUserID").ToString = Session("gs_user_id").ToString Then
            strSQL &= "AND RF.user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
        Else
            strSQL &= "AND RF.user_id = '" & Session("sUserID").ToString.Replace("'", "''") & "';"
        End If

        Dim oSQL As New SQLNative
        ' The table is cleared even when ShowGrid is False, so the emptied grid in the Else branch
        ' matches it.
        ViewState("dtSortOptionsTable").Clear()

        Dim dr As Data.SqlClient.SqlDataReader = oSQL.ExecuteSqlReader(strSQL)
        dr.Read()

        If ShowGrid Then
            For i As Integer = 0 To arrVals.Length - 1
                drNew = ViewState("dtSortOptionsTable").NewRow


                drNew(0) = arrVals(i)
                drNew(1) = arrChks(i)
                ViewState("dtSortOptionsTable").Rows.Add(drNew)
            Next

            gridAddressToUse.DataSource = ViewState("dtSortOptionsTable")
            gridAddressToUse.DataBind()


            lblAddressToUse.Visible = True
            chkAddressToUse.Visible = True


            If dr.HasRows Then
                ' Only the presence of a value matters. Its content is not compared.
                If Not (IsDBNull(dr("mreports_param09")) Or String.IsNullOrEmpty(dr("mreports_param09").ToString)) Then
                    chkAddressToUse.Checked = True
                Else
                    chkAddressToUse.Checked = False
                End If
            End If

            gridAddressToUse.Visible = True

        Else
            gridAddressToUse.DataSource = Nothing
            gridAddressToUse.DataBind()
            gridAddressToUse.Visible = False
            lblAddressToUse.Visible = False
            chkAddressToUse.Visible = False
        End If

        If Not dr.IsClosed Then dr.Close()

    End Sub
    ''' <summary>
    ''' Reacts to a tree pick and also serves as a callable step with sender "CUSTOMCALL" from the
    ''' grid handler. One node value hides the search button and div1. Every other node shows them.
    ''' </summary>
    Private Sub tvStandardReports_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tvStandardReports.SelectedNodeChanged
        Try

            Dim myNode As TreeNode = tvStandardReports.SelectedNode
            Dim strSelectedNode As String = myNode.Value
            If strSelectedNode.ToUpper = "0000001A-0000-0000-0000-000000000000" Then
                btnSearch.Visible = False
                div1.Style.Add("display", "none")
            Else
                btnSearch.Visible = True
                div1.Style.Add("display", "block")
            End If
            ' Controls are refilled for the tree node first. For a CUSTOMCALL, the grid handler
            ' then refills them for the custom report, so the custom report's settings win.
            fp_fillControls(strSelectedNode)

            ' Passing "SELECTTREENODE" makes the grid handler skip its tree search, which ends the
            ' mutual calls after one round.
            If Not sender Is Nothing AndAlso sender.ToString = "CUSTOMCALL" Then
                gridCustomReports_SelectedIndexChanged("SELECTTREENODE", Nothing)
            Else
                fp_BindCustomReports()
            End If
            ' Stores the selected node's value path under the Reports module through
            ' AOCulture.gf_SaveUserPageView.
            AOCulture.gf_SaveUserPageView(Me, ArchiOffice.Security.SecModules.Reports, tvStandardReports.SelectedNode.ValuePath, "")
        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Children of a node are loaded on demand from the node's value when the tree expands it.
    ''' </summary>
    Private Sub tvStandardReports_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvStandardReports.TreeNodePopulate
        fp_PopulateSubLevel(e.Node.Value, e.Node)
    End Sub
    ''' <summary>
    ''' Applies a custom-report row: output format from cell 1, the filter owner and found-set flag
    ''' from cell 0, and the linked tree node from cell 6. Called with "SELECTTREENODE", it first
    ''' refills the controls from cell 0 and marks a custom report as selected.
    ''' </summary>
    Private Sub gridCustomReports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridCustomReports.SelectedIndexChanged

        If Not sender Is Nothing AndAlso sender.ToString = "SELECTTREENODE" Then
            ViewState("CustomReportSelected") = True
            fp_fillControls(gridCustomReports.SelectedItem.Cells(0).Text)
        End If

        Dim sTyp As String = gridCustomReports.SelectedItem.Cells(1).Text.ToUpper
        Select Case sTyp
            Case "PDF" : rdbPDF.Checked = True : rdbViewer.Checked = False : rdbRTF.Checked = False : rdbExport.Checked = False
            ' If the viewer option is hidden, a "VIEWER" setting falls back to PDF.
            Case "VIEWER" : rdbPDF.Checked = Not rdbViewer.Visible : rdbViewer.Checked = rdbViewer.Visible : rdbRTF.Checked = False : rdbExport.Checked = False
            Case "RTF" : rdbPDF.Checked = False : rdbViewer.Checked = False : rdbRTF.Checked = True : rdbExport.Checked = False
            Case "EXPORT" : rdbPDF.Checked = False : rdbViewer.Checked = False : rdbRTF.Checked = False : rdbExport.Checked = True
        End Select

        ' The DataGrid renders an empty cell as "&nbsp;". When cell 3 is empty, Session("sUserID")
        ' and the found-set checkbox keep whatever earlier selections left there.
        If Not gridCustomReports.SelectedItem.Cells(3).Text = "&nbsp;" Then
            Dim sUser As String = Session("gs_user_id").ToString
            Dim sSQL As String = ""

            sSQL = "SELECT IsCustom, user_id FROM report WHERE report_id = '" & gridCustomReports.SelectedItem.Cells(0).Text.Replace("'", "''") & "';"
            Dim dtTyp As DataTable = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), Data.SqlClient.SqlConnection), sSQL)
            If Not dtTyp Is Nothing Then
                If dtTyp.Rows.Count > 0 Then
                    ' For reports with IsCustom "3", a user who has no report_filters row of their
                    ' own reads the report owner's row instead. An empty or "0" count switches
                    ' sUser to the owner's user_id.
                    If dtTyp.Rows(0)("IsCustom").ToString = "3" Then
                        sSQL = "SELECT count(report_filters_id) FROM report_filters WHERE user_id = '" & Session("gs_user_id").ToString.Replace("'", "''") & "' " &
                            "AND report_id = '" & gridCustomReports.SelectedItem.Cells(0).Text.Replace("'", "''") & "';"
                        sSQL = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                        If sSQL = "" Or sSQL = "0" Then
                            sUser = dtTyp.Rows(0)("user_id").ToString
                        End If
                    End If
                End If
            End If
            ' The fill methods read this session value to decide whose saved filters load.
            Session("sUserID") = sUser

            sSQL = "SELECT foundset_use FROM report_filters WHERE report_id = '" & gridCustomReports.SelectedItem.Cells(0).Text.Replace("'", "''") & "' AND user_id = "
            If Session("sUserID").ToString = Session("gs_user_id").ToString Then
                sSQL &= "'" & Session("gs_user_id").ToString.Replace("'", "''") & "';"
            Else
                sSQL &= "'" & Session("sUserID").ToString.Replace("'", "''") & "';"
            End If
            Dim strFnd As String = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
            ' An empty scalar result is treated as 0, so the found-set box is unchecked instead of
            ' failing to convert.
            strFnd = If(strFnd = "", 0, strFnd)
            chkUseCurrentFoundSet.Checked = strFnd
        End If



        ' Cell 6 holds the tree value of the report this custom entry belongs to. The search runs
        ' only for real grid events, not for the SELECTTREENODE pass, which prevents re-entering
        ' the tree handler.
        If Not gridCustomReports.SelectedItem.Cells(6).Text = "&nbsp;" AndAlso Not sender Is Nothing AndAlso Not sender.ToString = "SELECTTREENODE" Then
            'loop through the treeview to find the corresponding node value

            For Each nd As TreeNode In tvStandardReports.Nodes
                For Each chnd As TreeNode In nd.ChildNodes
                    If chnd.ChildNodes.Count > 0 Then
                        ' Only children and grandchildren of root nodes are searched. Deeper nodes
                        ' are never matched.
                        For Each gchnd As TreeNode In chnd.ChildNodes
                            If gchnd.Value = gridCustomReports.SelectedItem.Cells(6).Text Then
                                gchnd.Selected = True
                                ' FindNode takes a value path, and for a root node that path is
                                ' just its value. The root's whole subtree is expanded so the
                                ' selection is visible.
                                tvStandardReports.FindNode(nd.Value).ExpandAll()

                                tvStandardReports_SelectedNodeChanged("CUSTOMCALL", Nothing)
                                ' Exit For leaves only the innermost loop, so the scan continues
                                ' over the remaining nodes after a match.
                                Exit For
                            End If
                        Next
                    Else
                        If chnd.Value = gridCustomReports.SelectedItem.Cells(6).Text Then
                            chnd.Selected = True
                            tvStandardReports.FindNode(nd.Value).ExpandAll()
                            tvStandardReports_SelectedNodeChanged("CUSTOMCALL", Nothing)
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

    End Sub

End Class

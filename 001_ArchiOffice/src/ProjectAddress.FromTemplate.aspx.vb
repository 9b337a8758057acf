Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Copies template phases into the current project. The empty Guid in hdn_phase means every
    ''' unused template phase of the project type; any other value copies that one template phase
    ''' with its unused ancestors and descendants. Phases are inserted first with no parent. Each
    ''' "newPhaseId;templateParentId" pair, ended by an apostrophe, is collected in a string. A
    ''' second pass then sets each parent once every row it may point to exists.
    ''' </summary>
    Protected Sub btnPhaseOk_Click(sender As Object, e As EventArgs) Handles btnPhaseOk.Click
        Try
            Dim oProjectPhase As project_phase
            Dim strInsert As String
            Dim dt As DataTable
            Dim strInsertParentId As String

            oProjectPhase = New project_phase
            dt = New DataTable

            If hdn_phase.Value = "00000000-0000-0000-0000-000000000000" Then

                ' Only template phases of this project type that the project has not already used
                ' are read. Ordering by parent_id and then sort_order keeps siblings in their
                ' template order.
                strInsert = "SELECT description,active_flag,hourly_flag,allocated,pref_phase_id,parent_id FROM pref_phases WHERE pref_phase_id NOT IN(SELECT pref_phase_id FROM project_phase WHERE project_id='" & Session("pid") & "' " &
                           "AND pref_phase_id IS NOT NULL) and pref_project_types_id='" & hdnProjectTypeId.Value.Replace("'", "''") & "' ORDER BY parent_id, sort_order asc;"

                dt = gf_GetDataTable2(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInsert)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    strInsert = ""
                    Dim irowCount As Integer
                    For irowCount = 0 To dt.Rows.Count - 1

                        ' All phases copied in this loop share one project_phase instance. Every
                        ' field is reassigned on each pass, with a fresh project_phase_id.
                        oProjectPhase.project_id = Guid.Parse(Session("pid"))
                        oProjectPhase.project_phase_id = Guid.NewGuid
                        oProjectPhase.ol_client_id = CShort(Session("gs_ol_client").ToString)

                        Dim strMaxQty As String

                        ' Sort order is the project's current highest sort_order plus one, e.g. a
                        ' max of 7 gives 8. An empty scalar, meaning no phases yet, gives 1. The
                        ' query runs before each insert, so every copied phase lands after the
                        ' previous one.
                        strMaxQty = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & oProjectPhase.project_id.ToString & "';", CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                        If strMaxQty = "" Then
                            oProjectPhase.sort_order = 1
                        Else
                            oProjectPhase.sort_order = CInt(strMaxQty) + 1
                        End If
                        oProjectPhase.phase_name = dt.Rows(irowCount).Item("description")
                        ' The flag columns are converted with CShort. A value that is not a number
                        ' throws, which ends the whole copy in the Catch below.
                        oProjectPhase.flag_active = CShort(dt.Rows(irowCount).Item("active_flag").ToString)
                        oProjectPhase.flag_hourly_cap = 0   ' Default value
                        oProjectPhase.flag_hourly_fee = CShort(dt.Rows(irowCount).Item("hourly_flag").ToString)

                        oProjectPhase.budget_hours = 0.0
                        ' TryParse writes 0 when it fails, so a blank or non-numeric allocation
                        ' gives a budget of 0.
                        Double.TryParse(dt.Rows(irowCount).Item("allocated").ToString, oProjectPhase.budget_hours)

                        oProjectPhase.flag_show_on_invoice = 1   ' Default value
                        oProjectPhase.pref_phase_id = If(dt.Rows(irowCount).Item("pref_phase_id") Is Nothing, Nothing, CType(dt.Rows(irowCount).Item("pref_phase_id"), System.Guid))

                        ' A phase whose template parent is blank or the empty Guid stays at root
                        ' level, and no pair is recorded for it.
                        If Not dt.Rows(irowCount).Item("parent_id").ToString = "" Then
                            If Not dt.Rows(irowCount).Item("parent_id").ToString = "00000000-0000-0000-0000-000000000000" Then
                                ' The pair links the new phase id to the template parent id,
                                ' because the parent's own project phase id may not exist yet.
                                strInsert = strInsert & oProjectPhase.project_phase_id.ToString + ";" + dt.Rows(irowCount).Item("parent_id").ToString + "'"
                            End If
                        End If

                        ' The template id and the new phase id are passed to Add_Project_Job_Codes
                        ' only after the phase row is inserted, and only when the template id is
                        ' not DBNull.
                        oProjectPhase.Insert_project_phase(True)

                        If Not IsDBNull(dt.Rows(irowCount).Item("pref_phase_id")) Then
                            Add_Project_Job_Codes(dt.Rows(irowCount).Item("pref_phase_id").ToString, oProjectPhase.project_phase_id.ToString)
                        End If

                        ' Holds the last phase inserted, so the refreshed tree can select it
                        ' afterwards.
                        ViewState("NodetoSelect") = oProjectPhase.project_phase_id
                    Next
                End If

                Dim arrLine() As String
                Dim oParentID, oPrefID As Object
                Dim line As String

                ' For example, "A;P'B;Q'" splits into "A;P", "B;Q" and a trailing empty entry,
                ' which is skipped. Each remaining entry gives the new phase id before ";" and the
                ' template parent id after it.
                arrLine = strInsert.Split("'")

                For Each line In arrLine

                    If line = String.Empty Then
                        Continue For
                    End If

                    oPrefID = line.Split(";")(0)
                    oParentID = line.Split(";")(1)

                    ' The parent is found by its template id within this project. This also works
                    ' when the parent phase was copied earlier rather than in this batch.
                    strInsert = "Update project_phase SET parent_id = (Select project_phase_id from project_phase WHERE pref_phase_id = "
                    strInsert += "'" + oParentID + "' AND project_id = '" + oProjectPhase.project_id.ToString + "') WHERE project_phase_id ='" + oPrefID + "'"
                    gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInsert)

                    ' The matched parent is flagged as having children so the tree shows it as
                    ' expandable.
                    strInsert = "Update project_phase SET node_has_children = 1 WHERE pref_phase_id = "
                    strInsert += "'" + oParentID + "' AND project_id = '" + oProjectPhase.project_id.ToString + "'"
                    gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInsert)

                Next

            Else

                ' The same unused-template filter as above applies, but all columns are read,
                ' because fp_InsertPhase reads the row by column name.
                strInsert = "SELECT * FROM pref_phases WHERE pref_phase_id NOT IN" &
                            "(SELECT pref_phase_id FROM project_phase WHERE project_id='" & Session("pid") & "' " &
                            "AND pref_phase_id IS NOT NULL) AND pref_project_types_id='" & hdnProjectTypeId.Value.Replace("'", "''") & "' ORDER BY parent_id, sort_order asc;"

                dt = gf_GetDataTable2(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInsert)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    strInsertParentId = String.Empty

                    ' get parent
                    Dim dRowFirst As DataRow = dt.Select("pref_phase_id='" & hdn_phase.Value & "'")(0)

                    ' A blank parent_id means the chosen template phase is a root, and no
                    ' ancestors are added.
                    If Not dRowFirst("parent_id").ToString = "" Then
                        ' Insert parent first if not already

                        Dim dRowParent = (From pr In dt Where pr("pref_phase_id") = dRowFirst("parent_id")).DefaultIfEmpty.First

                        ' Walks up the template chain, inserting each ancestor still in dt: first
                        ' the immediate parent, then the grandparent. Ancestors the project
                        ' already has are not in dt. When no row matches, DefaultIfEmpty yields
                        ' Nothing, which ends the loop. The later update still links to such
                        ' ancestors by their template id.
                        While (Not dRowParent Is Nothing)

                            strInsertParentId = strInsertParentId & fp_InsertPhase(dRowParent)
                            dRowParent = (From pr In dt Where pr("pref_phase_id") = dRowParent("parent_id")).DefaultIfEmpty.First

                        End While
                    End If

                    ' The chosen phase is inserted after its ancestors. Its pair, if any, is
                    ' appended to the same string.
                    strInsertParentId = strInsertParentId & fp_InsertPhase(dRowFirst)

                    ' Appends the pairs of every unused descendant, found depth-first from the
                    ' chosen template phase.
                    strInsertParentId = fp_FindPrefPhaseChildren(dt, hdn_phase.Value, strInsertParentId)

                    If Not strInsertParentId.Trim = String.Empty Then

                        Dim arrLine() As String
                        arrLine = strInsertParentId.Split("'")
                        Dim oParentID, oPrefID As Object

                        ' The first pair's id is read only to test that the string starts with a
                        ' pair. The loop below reads each pair again.
                        oPrefID = strInsertParentId.Split(";")(0)
                        If oPrefID <> String.Empty Then
                            oParentID = strInsertParentId.Split(";")(1)
                            Dim line As String
                            For Each line In arrLine

                                If line = String.Empty Then
                                    Continue For
                                End If
                                oPrefID = line.Split(";")(0)
                                oParentID = line.Split(";")(1)

                                ' Same linking as the "All" branch, but the project id is taken
                                ' directly from the session.
                                strInsertParentId = "Update project_phase SET parent_id = (Select project_phase_id from project_phase WHERE pref_phase_id = "
                                strInsertParentId += "'" + oParentID + "' AND project_id = '" + Session("pid") + "') WHERE project_phase_id ='" + oPrefID + "'"
                                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInsertParentId)

                                strInsertParentId = "Update project_phase SET node_has_children = 1 WHERE pref_phase_id = "
                                strInsertParentId += "'" + oParentID + "' AND project_id = '" + Session("pid") + "'"
                                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strInsertParentId)

                            Next
                        End If
                    End If
                End If
            End If

            ' The template list is reloaded so newly used phases disappear from it. The tree is
            ' then rebuilt from the database.
            LoadTemplatePhases()
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()

            If ViewState("NodetoSelect") IsNot Nothing Then
                ' FindNode takes a value path, and a root node's path is its id alone. When no
                ' node matches, nothing is selected.
                Dim oNode As TreeNode = treeviewPhases.FindNode(ViewState("NodetoSelect").ToString)

                If oNode IsNot Nothing Then

                    oNode.Selected = True

                    ' Runs the selection handler directly so the detail controls show the new
                    ' phase. Passing Nothing for both arguments is enough for that handler.
                    treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

                    ViewState("NodetoSelect") = Nothing

                End If
            End If

        Catch ex As Exception
            ' Rows inserted before a failure stay in the database. The user sees one generic
            ' alert.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PhaseError", "alert('The phases could not be added completely.');", True)
        End Try

    End Sub

    ''' <summary>
    ''' Copies one template phase row into the project and returns its "newId;templateParentId'"
    ''' pair. For a root template phase it returns an empty string.
    ''' </summary>
    Private Function fp_InsertPhase(ByVal dRow As DataRow) As String

        Try
            Dim strInsert As String
            Dim oProjectPhase As project_phase
            oProjectPhase = New project_phase

            strInsert = ""

            ' The sort order rule here matches the bulk loop: the project-wide maximum plus one,
            ' or 1 when the project has no phases yet.
            oProjectPhase.project_id = Guid.Parse(Session("pid"))
            oProjectPhase.project_phase_id = Guid.NewGuid
            oProjectPhase.ol_client_id = CShort(Session("gs_ol_client").ToString)

            Dim strMaxQty As String

            strMaxQty = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & oProjectPhase.project_id.ToString & "';", CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection))

            If strMaxQty = "" Then
                oProjectPhase.sort_order = 1
            Else
                oProjectPhase.sort_order = CInt(strMaxQty) + 1
            End If
            oProjectPhase.phase_name = dRow.Item("description")
            oProjectPhase.flag_active = CShort(dRow.Item("active_flag").ToString)
            oProjectPhase.flag_hourly_cap = 0   ' Default value
            oProjectPhase.flag_hourly_fee = CShort(dRow.Item("hourly_flag").ToString)

            oProjectPhase.budget_hours = 0.0
            Double.TryParse(dRow.Item("allocated").ToString, oProjectPhase.budget_hours)

            oProjectPhase.flag_show_on_invoice = 1   ' Default value
            oProjectPhase.pref_phase_id = If(dRow.Item("pref_phase_id") Is Nothing, Nothing, CType(dRow.Item("pref_phase_id"), System.Guid))

            ' Each call overwrites NodetoSelect, so after a batch the last inserted phase is the
            ' one reselected.
            ViewState("NodetoSelect") = oProjectPhase.project_phase_id

            If Not dRow.Item("parent_id").ToString = "" Then
                If Not dRow.Item("parent_id").ToString = "00000000-0000-0000-0000-000000000000" Then
                    strInsert = oProjectPhase.project_phase_id.ToString + ";" + dRow.Item("parent_id").ToString + "'"
                End If
            End If

            ' The insert must come before the job code copy, which receives the new phase id.
            oProjectPhase.Insert_project_phase(True)

            If Not IsDBNull(dRow.Item("pref_phase_id")) Then
                Add_Project_Job_Codes(dRow.Item("pref_phase_id").ToString, oProjectPhase.project_phase_id.ToString)
            End If
            Return strInsert

        Catch ex As Exception
            ' Rethrown so btnPhaseOk_Click's Catch shows the alert.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Recursively inserts every template child of pParentID found in dtTemp, depth-first. Each
    ''' child's pair is appended before those of its own children. The accumulated string is passed
    ''' in and returned.
    ''' </summary>
    Private Function fp_FindPrefPhaseChildren(ByVal dtTemp As DataTable, ByVal pParentID As String, ByVal lsTemp As String) As String
        Try
            ' Only rows still in dtTemp are visited, so template phases the project already has
            ' are skipped together with their subtrees.
            For Each dR As DataRow In dtTemp.Select("parent_id='" & pParentID & "'")
                lsTemp = lsTemp & fp_InsertPhase(dR)
                lsTemp = fp_FindPrefPhaseChildren(dtTemp, dR.Item("pref_phase_id").ToString, lsTemp)
            Next
            Return lsTemp
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Copies template job codes into the project. The empty Guid copies every unused top-level
    ''' code. Any other value copies the one code whose id it holds. Each copied code then pulls in
    ''' its template children through fp_findSubJobcodes.
    ''' </summary>
    Protected Sub btnjobcodeOk_Click(sender As Object, e As EventArgs) Handles btnjobcodeOk.Click
        Try
            Dim oprojectJobcode As project_job_code
            Dim strselect As String

            oprojectJobcode = New project_job_code

            Dim dtTable As DataTable = New DataTable

            ' A blank value, or the "undefined" text a client script can post, does nothing.
            If hdn_jobcode.Value.ToString = String.Empty Or hdn_jobcode.Value.ToString = "undefined" Then
                Exit Sub
            End If
            ' If control is not available and we select all traverse from beginning node or root node, which is actually the first node in tree view.
            If hdn_jobcode.Value = "00000000-0000-0000-0000-000000000000" Then
                ' Top-level codes are those with a null or empty-Guid parent that the project has
                ' not already used.
                strselect = "SELECT PJC.description,PJC.pref_job_code_id,PJC.bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC " & _
                            "WHERE PJC.ol_client_id = 1 AND (PJC.parent_id IS NULL OR PJC.parent_id = '00000000-0000-0000-0000-000000000000') AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "' AND PJC.pref_job_code_id NOT IN (SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 AND P.project_id = '" & Session("pid") & "' " & _
                            " AND  pref_job_code_id IS NOT NULL) " & _
                            "ORDER BY PJC.sort_order ASC;"
                dtTable = gf_GetDataTable2(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strselect)

                If dtTable IsNot Nothing AndAlso dtTable.Rows.Count > 0 Then
                    Dim irowCount As Integer
                    For irowCount = 0 To dtTable.Rows.Count - 1
                        oprojectJobcode = New project_job_code
                        oprojectJobcode.project_job_code_id = Guid.NewGuid
                        oprojectJobcode.pref_job_code_id = If(dtTable.Rows(irowCount).Item("pref_job_code_id") Is Nothing, Nothing, CType(dtTable.Rows(irowCount).Item("pref_job_code_id"), Guid))
                        oprojectJobcode.ol_client_id = CShort(Session("gs_ol_client").ToString)
                        oprojectJobcode.project_id = Guid.Parse(Session("pid"))
                        ' DBNull gives an empty string, which IsNumeric rejects, so bill_rate is
                        ' left unset for codes without a rate.
                        If IsNumeric(dtTable.Rows(irowCount).Item("bill_rate").ToString) Then
                            oprojectJobcode.bill_rate = CType(dtTable.Rows(irowCount).Item("bill_rate"), Double?)
                        End If

                        oprojectJobcode.job_code_name = dtTable.Rows(irowCount).Item("description")
                        oprojectJobcode.flag_cap = CShort(dtTable.Rows(irowCount).Item("cap_flag").ToString)
                        oprojectJobcode.flag_active = CShort(dtTable.Rows(irowCount).Item("active_flag").ToString)

                        Dim strMaxQty As String

                        ' Same numbering as for phases: the highest sort_order among the project's
                        ' job codes plus one, or 1 when there are none yet.
                        strMaxQty = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & oprojectJobcode.project_id.ToString & "';", CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection))

                        If strMaxQty = "" Then
                            oprojectJobcode.sort_order = 1
                        Else
                            oprojectJobcode.sort_order = CInt(strMaxQty) + 1
                        End If

                        oprojectJobcode.Insert_project_job_code()
                        ' The new project code id becomes the parent of the copied children. The
                        ' template id selects which template children to copy.
                        fp_findSubJobcodes(oprojectJobcode.pref_job_code_id.ToString, oprojectJobcode.project_job_code_id.ToString)
                    Next
                End If

            Else

                ' isnull maps a missing rate to 0, so in this branch bill_rate always passes the
                ' IsNumeric test.
                strselect = "SELECT PJC.description,PJC.pref_job_code_id,isnull(PJC.bill_rate,0) as bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC " & _
                            "WHERE PJC.ol_client_id = 1 and PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "'AND PJC.pref_job_code_id='" & hdn_jobcode.Value.Replace("'", "''") & "' " & _
                                            " ORDER BY PJC.sort_order ASC;"

                dtTable = gf_GetDataTable2(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strselect)

                If dtTable IsNot Nothing AndAlso dtTable.Rows.Count > 0 Then
                    oprojectJobcode.project_job_code_id = Guid.NewGuid
                    ' Only the first row is used; the query filters on a single template code id.
                    oprojectJobcode.pref_job_code_id = If(dtTable.Rows(0).Item("pref_job_code_id") Is Nothing, Nothing, CType(dtTable.Rows(0).Item("pref_job_code_id"), Guid))
                    oprojectJobcode.ol_client_id = CShort(Session("gs_ol_client").ToString)
                    oprojectJobcode.project_id = Guid.Parse(Session("pid"))
                    If IsNumeric(dtTable.Rows(0).Item("bill_rate").ToString) Then
                        oprojectJobcode.bill_rate = CType(dtTable.Rows(0).Item("bill_rate"), Double?)
                    End If
                    oprojectJobcode.job_code_name = dtTable.Rows(0).Item("description")
                    oprojectJobcode.flag_cap = CShort(dtTable.Rows(0).Item("cap_flag").ToString)
                    oprojectJobcode.flag_active = CShort(dtTable.Rows(0).Item("active_flag").ToString)

                    Dim strMaxQty As String

                    strMaxQty = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & oprojectJobcode.project_id.ToString & "';", CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection))

                    If strMaxQty = "" Then
                        oprojectJobcode.sort_order = 1
                    Else
                        oprojectJobcode.sort_order = CInt(strMaxQty) + 1
                    End If

                    oprojectJobcode.Insert_project_job_code()
                    fp_findSubJobcodes(oprojectJobcode.pref_job_code_id.ToString, oprojectJobcode.project_job_code_id.ToString)
                End If

            End If

            ' The job code tree is rebuilt first, then the template list is reloaded so codes now
            ' on the project no longer appear.
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            LoadTemplateJobcodes()
        Catch ex As Exception
            ' As with phases, codes inserted before a failure remain in the database.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JobcodeError", "alert('The job codes could not be added completely.');", True)
        End Try

    End Sub


    ''' <summary>
    ''' Copies the unused template children of prefjobcodeid into the project under the project code
    ''' parentid. Each child's own children are handed to fp_findSubchildJobcodes.
    ''' </summary>
    Private Sub fp_findSubJobcodes(ByVal prefjobcodeid As [String], ByVal parentid As [String])
        Try

            Dim strSql As String
            Dim dtTable As New DataTable
            Dim oprojectjobCode As New project_job_code

            ' The NOT IN subquery skips template children the project already has. Only unused
            ' children are copied.
            strSql = "SELECT PJC.description,PJC.pref_job_code_id,PJC.bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC " & _
                        "WHERE PJC.ol_client_id = 1 AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "' AND PJC.pref_job_code_id NOT IN (SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 AND P.project_id = '" & Session("pid") & "' " & _
                        " AND  pref_job_code_id IS NOT NULL) AND PJC.parent_id='" & prefjobcodeid & "'  " & _
                        "ORDER BY PJC.sort_order ASC;"

            dtTable = gf_GetDataTable2(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSql)

            If dtTable IsNot Nothing AndAlso dtTable.Rows.Count > 0 Then
                Dim irowCount As Integer
                For irowCount = 0 To dtTable.Rows.Count - 1
                    oprojectjobCode = New project_job_code
                    oprojectjobCode.project_job_code_id = Guid.NewGuid
                    oprojectjobCode.pref_job_code_id = If(dtTable.Rows(irowCount).Item("pref_job_code_id") Is Nothing, Nothing, CType(dtTable.Rows(irowCount).Item("pref_job_code_id"), Guid))
                    oprojectjobCode.ol_client_id = CShort(Session("gs_ol_client").ToString)
                    oprojectjobCode.project_id = Guid.Parse(Session("pid"))
                    ' parentid is a project_job_code id, not a template id, so the copy hangs
                    ' under the newly created project code.
                    oprojectjobCode.parent_id = Guid.Parse(parentid)
                    If IsNumeric(dtTable.Rows(irowCount).Item("bill_rate").ToString) Then
                        oprojectjobCode.bill_rate = CType(dtTable.Rows(irowCount).Item("bill_rate"), Double?)
                    End If
                    oprojectjobCode.job_code_name = dtTable.Rows(irowCount).Item("description")
                    oprojectjobCode.flag_cap = CShort(dtTable.Rows(irowCount).Item("cap_flag").ToString)
                    oprojectjobCode.flag_active = CShort(dtTable.Rows(irowCount).Item("active_flag").ToString)

                    Dim strMaxQty As String

                    strMaxQty = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & oprojectjobCode.project_id.ToString & "';", CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection))

                    If strMaxQty = "" Then
                        oprojectjobCode.sort_order = 1
                    Else
                        oprojectjobCode.sort_order = CInt(strMaxQty) + 1
                    End If
                    oprojectjobCode.Insert_project_job_code()
                    ' Called after the insert so the new code's id can serve as parent for the
                    ' next level.
                    fp_findSubchildJobcodes(oprojectjobCode.pref_job_code_id.ToString, oprojectjobCode.project_job_code_id.ToString)

                    ' This runs once per copied child, with the same update each time. The parent
                    ' is flagged only when at least one child was copied.
                    strSql = "UPDATE project_job_code SET node_has_children=1 WHERE project_job_code_id = '" & parentid & "';"
                    gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSql)

                Next

            End If

        Catch ex As Exception
            ' Rethrown so btnjobcodeOk_Click's Catch reports the failure.
            Throw
        End Try

    End Sub

End Class

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

#Region "User Defined Functions"

    ''' <summary>
    ''' Walks the children of pNode and sets each child's Checked from _dt. The first row whose
    ''' project_job_code_id equals the node's Value decides: assigned_flag = 1 checks the node and
    ''' any other value unchecks it. A child with no matching row keeps its current state, and its
    ''' children are not visited, because the recursion runs only inside the matched branch. An
    ''' exception ends the walk quietly and leaves nodes already set as they are.
    ''' </summary>
    Private Sub fp_SetChildCheck(ByVal pNode As TreeNode, ByVal _dt As DataTable)
        Dim dr As DataRow
        Try
            For Each cNode As TreeNode In pNode.ChildNodes
                ' The node value is quoted inside the DataTable filter, so the match is a text
                ' comparison against the column. Select runs a second time on the next line to
                ' take the first match.
                If _dt.Select("project_job_code_id = '" & cNode.Value & "'").Length >= 1 Then
                    dr = _dt.Select("project_job_code_id = '" & cNode.Value & "'")(0)
                    If Not dr Is Nothing Then
                        If dr("assigned_flag") = 1 Then
                            cNode.Checked = True
                        Else
                            cNode.Checked = False
                        End If
                        If cNode.ChildNodes.Count > 0 Then  ' check for child node
                            fp_SetChildCheck(cNode, _dt)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks only one level deep. It compares pValue with the direct children of each root node of
    ''' treeviewJobCodes and returns the first child whose Value matches. Root nodes and
    ''' grandchildren are never compared, and Nothing comes back when no child matches.
    ''' </summary>
    Private Function fp_GetChildNote(ByVal pValue As String) As TreeNode
        Try
            For Each cNode As TreeNode In treeviewJobCodes.Nodes
                If cNode.ChildNodes.Count > 0 Then  ' check for child node
                    For Each Child As TreeNode In cNode.ChildNodes
                        If Child.Value = pValue Then
                            Return Child
                        End If
                    Next
                End If
            Next
            Return Nothing
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Saves the form. It builds a Project from the controls and writes it with Update_project,
    ''' then inserts or updates the project address depending on the id BindData left in
    ''' ViewState("prj_address_id"). On success it refreshes the session's number and name, shows a
    ''' message and reloads the form through BindData. Any exception shows the "could not be
    ''' updated" alert instead, and steps already done are not undone.
    ''' </summary>
    Private Sub fp_UpdateProject()
        Try
            ' Session("pid") must hold a GUID string; otherwise parsing throws here and the error
            ' alert is shown before anything is written.
            Dim pProjectID As Guid = Guid.Parse(Session("pid"))
            Dim objProject As New Project

            objProject.project_id = pProjectID
            objProject.project_name = txtPrjName.Text.Trim
            objProject.ol_client_id = 1
            objProject.project_number = txtPrjNo.Text.Trim
            If ddPrjType.SelectedItem.Value <> Nothing Or ddPrjType.SelectedItem.Value <> "" Then
                objProject.clc_project_type_name = ddPrjType.SelectedItem.Text
            End If
            ' fp_fillDropDown binds vl_values_id as the item value, so the selected value is
            ' expected to parse as a GUID.
            objProject.project_type_id = Guid.Parse(ddPrjType.SelectedItem.Value)
            objProject.department = txtDepartment.Text.Trim
            objProject.status = ddPrjStatus.SelectedItem.Text
            ' Joins number and name with a colon; for example, number "P-12" and name "Library"
            ' give "P-12:Library".
            objProject.clc_project_name_full = objProject.project_number & ":" & objProject.project_name

            ' The three radio buttons are checked one after another, and each unchecked one sets
            ' its flag to 0. If more than one were checked, the later block wins for
            ' hdnProjectType, project_type_display and clc_category, so Internal beats RFP, which
            ' beats Billable. With none checked, those three stay unassigned.
            If radBillable.Checked = True Then
                objProject.flag_billable = 1
                hdnProjectType.Value = "Billable"
                objProject.project_type_display = "Billable"
                objProject.clc_category = "Billable"
            Else
                objProject.flag_billable = 0
            End If


            If radRFP.Checked = True Then
                objProject.flag_rfp = 1
                hdnProjectType.Value = "RFP"
                objProject.project_type_display = "RFP"
                objProject.clc_category = "RFP"
            Else
                objProject.flag_rfp = 0
            End If

            If radInternal.Checked = True Then
                objProject.flag_internal = 1
                hdnProjectType.Value = "Internal"
                objProject.project_type_display = "Internal"
                objProject.clc_category = "Internal"
            Else
                objProject.flag_internal = 0
            End If

            ' An empty hidden id leaves the matching property unassigned instead of parsing it.
            ' BindData writes "" into these fields when the stored id is null.
            If Not HiddenOriginator.Value = "" Then
                objProject.originator_id = Guid.Parse(HiddenOriginator.Value)
            End If
            If Not HiddenPrincipal.Value = "" Then
                objProject.principle_id = Guid.Parse(HiddenPrincipal.Value)
            End If
            ' The leader's display name is copied only together with a leader id, so a typed name
            ' without a chosen id stores neither.
            If Not HiddenProjectLeader.Value = "" Then
                objProject.project_leader_id = Guid.Parse(HiddenProjectLeader.Value)
                objProject.clc_project_leader_name = txtProjectLeader.Text
            End If

            ' The address object is filled now but saved only after Update_project returns, so an
            ' exception in the project update skips the address save.
            Dim objProjectAddress As New project_address

            objProjectAddress.project_address1 = txtAddress1.Text.Trim
            objProjectAddress.project_address2 = txtAddress2.Text.Trim
            objProjectAddress.project_city = txtCity.Text.Trim
            objProjectAddress.project_state = txtState.Text.Trim
            objProjectAddress.project_zip = txtZip.Text.Trim
            objProjectAddress.project_country = txtCountry.Text.Trim

            objProject.Update_project(pProjectID, True)

            ' BindData stores "" here when the project has no project_address row, so the first
            ' save inserts an address under a new GUID. The BindData call below then reloads the
            ' form and stores the new id, so later saves take the update branch.
            If ViewState("prj_address_id") = "" Or ViewState("prj_address_id") = Nothing Then
                objProjectAddress.project_id = pProjectID
                objProjectAddress.project_address_id = Guid.NewGuid()
                objProjectAddress.Insert_project_address()
            Else
                objProjectAddress.project_address_id = Guid.Parse((ViewState("prj_address_id")).ToString)
                objProjectAddress.Update_project_address(Guid.Parse(ViewState("prj_address_id")))
            End If

            ' Keeps the session's project number and name in step with what was just saved.
            Session("pnum") = txtPrjNo.Text.Trim
            Session("pname") = txtPrjName.Text.Trim
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project detail updated successfully.','MID'); </script>")
            ' Reloads the controls from the database so they show the stored values.
            BindData()

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "UpdateError", "alert('Project detail could not be updated.');", True)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the form from the project of the session: details, key people, billing client and the
    ''' project address (whose id is kept in ViewState("prj_address_id") for fp_UpdateProject).
    ''' </summary>
    Private Sub BindData()
        Try
            ' The LEFT JOINs keep the project row with nulls when a user, the contact or the
            ' address is missing. If a project had several project_address rows, the query would
            ' return several rows and only the first is used below.
            Dim cmd As New SqlCommand("SELECT p.project_name, p.project_number, p.project_type_id, p.department, p.status, p.flag_billable, p.flag_rfp, p.flag_internal, " & _
                "p.contact_id, p.originator_id, p.principle_id, p.project_leader_id, o.clc_user_name AS originator_name, pr.clc_user_name AS principal_name, " & _
                "l.clc_user_name AS leader_name, c.contact_name, a.project_address_id, a.project_address1, a.project_address2, a.project_city, a.project_state, " & _
                "a.project_zip, a.project_country FROM project p LEFT JOIN user_table o ON o.user_id = p.originator_id " & _
                "LEFT JOIN user_table pr ON pr.user_id = p.principle_id LEFT JOIN user_table l ON l.user_id = p.project_leader_id " & _
                "LEFT JOIN contact c ON c.contact_id = p.contact_id LEFT JOIN project_address a ON a.project_id = p.project_id " & _
                "WHERE p.project_id = @project_id", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(Session("pid").ToString)
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            ' With no project row, the controls are left exactly as they were.
            If dt.Rows.Count = 0 Then Exit Sub
            Dim dr As DataRow = dt.Rows(0)

            ' Concatenating with "" turns a DBNull column into an empty string, so null columns
            ' show as blank text.
            txtPrjName.Text = dr("project_name") & ""
            txtPrjNo.Text = dr("project_number") & ""
            ' The type is selected only if fp_fillDropDown has already bound an item with that id.
            ' hdnProjectTypeId receives the id either way.
            If ddPrjType.Items.FindByValue(dr("project_type_id").ToString) IsNot Nothing Then ddPrjType.SelectedValue = dr("project_type_id").ToString
            hdnProjectTypeId.Value = dr("project_type_id").ToString
            txtDepartment.Text = dr("department") & ""
            ' Status is matched by item text, against the literal texts fp_fillDropDown binds.
            ' ClearSelection runs first because a DropDownList cannot render with two items marked
            ' Selected.
            If ddPrjStatus.Items.FindByText(dr("status") & "") IsNot Nothing Then
                ddPrjStatus.ClearSelection()
                ddPrjStatus.Items.FindByText(dr("status") & "").Selected = True
            End If
            ' Flags are compared as text: 1 checks the button, while 0 or null (which becomes "")
            ' leaves it unchecked.
            radBillable.Checked = (dr("flag_billable") & "" = "1")
            radRFP.Checked = (dr("flag_rfp") & "" = "1")
            radInternal.Checked = (dr("flag_internal") & "" = "1")
            ' When several flags are set, RFP takes precedence, then Internal, then Billable; with
            ' none set the value is "".
            hdnProjectType.Value = If(radRFP.Checked, "RFP", If(radInternal.Checked, "Internal", If(radBillable.Checked, "Billable", "")))

            ' DBNull.ToString yields "", so a missing person leaves the hidden id empty and
            ' fp_UpdateProject then skips that id.
            HiddenOriginator.Value = dr("originator_id").ToString
            txtOriginator.Text = dr("originator_name") & ""
            HiddenPrincipal.Value = dr("principle_id").ToString
            txtPrincipal.Text = dr("principal_name") & ""
            HiddenProjectLeader.Value = dr("project_leader_id").ToString
            txtProjectLeader.Text = dr("leader_name") & ""
            ViewState("contactId") = dr("contact_id").ToString
            txtBillClient.Text = dr("contact_name") & ""

            ' Empty when the project has no address row, which sends fp_UpdateProject to the
            ' insert branch.
            ViewState("prj_address_id") = dr("project_address_id").ToString
            txtAddress1.Text = dr("project_address1") & ""
            txtAddress2.Text = dr("project_address2") & ""
            txtCity.Text = dr("project_city") & ""
            txtState.Text = dr("project_state") & ""
            txtZip.Text = dr("project_zip") & ""
            txtCountry.Text = dr("project_country") & ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binds the project team: one row per project_member of the session's project, in sort order.
    ''' </summary>
    Protected Sub bindGrid()
        Try
            ' The INNER JOIN drops members whose user_id has no user_table row. The handlers below
            ' read Cells(0) as the member id, Cells(2) as the user id and Cells(4) as the sort
            ' order. ORDER BY sort_order is the order the Moveupdown swap changes.
            Dim cmd As New SqlCommand("SELECT pm.project_member_id, u.clc_user_name, pm.user_id, pm.member_role, pm.sort_order, pm.bill_rate, pm.flag_active, pm.flag_approve_slips " & _
                "FROM project_member pm INNER JOIN user_table u ON u.user_id = pm.user_id WHERE pm.project_id = @project_id ORDER BY pm.sort_order", _
                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            cmd.Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(Session("pid").ToString)
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(dt)
            grid.DataSource = dt
            grid.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Renames a project's document folder after its number changes. It reads the stored folder
    ''' name, records the current document path, and builds the new folder name as the preferences
    ''' prefix plus the new project number. It then renames the directory on disk, rewrites stored
    ''' document paths, and saves the folder and the rest of the form. An invalid number or a
    ''' failure in these steps shows the folder alert; a failure inside fp_UpdateProject shows that
    ''' method's own alert instead.
    ''' </summary>
    Private Sub fp_UpdateProjectFolder()
        Try
            Dim objProject As New Project()

            Dim query As String = ""
            query = "SELECT folder FROM project " & _
                     " WHERE project_id ='" & Session("pid") & "';"
            Dim dt As DataTable = New DataTable
            Dim oldpPath As String
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
            fp_ValidateProjectNumber() ' the documents folder as it is before the number changes
            ' a project with no folder stored keeps its documents in the prefix-and-number folder
            oldpPath = dt.Rows(0)("folder") & ""
            ' For example, a pDocPath ending in "/PRJ-100" gives "PRJ-100". GetFileName of "" is
            ' "", so an empty path leaves oldpPath empty and no rename happens.
            If oldpPath = "" Then oldpPath = IO.Path.GetFileName(CStr(ViewState("pDocPath")))

            Dim DocumentPath As String
            Dim projectFolder As String

            query = "SELECT project_folder_prefix,doc_storage_path_win FROM preferences " & _
                     " WHERE ol_client_id =1;"
            ' The returned value is used as the folder prefix placed before the project number.
            projectFolder = gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))

            ' Rejects a number containing characters not allowed in a file name, or one that is
            ' empty or only dots after trimming, such as "..". This check runs before any rename
            ' or update.
            If txtPrjNo.Text.Trim.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse txtPrjNo.Text.Contains("\") OrElse txtPrjNo.Text.Trim.Trim("."c) = "" Then
                Throw New ArgumentException("Invalid project number.")
            End If
            ' For example, prefix "PRJ-" and number "1042" give the folder "PRJ-1042".
            objProject.folder = projectFolder & txtPrjNo.Text.Trim

            DocumentPath = Document.DocumentPath(Session("pid"), DocumentType.Project)

            ' String.Replace swaps every occurrence of the old folder name in the project's
            ' document path for the new one, giving the rename target.
            If oldpPath <> "" Then DocumentPath = DocumentPath.Replace(oldpPath, objProject.folder)
            If oldpPath <> "" AndAlso Directory.Exists(ViewState("pDocPath")) Then
                Dim di As New IO.DirectoryInfo(ViewState("pDocPath"))
                ' Rename moves the directory from the recorded path to the new one. It throws when
                ' the target already exists, and then neither the document paths nor the project
                ' are updated.
                Rename(ViewState("pDocPath"), DocumentPath)
                UpdateFileUncPath(oldpPath, objProject.folder)
            End If
            ' This first save writes the folder, the only property set on objProject.
            ' fp_UpdateProject then saves the form, including the new number, and
            ' fp_ValidateProjectNumber refreshes pDocPath for the new location.
            objProject.Update_project(Guid.Parse(Session("pid")), False)
            fp_UpdateProject()
            fp_ValidateProjectNumber()

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "FolderError", "alert('Project folder could not be updated.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites file_unc_path on every document row of the session's project, replacing each
    ''' occurrence of OldpNum with NewpNum. For example, "docs\PRJ-100\a.pdf" becomes
    ''' "docs\PRJ-1042\a.pdf". Single quotes in both names are doubled so they stay inside the SQL
    ''' literals, and failures are swallowed.
    ''' </summary>
    Private Sub UpdateFileUncPath(ByVal OldpNum As String, ByVal NewpNum As String)
        Try
            Dim query As String
            query = "UPDATE document SET file_unc_path=REPLACE(file_unc_path,'" & OldpNum.Replace("'", "''") & "','" & NewpNum.Replace("'", "''") & "') WHERE clc_project_id = @project_id"
            Dim oNative As New SQLNative
            oNative.AddParameter("@project_id", SqlDbType.UniqueIdentifier, Guid.Parse(Session("pid").ToString))
            oNative.ExecuteSql(query, True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the project's document path in ViewState("pDocPath"). Backslashes become slashes,
    ''' then each "//" becomes "\\"; for example, "\\srv\docs\PRJ-100" becomes "\\srv/docs/PRJ-100".
    ''' An empty path stores "", and an exception leaves the previous value.
    ''' </summary>
    Private Sub fp_ValidateProjectNumber()
        Try
            Dim strPath As String = Document.gf_GetProjectDocPath(Session("pid"))
            If strPath <> "" Then
                ViewState("pDocPath") = strPath.Replace("\", "/")
                ViewState("pDocPath") = ViewState("pDocPath").Replace("//", "\\")
            Else
                ViewState("pDocPath") = ""
            End If

        Catch ex As Exception

        End Try
    End Sub

#Region "Project Team"
    ''' <summary>
    ''' Loads the lookup lists: the member role table (kept in ViewState("MemberRoleDataTable")),
    ''' the project type dropdown, the fixed status list and the active project teams. Both
    ''' value-list tables get a blank first row holding Guid.Empty, so the dropdown can show no
    ''' choice.
    ''' </summary>
    Private Sub fp_fillDropDown()
        Try

            Dim query As String
            query = "SELECT description,vl_values_id FROM value_lists_values WHERE vl_id=4 "

            Dim dt As DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
            Dim dtr As DataRow
            dtr = dt.NewRow()
            ' The role query selects description first and vl_values_id second, so index 1 takes
            ' the id here; the type query below selects them the other way round.
            dtr(1) = Guid.Empty
            dtr(0) = ""

            dt.Rows.InsertAt(dtr, 0)

            ' Kept in ViewState, so the table travels with the page between postbacks.
            ViewState("MemberRoleDataTable") = dt

            '-- Project type in edit address page
            Dim pid As String
            pid = Session("pid").ToString
            query = "SELECT vl_values_id,description FROM value_lists_values WHERE vl_id=3 "

            query &= "ORDER BY  description;"

            Dim prjTypeDataTable As New DataTable
            ViewState("PrjTypeDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
            Dim dr As DataRow
            dr = CType(ViewState("PrjTypeDataTable"), DataTable).NewRow
            dr(0) = Guid.Empty
            dr(1) = ""
            CType(ViewState("PrjTypeDataTable"), DataTable).Rows.InsertAt(dr, 0)

            ddPrjType.DataTextField = "description"
            ddPrjType.DataValueField = "vl_values_id"
            ' The dropdown binds to the ViewState table, with its blank row first.
            ddPrjType.DataSource = ViewState("PrjTypeDataTable")
            ddPrjType.DataBind()

            '-- Project Status in Edit address page
            Dim PrjstatusStr As String() = {"Active", "Inactive", "Cancelled", "Completed", "Awarded", "Awarded to Competitor", "Open", "Template"}
            ddPrjStatus.Items.Clear()
            ddPrjStatus.DataSource = PrjstatusStr
            ' Binding a string array with empty field names makes each item's text and value the
            ' string itself. BindData's FindByText and fp_UpdateProject's SelectedItem.Text rely
            ' on this.
            ddPrjStatus.DataTextField = ""
            ddPrjStatus.DataValueField = ""
            ddPrjStatus.DataBind()

            Dim dt1 As New DataTable
            query = ""
            ' Only active teams of client 1, ordered by sort_order and then description.
            query = "SELECT PT.description, PT.pref_project_team_id FROM pref_project_team PT "
            query &= " WHERE  PT.is_active = 1 AND PT.ol_client_id =1"
            query &= " ORDER BY PT.sort_order,PT.description;"
            dt1 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

            ddlTeam.DataSource = dt1
            ddlTeam.DataTextField = "description"
            ddlTeam.DataValueField = "pref_project_team_id"
            ddlTeam.DataBind()
        Catch ex As Exception

        End Try
    End Sub
#End Region

#End Region

#Region "Zoom Project Team"
    ''' <summary>
    ''' Fills ddlEmployees with active, not-deleted users of client 1 who are not yet members of
    ''' this project. It shows their contact name and orders them by clc_user_name. It runs again
    ''' after a delete so the removed user becomes selectable.
    ''' </summary>
    Private Sub fp_fill_Employee_Dropdown()
        Try
            Dim pid As String
            pid = Session("pid").ToString
            Dim query As String
            query = ""
            query = "SELECT C.contact_name,U.user_id FROM [user_table]U"
            query &= " INNER JOIN contact C ON U.contact_id = C.contact_id "
            query &= " WHERE U.status = 'Active' AND U.ol_client_id = 1 "
            query &= " AND (U.is_deleted IS NULL OR U.is_deleted = 0) "
            query &= " AND U.user_id NOT IN (SELECT PM.user_id FROM project_member PM WHERE PM.project_id = '" & pid & "' "
            query &= "  AND PM.ol_client_id = 1 ) "
            query &= "ORDER BY  U.clc_user_name Asc;"
            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
            ddlEmployees.DataSource = dt
            ddlEmployees.DataTextField = "contact_name"
            ddlEmployees.DataValueField = "user_id"
            ddlEmployees.DataBind()
            dt.Dispose()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.DeleteCommand
        Try
            Dim pid As String
            Dim objProjectMember As New Project_member

            pid = Session("pid").ToString
            ' A member who already has time_expense rows on this project is not deleted; the
            ' client-side AlertProjectTeamMemberDelete is shown instead. Cells(2) supplies the
            ' user id, with quotes doubled.
            If CInt(gf_ExecuteQueryScalar("SELECT COUNT(user_id)FROM time_expense WHERE user_id='" & e.Item.Cells(2).Text.Replace("'", "''") & "' AND project_id='" & pid & "'", HttpContext.Current.Session("cnGlobal"))) > 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "AlertProjectTeamMemberDelete();", True)

            Else
                ' Otherwise the row is deleted by the member id in Cells(0), and both the grid and
                ' the employee list are reloaded.
                objProjectMember.Delete_project_member(Guid.Parse(e.Item.Cells(0).Text))
                bindGrid()
                fp_fill_Employee_Dropdown()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles two custom grid commands. "Update" saves the role, bill rate and both flags of one
    ''' row. "Moveupdown" swaps the sort_order of two rows picked one after another, using two
    ''' hidden fields that hold "sortorder^memberid".
    ''' </summary>
    Private Sub grid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.ItemCommand
        Try
            If e.CommandName = "Update" Then
                Dim objProjectMember As New Project_member
                objProjectMember.member_role = CType(e.Item.FindControl("txtRole"), TextBox).Text
                objProjectMember.bill_rate = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(e.Item.FindControl("txtBillRate"), TextBox).Text)
                ' The role id is found by exact description in value list 4, the same list
                ' fp_fillDropDown loads as MemberRoleDataTable.
                Dim rolrid As String = gf_ExecuteQueryScalar("Select vl_values_id FROM [value_lists_values] WHERE vl_id=4 and description = '" & objProjectMember.member_role.Replace("'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
                ' With no role found, role_id is left unassigned on the record.
                If Not String.IsNullOrEmpty(rolrid) Then
                    objProjectMember.role_id = Guid.Parse(rolrid)
                End If
                If CType(e.Item.FindControl("chkFlagActive"), CheckBox).Checked = True Then
                    objProjectMember.flag_active = 1
                Else
                    objProjectMember.flag_active = 0
                End If
                If CType(e.Item.FindControl("chkFlagApproveslips"), CheckBox).Checked = True Then
                    objProjectMember.flag_approve_slips = 1
                Else
                    objProjectMember.flag_approve_slips = 0
                End If
                ' The member id in Cells(0) selects the record; the grid is then rebound.
                objProjectMember.Update_project_member(Guid.Parse(e.Item.Cells(0).Text))
                bindGrid()
            ElseIf e.CommandName = "Moveupdown" Then
                'display up down array after sorting gird as per move and clear that string array
                If hdnSortOrderSecond.Value = "" Then
                    ' When only the first pick exists, a click on a row with a different sort
                    ' order becomes the second pick. A click on a row with the first pick's sort
                    ' order clears both picks and stops.
                    If hdnSortOrderFirst.Value.Split("^")(0) <> e.Item.Cells(4).Text Then
                        hdnSortOrderSecond.Value = e.Item.Cells(4).Text & "^" & e.Item.Cells(0).Text
                    Else
                        hdnSortOrderFirst.Value = ""
                        hdnSortOrderSecond.Value = ""
                        Exit Sub
                    End If
                End If
                If hdnSortOrderSecond.Value = "" Then
                    Exit Sub
                End If
                ' Identical picks leave nothing to swap.
                If hdnSortOrderFirst.Value = hdnSortOrderSecond.Value Then
                    Exit Sub
                End If
                Dim query As String
                ' Swaps the two sort orders: the first member gets the second pick's value and the
                ' second member gets the first's. For example, picks "3^A" and "5^B" leave A at 5
                ' and B at 3. Both picks are then cleared and the grid is rebound in the new
                ' order.
                query = "UPDATE project_member SET sort_order='" & hdnSortOrderSecond.Value.Split("^")(0).Replace("'", "''") & "' WHERE project_id='" & Session("pid") & "' " & _
                "AND project_member_id='" & hdnSortOrderFirst.Value.Split("^")(1).Replace("'", "''") & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), query)
                query = "UPDATE project_member SET sort_order='" & hdnSortOrderFirst.Value.Split("^")(0).Replace("'", "''") & "' WHERE project_id='" & Session("pid") & "' " & _
                "AND project_member_id='" & hdnSortOrderSecond.Value.Split("^")(1).Replace("'", "''") & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), query)
                hdnSortOrderFirst.Value = ""
                hdnSortOrderSecond.Value = ""
                bindGrid()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid.ItemDataBound
        Try
            ' Only data rows are adjusted; header, footer, pager and edit rows are left as bound.
            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then


                ' Entries of Session("ProjectSec") equal to "0" restrict the row. Entry 23
                ' disables the role box, both checkboxes and delete; entry 24 disables the bill
                ' rate; entry 29 hides the bill rate with display:none, so the box is still
                ' rendered. When entry 23 is not "0", the role box gets the suggestion handlers
                ' instead.
                If (Session("ProjectSec")(23)) = "0" Then

                    CType(e.Item.FindControl("txtRole"), TextBox).Enabled = False
                    CType(e.Item.FindControl("chkFlagApproveslips"), CheckBox).Enabled = False
                    CType(e.Item.FindControl("chkFlagActive"), CheckBox).Enabled = False
                    CType(e.Item.FindControl("lnkDelete"), ImageButton).Enabled = False

                Else
                    ' The handler empties the box when its text contains "[" and then calls
                    ' GetItems for role suggestions. Turning autocomplete off keeps the browser's
                    ' own suggestions out of the way.
                    CType(e.Item.FindControl("txtRole"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false);")
                    CType(e.Item.FindControl("txtRole"), TextBox).Attributes.Add("autocomplete", "off")
                    CType(e.Item.FindControl("txtRole"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false);")

                End If
                If (Session("ProjectSec")(24)) = "0" Then
                    CType(e.Item.FindControl("txtBillRate"), TextBox).Enabled = False
                End If
                If (Session("ProjectSec")(29)) = "0" Then
                    CType(e.Item.FindControl("txtBillRate"), TextBox).Style.Add("display", "none")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid.PageIndexChanged

        Try
            ' DataGrid paging needs the data bound again after the index is set.
            grid.CurrentPageIndex = e.NewPageIndex
            bindGrid()
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Property   Attributes"
    ''' <summary>
    ''' Wires suggestion handlers on five text boxes. On key up and on focus, text containing "[" is
    ''' cleared and GetItems is called with that box's list name, and browser autocomplete is turned
    ''' off. The department box also calls _hids() on key up, and the country box passes two more
    ''' arguments on key up than on focus.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Try
            txtDepartment.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Department_ajax',false); _hids();")
            txtDepartment.Attributes.Add("autocomplete", "off")
            txtDepartment.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Department_ajax',false);")
            txtCountry.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Country_ajax',false,'','txtOriginator')")
            txtCountry.Attributes.Add("autocomplete", "off")
            txtCountry.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Country_ajax',false);")
            txtOriginator.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Originator_ajax',false)")
            txtOriginator.Attributes.Add("autocomplete", "off")
            txtOriginator.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Originator_ajax',false);")
            txtPrincipal.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Principal_ajax',false)")
            txtPrincipal.Attributes.Add("autocomplete", "off")
            txtPrincipal.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Principal_ajax',false);")
            txtProjectLeader.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ProjectLeader_ajax',false)")
            txtProjectLeader.Attributes.Add("autocomplete", "off")
            txtProjectLeader.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ProjectLeader_ajax',false);")

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Code Generated By Webforms Designer "

#End Region

    Protected Sub grid_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grid.SelectedIndexChanged

    End Sub
End Class

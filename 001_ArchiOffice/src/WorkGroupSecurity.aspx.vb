Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports ArchiOffice.AOCulture
''' <summary>
''' Runs a page for editing security workgroups: a grid of groups, a category drop-down and a grid
''' of that group's privileges in the chosen category. On first load it fills the drop-down, binds
''' the groups, selects the first one and binds its privileges. Every later handler ends by
''' rebinding, so gridGroup must have a selected item before bindPrivilegeGrid runs, since that
''' method reads the selected row's name. Saving walks both grids and writes only the rows whose
''' values changed. Adding a group first saves pending edits, then creates the group with one
''' disallowed privilege row per privilege and one disallowed report row per report.
''' </summary>
Public Class WorkGroupSecurity
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the new group's GUID string during an add; gridGroup_ItemDataBound swaps it for that
    ''' row's item index, and btnAddRecord_Click clears it to "" afterwards.
    ''' </summary>
    Dim lsAddedRecord As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'If the session variable is empty that means the session has expired and site needs to be refreshed (through JS, not server side).  
        'If it's a post back event then refresh the content
        If Session("ID") <> Session.SessionID Then
            ' A session whose stored ID no longer matches the current SessionID gets only the
            ' timeout message, and Response.End stops the rest of the page from running.
            MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read them.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Initial Fill or post back
        If Not Page.IsPostBack Then
            ' The drop-down has to be filled before bindPrivilegeGrid runs, because the privilege
            ' query filters on ddType's selected value and text.
            fp_fillDropDown()
            bindGridGroup()
            If gridGroup.Items.Count > 0 Then
                gridGroup.SelectedIndex = 0
                bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If
        End If

        If Not IsPostBack Then
            ' Logged only on the first GET, so postbacks within the page are not counted as extra
            ' views.
            gf_SaveUserPageView(Me, SecModules.Preferances, "Security:WorkGroupSecurity", "")
        End If


    End Sub
#Region "Bind Grid Group"
    Protected Sub bindGridGroup()
        Dim lsSQL As String
        ' The LEFT JOIN adds a non-null USG_ID only for groups that have at least one non-deleted
        ' user of the current client; for unused groups it is null, and ItemDataBound reads the
        ' in-use state from the rendered row.
        lsSQL = "SELECT security_group.[security_group_id], [name], [is_default], UT.[security_group_id] AS USG_ID FROM security_group " & _
            "LEFT JOIN (SELECT DISTINCT security_group_id FROM [user_table] " & _
            "WHERE (is_deleted IS NULL OR is_deleted = 0) " & _
            "AND ol_client_id = " & Session("gs_ol_client") & ") " & _
            "UT ON UT.security_group_id = security_group.security_group_id ORDER BY name ASC;"
        Dim ldtGroup As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        ' A sort saved by gridGroup_SortCommand replaces the SQL ORDER BY name on the DefaultView,
        ' so the chosen order lasts across rebinds.
        If ViewState("OrderBy") IsNot Nothing Then
            ldtGroup.DefaultView.Sort = ViewState("OrderBy").ToString()
        End If
        gridGroup.DataSource = ldtGroup.DefaultView
        gridGroup.DataBind()
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when the value converts to True; DBNull and values CBool cannot convert
    ''' both give False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return (CBool(objParam))
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#Region "Bind Privilege Grid"
    ''' <summary>
    ''' With the default empty pGroupID the query matches no group rows, so callers pass the
    ''' selected row's cell 0 text.
    ''' </summary>
    Protected Sub bindPrivilegeGrid(Optional ByVal pGroupID As String = "")
        Dim lsSQL As String

        lsSQL = "SELECT a.security_group_privilege_id, " & _
        "a.is_allowed,a.security_privilege_id,b.name, a.security_group_id FROM security_group_privilege a, security_privilege b "

        lsSQL &= "WHERE a.security_privilege_id = b.security_privilege_id "
        lsSQL &= "AND b.security_privilege_category_id = '" & Replace(ddType.SelectedItem.Value, "'", "''") & "' "
        lsSQL &= "AND a.security_group_id = '" & Replace(pGroupID, "'", "''") & "' "
        ' In HOST mode, document-related and accounting-export privileges are left out, to match
        ' fp_fillDropDown dropping the Documents category.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            lsSQL &= "AND name <> 'Docs - Create New Folder' AND name NOT LIKE '%document%' AND name <> 'Access Accounting Export / QuickBooks Sync' "
        End If
        ' The 'Access Support' privilege is never listed under the System category.
        If ddType.SelectedItem.Text = "System" Then
            lsSQL &= " AND Name != 'Access Support' "
        End If
        lsSQL &= "ORDER BY name ASC ;"
        gridPrivilege.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        gridPrivilege.DataBind()
        ' Needs gridGroup.SelectedItem to be set; every caller sets or checks SelectedIndex first.
        lblPrivileges.Text = "Privileges: " & CType(gridGroup.SelectedItem.FindControl("txtname"), TextBox).Text
    End Sub
#End Region

    Protected Sub fp_fillDropDown()
        Dim lsSQL As String

        lsSQL = "Select [security_privilege_category_id], [name] FROM [security_privilege_category] "

        ' HOST mode hides the Documents category, so its privileges can never be picked in this
        ' mode.
        If Session("Mode") = "HOST" Then
            lsSQL &= " WHERE name <> 'Documents' "
        End If

        lsSQL &= " ORDER BY name ASC;"
        ddType.DataTextField = "name"
        ddType.DataValueField = "security_privilege_category_id"
        ddType.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        ddType.DataBind()
    End Sub
#Region "Event Handlers"
    Private Sub ddType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' SelectedIndex is -1 when no group is selected, so the privilege grid is only rebound
        ' when there is a group to show.
        If Not gridGroup.SelectedIndex = -1 Then
            bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
        End If
    End Sub
    Private Sub gridGroup_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridGroup.DeleteCommand
        Dim ldsGroup As New security_group
        Dim ldsGroupPrivilege As New security_group_privilege
        Dim ldsGroupReport As New security_group_report
        ' The group's privilege and report rows are deleted only when the group delete returns
        ' True; after that the first remaining group, if any, is selected.
        If ldsGroup.Delete_security_group(Guid.Parse(e.Item.Cells(0).Text)) Then
            ldsGroupPrivilege.Delete_security_group_privilege_by_group_id(Guid.Parse(e.Item.Cells(0).Text))
            ldsGroupReport.Delete_security_group_report_by_group_id(Guid.Parse(e.Item.Cells(0).Text))
            bindGridGroup()
            If gridGroup.Items.Count > 0 Then
                gridGroup.SelectedIndex = 0
                bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If
        End If

    End Sub

    Private Sub btnAddRecord_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Passing True saves pending edits before the grids are rebound, without showing the
        ' "saved" alert meant for user clicks.
        lnkSave_Click(lnkSave, New System.EventArgs(), True)
        Dim ldsGroup As New security_group
        Dim ldsGroupPrivilege As New security_group_privilege
        Dim ldsGroupReport As New security_group_report

        Dim llngNewID As Guid
        llngNewID = Guid.NewGuid

        ldsGroup.security_group_id = llngNewID
        ldsGroup.sort_order = 0
        ldsGroup.ol_client_id = Session("gs_ol_client")
        ldsGroup.is_default = 0
        ' The group starts with an empty name and not default, and is then named in place in the
        ' grid, whose txtname box gets focus below.
        ldsGroup.name = ""
        ldsGroup.shuffle = 0
        ldsGroup.Insert_security_group()

        Dim lsSQL As String
        lsSQL = ""
        ' Every privilege gets a row for the new group with is_allowed 0, so the privilege grid
        ' has a row to show and update for each one.
        lsSQL = "SELECT security_privilege_id FROM security_privilege;"
        Dim objDataTable As DataTable
        objDataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

        For Each objDR As DataRow In objDataTable.Rows
            ldsGroupPrivilege.security_group_privilege_id = Guid.NewGuid
            ldsGroupPrivilege.security_group_id = llngNewID
            ldsGroupPrivilege.ol_client_id = Session("gs_ol_client")
            ldsGroupPrivilege.security_privilege_id = objDR("security_privilege_id")
            ldsGroupPrivilege.is_allowed = 0
            ldsGroupPrivilege.Insert_security_group_privilege()
        Next

        Dim lsSQL2 As String
        lsSQL2 = ""
        ' Reports are seeded the same way, one disallowed security_group_report row per report.
        lsSQL2 = "SELECT report_id FROM report;"
        Dim objDataTable2 As DataTable
        objDataTable2 = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL2)

        For Each objDR As DataRow In objDataTable2.Rows
            ldsGroupReport.security_group_report_id = Guid.NewGuid
            ldsGroupReport.security_group_id = llngNewID
            ldsGroupReport.ol_client_id = Session("gs_ol_client")
            ldsGroupReport.report_id = objDR("report_id")
            ldsGroupReport.is_allowed = 0
            ldsGroupReport.Insert_security_group_report()
        Next

        Me.lsAddedRecord = ldsGroup.security_group_id.ToString

        bindGridGroup()
        If gridGroup.Items.Count > 0 Then
            ' When ItemDataBound met the new group's row, lsAddedRecord now holds that row's index
            ' (for example "3"), so that row is selected; if the GUID was never replaced it is not
            ' numeric and row 0 is selected.
            gridGroup.SelectedIndex = IIf(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
            gridGroup.SelectedItem.FindControl("txtname").Focus()
        End If
        lsAddedRecord = ""

    End Sub

    Private Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGroup.ItemDataBound

        If (e.Item.ItemType = ListItemType.Item Or _
          e.Item.ItemType = ListItemType.AlternatingItem Or _
          e.Item.ItemType = ListItemType.SelectedItem) Then

            ' A DataGrid renders an empty cell as "&nbsp;", so both values count as empty; a
            ' filled cell 6 makes delete show a warning and cancel, and otherwise delete asks for
            ' a confirmation.
            If e.Item.Cells(6).Text <> "" And e.Item.Cells(6).Text <> "&nbsp;" Then
                DirectCast(e.Item.FindControl("lnkDelete"), Image).Attributes.Add("onclick", "javascript: alert('This workgroup is in use.\nYou need to assign users from this workgroup to other workgroup before attempting to delete this workgroup.'); return false;")
            Else
                DirectCast(e.Item.FindControl("lnkDelete"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this item?');")
            End If

            '' attach a client side onclick event with the hidden field
            DirectCast(e.Item.FindControl("chkDefault"), CheckBox).Attributes.Add("onclick", "fnCheckUnCheck(this.id);fpSetRowChangedState(this);")
            ' fpSetRowChangedState marks the row on the client; fp_Save_security_group_privilege
            ' later reads the row's hdnRowChanged value to decide which groups to update.
            DirectCast(e.Item.FindControl("txtname"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")


            ' If() turns Nothing into "", which covers requests where no add is in progress and
            ' the field was never assigned.
            If If(lsAddedRecord, "") <> "" Then
                If lsAddedRecord = e.Item.Cells(0).Text Then
                    ' set the new index of the added item
                    lsAddedRecord = e.Item.ItemIndex
                End If
            End If
        End If


    End Sub
    Private Sub gridGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridGroup.SelectedIndexChanged
        Dim lsGroupID = gridGroup.SelectedItem.Cells(0).Text
        bindPrivilegeGrid(lsGroupID)
    End Sub

    Private Sub WorkGroupSecurity_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGroup.SortCommand
        'Set the default sort order as ascending order.
        'Check if last column sort clicked was same as the current clicked column and was ASC, sort in DESC.
        'Check if last column sort clicked was same as the current clicked column and was DESC, sort in ASC.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            ' Clicking the same column again flips between ASC and DESC; a different column always
            ' starts at ASC and becomes the new last sort field.
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "ASC"
        End If
        ' Rebinding applies the new ViewState("OrderBy") through bindGridGroup's DefaultView sort.
        bindGridGroup()
    End Sub

    Protected Sub fp_Save_security_group_privilege()
        Dim ldsGroupPrivilege As New security_group_privilege
        Dim ldsUserPrivilege As New user_security_privilege
        Dim ldsGroup As security_group
        Dim liCount As Integer
        Dim lRow As Integer
        ' A privilege is written only when its checkbox differs from the stored value.
        For lRow = 0 To gridPrivilege.Items.Count - 1
            'Save only if the values are changed.
            If CDbl(If(gridPrivilege.Items(lRow).Cells(3).Text, "")) <> (CInt(CType(gridPrivilege.Items(lRow).FindControl("chkAllowed"), CheckBox).Checked)) * -CDbl((1).ToString()) Then
                ldsGroupPrivilege.is_allowed = IIf((CType(gridPrivilege.Items(lRow).FindControl("chkAllowed"), CheckBox).Checked), 1, 0)
                ldsGroupPrivilege.Update_security_group_privilege(Guid.Parse(gridPrivilege.Items(lRow).Cells(0).Text))
                ldsUserPrivilege.is_allowed = IIf((CType(gridPrivilege.Items(lRow).FindControl("chkAllowed"), CheckBox).Checked), 1, 0)
                ldsUserPrivilege.is_custom = 0
                ' After a group privilege changes, the matching user privilege rows are set to the
                ' same value with is_custom 0, using the cell 5 and cell 4 values as keys.
                ldsUserPrivilege.Update_user_security_privilege_by_security_privilege_id(Guid.Parse(gridPrivilege.Items(lRow).Cells(5).Text), Guid.Parse(gridPrivilege.Items(lRow).Cells(4).Text))
            End If
        Next
        'Saving grid data
        ldsGroup = New security_group
        ' Only rows whose hdnRowChanged is "RowChanged" are written; clearing it first keeps the
        ' row from counting as changed again.
        For liCount = 0 To gridGroup.Items.Count - 1
            'If the row is changed
            If If(CType(gridGroup.Items(liCount).FindControl("hdnRowChanged"), HiddenField).Value, "") = "RowChanged" Then
                'First reset is_default field to 0.  
                CType(gridGroup.Items(liCount).FindControl("hdnRowChanged"), HiddenField).Value = ""
                ldsGroup.name = CType(gridGroup.Items(liCount).FindControl("txtname"), TextBox).Text
                ldsGroup.is_default = IIf((CType(gridGroup.Items(liCount).FindControl("chkDefault"), CheckBox).Checked), 1, 0)
                ' The reset runs before each changed group's update, so the update's is_default
                ' value is applied after it.
                ldsGroup.Reset_Default_Field_security_group()
                ldsGroup.Update_security_group(Guid.Parse(gridGroup.Items(liCount).Cells(0).Text))
            End If
        Next
        ' Rebinding reloads the privilege grid from the database, so its stored values match what
        ' was just saved.
        bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
    End Sub
    'Click event of the save button
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save_security_group_privilege()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        fp_Save_security_group_privilege()
        If Not pFromCode Then
            ' The success message is shown only for a real click; calls from btnAddRecord_Click
            ' pass pFromCode True and skip it.
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub
#End Region

End Class

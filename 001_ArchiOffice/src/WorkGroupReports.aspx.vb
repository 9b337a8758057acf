' Manages workgroups and the reports each one may run, using two grids on one page. The group grid
' lists groups with a marker for groups that still have active users of the current client.
' Selecting a group rebinds the report grid for that group and the report category chosen in
' ddType. Saving writes only the report checkboxes that differ from their stored value, along with
' matching user report rows, then writes group rows flagged as changed. Adding a group first saves
' pending edits, then creates disallowed report and privilege rows for the new group; every
' handler parses the group GUID from cell 0 of the group row.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports ArchiOffice.SyncSharp

Public Class WorkGroupReports
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Used only while a group is being added: it holds the new group's GUID string, then the item
    ''' index ItemDataBound finds for that GUID, and it is cleared afterwards.
    ''' </summary>
    Dim lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' The dropdown has to be bound before bindReportGrid runs, because the report query
            ' filters on ddType's selected value.
            fp_fillDropDown()
            bindGridGroup()
            If gridGroup.Items.Count > 0 Then
                gridGroup.SelectedIndex = 0
                bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If
        End If

        'page view
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Reports:WorkGroupReports", "")
        End If
    End Sub

    Protected Sub bindGridGroup()
        Dim lsSql As String
        ' With no sort chosen yet, groups are listed by name ascending; gridGroup_SortCommand
        ' stores the alternative order in ViewState("OrderBy").
        Dim lsOrderBy As String = If(ViewState("OrderBy") Is Nothing, "name ASC", ViewState("OrderBy").ToString)
        ' The LEFT JOIN leaves USG_ID null unless at least one non-deleted user of the current
        ' client belongs to the group; ItemDataBound reads this column to decide whether deletion
        ' is allowed.
        lsSql = "SELECT security_group.[security_group_id], [name], [is_default], UT.[security_group_id] AS USG_ID FROM security_group LEFT JOIN " &
                "(SELECT DISTINCT security_group_id FROM [user_table] WHERE (is_deleted IS NULL OR is_deleted = 0) AND ol_client_id = " & CInt(Session("gs_ol_client")).ToString() & ") UT ON UT.security_group_id = security_group.security_group_id " &
                "ORDER BY " & lsOrderBy & ";"
        gridGroup.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSql)
        gridGroup.DataBind()

    End Sub

    ''' <summary>
    ''' Returns False for DBNull or for any value whose Boolean conversion throws; otherwise it
    ''' returns the value converted to Boolean, so 1 yields True and 0 yields False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) = True Then
                ff_IsNull = False
            Else
                ff_IsNull = objParam
            End If
        Catch Ex As Exception
            ff_IsNull = False
        End Try
    End Function

    Protected Sub bindReportGrid(Optional ByVal pGroupID As String = "")
        Dim lsSQL As String

        lsSQL = "SELECT a.security_group_report_id, a.is_allowed, a.report_id, b.name FROM security_group_report a, report b "
        lsSQL = lsSQL & "WHERE a.report_id = b.report_id "
        ' Single quotes are doubled so the category ID and group ID can be embedded inside quoted
        ' SQL literals.
        lsSQL = lsSQL & "AND b.report_category_id = '" & Replace(ddType.SelectedItem.Value, "'", "''") & "' "
        lsSQL = lsSQL & "AND a.security_group_id = '" & Replace(pGroupID, "'", "''") & "' "
        ' In HOST mode, reports whose names start with Avery, and the report named Labels, are
        ' left out of the list.
        If HttpContext.Current.Session("mode") = "HOST" Then
            lsSQL = lsSQL & "AND b.name NOT LIKE 'Avery%' AND b.name <> 'Labels'"
        End If
        lsSQL = lsSQL & "ORDER BY name ASC;"

        gridReport.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        gridReport.DataBind()

        ' Reads the name text box of the selected group row, so a group row has to be selected
        ' before this is called.
        lblPrivileges.Text = "Reports: " & CType(gridGroup.SelectedItem.FindControl("txtname"), TextBox).Text
    End Sub
    Protected Sub fp_fillDropDown()

        Dim lsSql As String

        lsSql = "Select [report_category_id], [name] FROM [report_category];"
        ddType.DataTextField = "name"
        ddType.DataValueField = "report_category_id"
        ddType.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSql)
        ddType.DataBind()
    End Sub

    Private Sub ddType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' A category change with no group selected leaves the report grid as it is.
        If gridGroup.SelectedIndex <> -1 Then
            bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
        End If
    End Sub

    Private Sub gridGroup_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridGroup.DeleteCommand
        Dim lc_Object As New security_group
        Dim lc_Object_privilege As New security_group_privilege
        Dim lc_Object_report As New security_group_report

        ' The group's report rows and privilege rows are removed only after Delete_security_group
        ' reports success; the first remaining group is then reselected.
        If lc_Object.Delete_security_group(Guid.Parse(e.Item.Cells(0).Text)) Then
            lc_Object_report.Delete_security_group_report_by_group_id(Guid.Parse(e.Item.Cells(0).Text))
            lc_Object_privilege.Delete_security_group_privilege_by_group_id(Guid.Parse(e.Item.Cells(0).Text))
            bindGridGroup()
            If gridGroup.Items.Count > 0 Then
                gridGroup.SelectedIndex = 0
                bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If
        End If

    End Sub

    Private Sub gridGroup_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridGroup.ItemCommand

    End Sub

    Private Sub btnAddRecord_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Pending checkbox and name edits are saved before the grid is rebound; passing True
        ' suppresses the saved-message alert.
        lnkSave_Click(lnkSave, New EventArgs, True)

        Dim lc_Object As New security_group
        Dim lc_Object_privilege As New security_group_privilege
        Dim lc_Object_report As New security_group_report

        Dim lnewID As New Guid
        lnewID = Guid.NewGuid
        lc_Object.security_group_id = lnewID
        lc_Object.sort_order = 0
        lc_Object.ol_client_id = Session("gs_ol_client")
        lc_Object.is_default = 0
        lc_Object.name = ""
        lc_Object.shuffle = 0
        ' The new group starts with an empty name, is not the default, and uses the current
        ' client, so the user names it in the grid.
        lc_Object.Insert_security_group()

        Dim rst As DataTable
        Dim dro As DataRow
        Dim PSQL As String
        PSQL = ""

        'Added to insert security group report to all reports
        PSQL = "SELECT report_id FROM report WHERE ISNULL(IsCustom,0) <> 2;"

        ' ISNULL turns a null IsCustom into 0, so only reports with IsCustom equal to 2 get no
        ' row; each report gets a fresh row ID and starts disallowed.
        rst = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), PSQL)
        For Each dro In rst.Rows
            lc_Object_report.security_group_report_id = Guid.NewGuid
            lc_Object_report.security_group_id = lnewID
            lc_Object_report.ol_client_id = Session("gs_ol_client")
            lc_Object_report.report_id = CType(dro("report_id"), System.Guid)
            lc_Object_report.is_allowed = 0
            lc_Object_report.Insert_security_group_report()
        Next

        'Added to insert privilege to all groups
        PSQL = ""
        PSQL = "SELECT security_privilege_id FROM security_privilege;"
        ' One disallowed privilege row is inserted for every security privilege; the same object
        ' is reused and gets a new ID on each pass.
        rst = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), PSQL)
        For Each dro In rst.Rows
            lc_Object_privilege.security_group_privilege_id = Guid.NewGuid
            lc_Object_privilege.security_group_id = lnewID
            lc_Object_privilege.ol_client_id = Session("gs_ol_client")
            lc_Object_privilege.security_privilege_id = CType(dro("security_privilege_id"), System.Guid)
            lc_Object_privilege.is_allowed = 0
            lc_Object_privilege.Insert_security_group_privilege()
        Next

        ' Binding the grid raises ItemDataBound, which replaces the GUID with the matching row
        ' index; for example, if the new group sorts third, lsAddedRecord becomes "2" and that row
        ' is selected.
        lsAddedRecord = lc_Object.security_group_id.ToString
        bindGridGroup()
        If gridGroup.Items.Count > 0 Then
            ' If no row matched, the value is not numeric, so the first row is selected instead.
            gridGroup.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
            gridGroup.SelectedItem.FindControl("txtname").Focus()
        End If
        lsAddedRecord = ""
    End Sub

    Private Sub gridGroup_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridGroup.ItemDataBound

        ' Only data rows are handled; the header and footer have no delete image or name box.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or
           e.Item.ItemType = ListItemType.SelectedItem Then

            ' The USG_ID cell is blank or "&nbsp;" only when no active user of this client is in
            ' the group. Otherwise the click shows an alert and returns false, so no delete
            ' postback happens.
            If e.Item.Cells(6).Text <> "" And e.Item.Cells(6).Text <> "&nbsp;" Then
                ' The existing comment's in-use check decides which of the two client scripts the
                ' delete image gets.
                CType(e.Item.FindControl("lnkDelete"), Image).Attributes.Add("onclick", "javascript: alert('This workgroup is in use.\nYou need to assign users from this workgroup to other workgroup before attempting to delete this workgroup.'); return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this item?');")
            End If

            ' Clicking cell 3 or editing the name calls fpSetRowChangedState; the save routine
            ' writes a group row only if its hdnRowChanged value reads RowChanged.
            e.Item.Cells(3).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtname"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")

            'Ability to add a workgroup report from an empty list
            If lsAddedRecord Is Nothing = False AndAlso lsAddedRecord <> "" Then
                ' Each data row's GUID text in cell 0 is compared with the newly added group's
                ' GUID.
                If lsAddedRecord = e.Item.Cells(0).Text Then
                    lsAddedRecord = e.Item.ItemIndex
                End If
            End If

        End If
    End Sub

    Private Sub gridGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridGroup.SelectedIndexChanged
        Dim lsID As String

        lsID = gridGroup.SelectedItem.Cells(0).Text
        bindReportGrid(lsID)

    End Sub

    Private Sub WorkGroupSecurity_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridGroup_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridGroup.SortCommand
        ' Clicking the same column again flips its direction, and a new column starts ascending.
        ' No field is stored at first, so the first click on name gives "name ASC", and a second
        ' click gives "name DESC".
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If
        bindGridGroup()
    End Sub

    Protected Sub fp_Save_security_report()
        Dim lc_Object As New security_group_report
        Dim lc_User_Object As New user_security_report

        Dim lsTemp As String
        Dim lnflag As Integer

        ' Cell 1 holds the stored allowed value as text, and a row is written only when the
        ' checkbox differs from it.
        For iCounter As Integer = 0 To gridReport.Items.Count - 1
            lsTemp = gridReport.Items(iCounter).Cells(1).Text
            If lsTemp Is Nothing Then lsTemp = "" 'fix for error Object ref not set to an instance of object 
            ' CInt(True) is -1, so multiplying by -1 maps a checked box to 1 and an unchecked box
            ' to 0, ready to compare with the stored text.
            lnflag = CInt(CType(gridReport.Items(iCounter).FindControl("chkAllowed"), CheckBox).Checked) * (-1)
            If lsTemp <> lnflag.ToString() Then 'checkbox is not stored at database update and also reset for users 
                lc_Object.is_allowed = If(CType(gridReport.Items(iCounter).FindControl("chkAllowed"), CheckBox).Checked = True, 1, 0)
                lc_Object.Update_security_group_report(Guid.Parse(gridReport.Items(iCounter).Cells(0).Text))

                'Workgroup/users with view update previliges
                lc_User_Object.is_allowed = If(CType(gridReport.Items(iCounter).FindControl("chkAllowed"), CheckBox).Checked = True, 1, 0)
                lc_User_Object.is_custom = 0
                ' Users' report rows for this report and the selected group get the same allowed
                ' value and have their custom flag reset to 0.
                lc_User_Object.Update_by_security_report_id(Guid.Parse(gridReport.Items(iCounter).Cells(3).Text), Guid.Parse(gridGroup.SelectedItem.Cells(0).Text))
            End If
        Next

        'Update Security Groups Table
        Dim lc_SecurityGroupObject As New security_group
        Dim lsRowChanged As String
        ' Group rows are written only where the client marked them as changed; the flag is cleared
        ' so a later save does not write them again.
        For i = 0 To gridGroup.Items.Count - 1
            lsRowChanged = CType(gridGroup.Items(i).FindControl("hdnRowChanged"), HiddenField).Value
            If lsRowChanged Is Nothing Then lsRowChanged = ""
            If lsRowChanged = "RowChanged" Then
                CType(gridGroup.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
                lc_SecurityGroupObject.name = CType(gridGroup.Items(i).FindControl("txtname"), TextBox).Text
                lc_SecurityGroupObject.is_default = If(CType(gridGroup.Items(i).FindControl("chkDefault"), CheckBox).Checked = True, 1, 0)
                ' Reset_Default_Field_security_group is called before each group update.
                lc_SecurityGroupObject.Reset_Default_Field_security_group()
                lc_SecurityGroupObject.Update_security_group(Guid.Parse(gridGroup.Items(i).Cells(0).Text))
            End If
        Next
        ' Rebinding refreshes the stored values in cell 1, so the next save compares against what
        ' was just written; this needs a selected group row.
        bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        'call this function and save checked values
        fp_Save_security_report()
    End Sub

    ''' <summary>
    ''' btnAddRecord calls this handler with pFromCode True so that pending edits are saved without
    ''' showing the confirmation message.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        'call this function and save checked values
        fp_Save_security_report()

        'display saved message
        If pFromCode = False Then
            ' Registering through ScriptManager lets the message script run after both full and
            ' partial postbacks.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub
End Class

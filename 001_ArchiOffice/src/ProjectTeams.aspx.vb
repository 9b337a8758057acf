Imports TimeLockRegLic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

''' <summary>
''' Form to create or update a proejct team
''' </summary>
Partial Class ProjectTeams
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Carries the id of a member row inserted during this request until the rebind finds it.
    ''' gridMembers_ItemDataBound swaps the GUID text for that row's item index, and the add
    ''' handlers then use it as the grid's SelectedIndex. It is a plain field, so it does not
    ''' survive to the next postback and is reset to an empty string after each use.
    ''' </summary>
    Private lsAddedRecordMember As String
    ''' <summary>
    ''' Works like lsAddedRecordMember but for a newly inserted team. gridTeams_ItemDataBound
    ''' replaces the GUID string with the bound row's item index, and btnAddRecordTeam_Click reads
    ''' it and then clears it.
    ''' </summary>
    Private lsAddedRecordTeam As String

#End Region

#Region "Global Page Event"
    '/*************************************************************************
    '//Procedure:       Page_Load()
    '//Description:     Initialize page.
    '//Parameter:       Null
    '//Returns:         Null
    '*************************************************************************/
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A mismatch between the stored ID and the live SessionID means this session was not
        ' started by the normal login path. The timeout message is written and Response.End stops
        ' the request, so no binding or event handler runs afterwards.
        If Session("ID") <> Session.SessionID Then ' make our drop-out more graceful
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields expose the product flavor and mode to client script on every
        ' request, including postbacks.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' This runs on every request, before any click handler. The radio therefore reads as
        ' checked by the time a handler runs, whatever was posted.
        radProject.Checked = True
        If Not IsPostBack Then
            ' These are only fallback values. The two settings readers below overwrite them when
            ' the user has a saved sort, and bindTeamGrid needs OrderBy to be set first.
            ViewState("OrderBy") = "sort_order DESC"
            ViewState("sSortDir") = "sort_order DESC"
            'to get sort order
            Call fp_getGridTeamSortOrder()
            Call fp_getGridMemberSortOrder()
            ' Order matters here. bindTeamGrid fills the teams, fp_Refresh selects a team and
            ' binds its members, and fillAjaxSessions loads the Session tables used by the
            ' autocomplete boxes and by fp_setBillrate.
            bindTeamGrid()
            fp_Refresh()
            fillAjaxSessions()
        End If

        If Not IsPostBack Then
            ' In the code shown, nothing stores SelectedTeamsId before this point on a first load.
            ' The logged key therefore ends with an empty suffix after "Teams:ProjectTeams:".
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Teams:ProjectTeams:" & ViewState("SelectedTeamsId"), "")

        End If

        If Page.IsPostBack Then
            ' This picks up a script-raised postback. postEventSourceID and postEventArgumentID
            ' name the standard event target and argument form fields, and the target
            ' "FillBillRate" carries a user id as its argument.
            If Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).ToString = "FillBillRate" Then
                    fp_setBillrate(Request.Form(postEventArgumentID).ToString)
                End If
            End If
        End If
    End Sub
#End Region
#Region "Private Sub fp_setBilrate"
    ''' <summary>
    ''' Runs when client script raises "FillBillRate" after a user is picked in a member row. If
    ''' that user is already stored in the selected team, it alerts and rebinds the members.
    ''' Otherwise it finds the grid row whose HiddenMember equals the id and writes that user's HR
    ''' bill rate and active state to the row's record. The empty Catch swallows every error in the
    ''' method.
    ''' </summary>
    Private Sub fp_setBillrate(ByVal uId As String)
        Try
            ' Counts the stored member rows for this user in the selected team. The team id comes
            ' from the first cell of the selected team row.
            Dim lsSQL As String = "SELECT COUNT(*) FROM pref_project_team_member WHERE user_id ='" & uId.Replace("'", "''") & "'"
            lsSQL = lsSQL & " AND pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "';"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The scalar comes back as text. Both an empty string and "0" mean no existing row for
            ' this user.
            If lsSQL <> "" And lsSQL <> "0" Then
                Alert.Show("User is already added")
                ' Sender and e are not read by that handler. Calling it directly just records the
                ' selected index and rebinds the member grid.
                gridTeams_SelectedIndexChanged(Nothing, Nothing)
                Exit Sub
            End If
            Dim tbMembers As New DataTable
            tbMembers = Session("ProjectTeams_Members")
            ' The Session table was loaded by fillAjaxSessions, so the lookup below sees users as
            ' they were when the page first loaded.
            If tbMembers.Rows.Count > 0 Then
                Dim row As DataRow()
                ' The column positions used below follow the SELECT in fillAjaxSessions: 0 is ID,
                ' 1 is bill_rate, 2 is user_id and 3 is status. Only the first match is used.
                row = tbMembers.Select("user_id = '" & uId.Replace("'", "''") & "'")

                For Each i As DataGridItem In gridMembers.Items
                    Dim itemIndex As Integer
                    ' ItemIndex is the item's position in gridMembers.Items, so it indexes the
                    ' same row that the loop is visiting.
                    itemIndex = CInt(i.ItemIndex.ToString)
                    Dim hdnMemberId As HiddenField = CType(gridMembers.Items(itemIndex).FindControl("HiddenMember"), HiddenField)
                    If hdnMemberId.Value = uId Then
                        Dim member As New pref_project_team_member
                        member.user_id = Guid.Parse(uId)
                        member.billing_rate = CDbl(row(0)(1))
                        ' Only the exact status text "Active" gives 1. Every other status,
                        ' including an empty one, stores 0.
                        If row(0)(3).ToString = "Active" Then
                            member.flag_active = 1
                        Else
                            member.flag_active = 0
                        End If
                        ' The first cell of a member row holds its pref_project_team_member_id.
                        ' That id is the key this update is sent for.
                        member.Update_pref_project_team_member(Guid.Parse(gridMembers.Items(itemIndex).Cells(0).Text))
                        ' The rebind happens inside the loop, once for each row whose hidden
                        ' member id matches.
                        gridTeams_SelectedIndexChanged(Nothing, Nothing)
                    End If
                Next
            End If

        Catch eErr As Exception
        End Try
    End Sub
#End Region
#Region "GridTeamMember"
    ''' <summary>
    ''' Removes one member by the id in the row's first cell. Elsewhere the same delete call takes
    ''' Guid.Empty with a mode word and a team id; here the id is given and both strings are empty.
    ''' After fp_Refresh rebinds, the saved team selection is put back.
    ''' </summary>
    Private Sub gridMembers_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridMembers.DeleteCommand
        Dim oMember As New pref_project_team_member
        oMember.Delete_pref_project_team_member(Guid.Parse(e.Item.Cells(0).Text), "", "")
        fp_Refresh()
        ' Appending an empty string turns a never-set ViewState entry into "", so a first-time
        ' delete skips the restore. A stored -1 means no team was selected.
        If ViewState("SelectedTeamsId") & "" <> "" Then
            If ViewState("SelectedTeamsId") <> "-1" Then
                gridTeams.SelectedIndex = ViewState("SelectedTeamsId")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds a blank member row to the selected team and puts the cursor in its member box. Pending
    ''' edits are saved first with pFromCode True, because the rebind below reloads every row from
    ''' the database and would drop typed but unsaved values.
    ''' </summary>
    Private Sub btnAddRecordMember_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecordMember.Click
        lnkSave_Click(lnkSave, New System.EventArgs, True)
        Dim oMember As New pref_project_team_member
        oMember.pref_project_team_member_id = Guid.NewGuid
        oMember.pref_project_team_id = Guid.Parse(gridTeams.SelectedItem.Cells(0).Text)

        ' The maximum is taken over every member row with ol_client_id 1, across all teams. For
        ' example, a maximum of 7 gives the new row sort_order 8, and an empty result gives 0.
        Dim sResult As String = "SELECT max(sort_order) FROM pref_project_team_member WHERE ol_client_id = 1;"
        sResult = gf_ExecuteQueryScalar(sResult, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If sResult = "" Then
            oMember.sort_order = 0
        Else
            oMember.sort_order = CInt(sResult) + 1
        End If
        ' The client id stored on the row comes from the session, while the sort-order query above
        ' filters on the literal 1.
        oMember.ol_client_id = Session("gs_ol_client")
        oMember.Insert_pref_project_team_member()

        ' The GUID text is matched against each row's first cell while bindMemberGrid fires
        ' gridMembers_ItemDataBound.
        lsAddedRecordMember = oMember.pref_project_team_member_id.ToString

        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
        If gridMembers.Items.Count > 0 Then
            ' If the new row was bound, the field now holds its index, such as "3", and that row
            ' is selected. If the GUID was never matched, IsNumeric fails and row 0 is selected.
            gridMembers.SelectedIndex = (IIf(IsNumeric(lsAddedRecordMember), lsAddedRecordMember, 0))
            gridMembers.SelectedItem.FindControl("txtMember").Focus()
        End If
        ' Clearing the field stops a later bind in the same request from matching or reusing a
        ' stale index.
        lsAddedRecordMember = ""

    End Sub

    ''' <summary>
    ''' Wires client-side behaviour into each member row as the grid binds. It adds "Sort by"
    ''' tooltips to the header, autocomplete and change tracking to data rows, and autocomplete only
    ''' to the footer inputs. It also turns the added-row GUID into an item index.
    ''' </summary>
    Private Sub gridMembers_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMembers.ItemDataBound
        Dim iCounter As Integer
        Dim sHoverString As String

        If e.Item.ItemType = ListItemType.Header Then
            'Create the ToolTip based on the column's HeaderText value
            For iCounter = 0 To gridMembers.Columns.Count - 1
                sHoverString = "Sort by " & gridMembers.Columns(iCounter).HeaderText
                e.Item.Cells(iCounter).ToolTip = sHoverString
            Next
        End If


        ' SelectedItem is its own item type, so the selected row is listed here to get the same
        ' handlers as the plain and alternating rows.
        If (e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item) Or e.Item.ItemType = ListItemType.SelectedItem Then

            ' The script clears any text containing '[' and then calls GetItems with the Session
            ' key 'ProjectTeams_Members'. That key matches the table loaded by fillAjaxSessions.
            ' Turning off browser autocomplete keeps browser suggestions from showing alongside
            ' the script's list.
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Members',false);")
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Members',false);")
            ' The role box uses the 'ProjectTeams_Role' Session table, whose entries have the form
            ' "description |. id".
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false)")
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false)")

            ' fpSetRowChangedState is the client hook attached to every editable control in the
            ' row. lnkSave_Click saves only rows whose hdnRowChanged field reads "RowChanged".
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onblur", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onblur", "fpSetRowChangedState(this)")

            ' The bill rate uses onchange, and the check boxes use onclick, so each control
            ' reports an edit through the event it raises.
            CType(e.Item.FindControl("txtBillRate"), System.Web.UI.WebControls.TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkApprove"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkActive"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

            ' A row's first cell holds its id as text. Once a match replaces the GUID with an
            ' index string, no later row's GUID can equal it.
            If lsAddedRecordMember & "" <> "" Then
                If lsAddedRecordMember = e.Item.Cells(0).Text Then
                    lsAddedRecordMember = e.Item.ItemIndex
                End If
            End If

        End If

        ' The footer inputs get the autocomplete wiring but no fpSetRowChangedState, so the save
        ' loop does not pick them up as changed rows.
        If e.Item.ItemType = ListItemType.Footer Then
            CType(e.Item.FindControl("txtFooterMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Members',false)")
            CType(e.Item.FindControl("txtFooterMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtFooterMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Members',false)")
            CType(e.Item.FindControl("txtFooterRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false)")
            CType(e.Item.FindControl("txtFooterRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtFooterRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false)")

        End If
    End Sub

#End Region

#Region "GridTeam"
    ''' <summary>
    ''' Deletes a team and its members. The members are removed first, through the mode "All" with
    ''' the team id, so no member rows are left pointing at the removed team. The teams are then
    ''' rebound, and fp_Refresh moves the selection to the last row if the old index is now past the
    ''' end.
    ''' </summary>
    Private Sub gridTeams_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridTeams.DeleteCommand
        Dim oMember As New pref_project_team_member
        oMember.Delete_pref_project_team_member(System.Guid.Empty, "All", e.Item.Cells(0).Text)

        Dim oTeam As New pref_project_team
        oTeam.Delete_pref_project_team(Guid.Parse(e.Item.Cells(0).Text))

        Me.bindTeamGrid()
        fp_Refresh()

    End Sub


    ''' <summary>
    ''' Adds a blank team, selects it and focuses its name box. Pending edits are saved first
    ''' because bindTeamGrid reloads every row from the database.
    ''' </summary>
    Private Sub btnAddRecordTeam_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecordTeam.Click
        lnkSave_Click(lnkSave, New System.EventArgs, True)

        Dim oTeam As New pref_project_team
        oTeam.pref_project_team_id = System.Guid.NewGuid
        ' The empty description shows up as a blank name for the user to type into.
        oTeam.description = ""

        Dim sResult As String = ""

        sResult = gf_ExecuteQueryScalar("SELECT max(sort_order) FROM pref_project_team WHERE ol_client_id = 1;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

        ' Team numbering starts at 1 when there are no rows for client 1; new member rows start at
        ' 0. With a current maximum of 4, the new team gets 5.
        If sResult = "" Then
            oTeam.sort_order = 1
        Else
            oTeam.sort_order = CInt(sResult) + 1
        End If

        oTeam.ol_client_id = Session("gs_ol_client")
        oTeam.Insert_pref_project_team()

        lsAddedRecordTeam = oTeam.pref_project_team_id.ToString


        bindTeamGrid()
        If gridTeams.Items.Count > 0 Then
            ' This uses the same index swap as the member grid. A matched row's index text selects
            ' it, and anything else falls back to row 0.
            gridTeams.SelectedIndex = IIf(IsNumeric(lsAddedRecordTeam), lsAddedRecordTeam, 0)
            gridTeams.SelectedItem.FindControl("txtname").Focus()
            ' fp_Refresh binds the member grid for the newly selected team, which has no members
            ' yet.
            fp_Refresh()
        End If
        lsAddedRecordTeam = ""

    End Sub
    ''' <summary>
    ''' Header rows get "Sort by" tooltips. Data rows get change tracking on the name, active and
    ''' add-to-project controls, and the added-team GUID is turned into an item index.
    ''' </summary>
    Private Sub gridTeams_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTeams.ItemDataBound
        Dim iCounter As Integer
        Dim sHoverString As String

        If e.Item.ItemType = ListItemType.Header Then
            'Create the ToolTip based on the column's HeaderText value
            For iCounter = 0 To gridTeams.Columns.Count - 1
                sHoverString = "Sort by " & gridTeams.Columns(iCounter).HeaderText
                e.Item.Cells(iCounter).ToolTip = sHoverString
            Next
        End If


        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            CType(e.Item.FindControl("txtname"), System.Web.UI.WebControls.TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkis_active"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkAdd"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

            ' Once a row matches, the field holds its item index as text, and later rows cannot
            ' match again.
            If lsAddedRecordTeam & "" <> "" Then
                If lsAddedRecordTeam = e.Item.Cells(0).Text Then
                    lsAddedRecordTeam = e.Item.ItemIndex
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Stores the row index, not the team id. The delete and save handlers later restore
    ''' SelectedIndex from this value after rebinding.
    ''' </summary>
    Private Sub gridTeams_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTeams.SelectedIndexChanged
        ViewState("SelectedTeamsId") = gridTeams.SelectedIndex
        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)

    End Sub

    ''' <summary>
    ''' Sorts the team grid, updates the header classes, stores the choice as a per-user setting and
    ''' rebinds. The first block toggles ASC and DESC against the last field. For the clicked
    ''' column, the header class then sets the final direction: NoSort or ASC gives DESC, and DESC
    ''' gives ASC. So a first click on a NoSort column ends as "field DESC".
    ''' </summary>
    Private Sub gridTeams_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTeams.SortCommand
        Dim i As Integer
        Dim sColHeaderSetting As String

        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString + " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString + " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        ' The loop starts at 1, so column 0 never has its header class changed here.
        For i = 1 To (gridTeams.Columns.Count) - 1

            If gridTeams.Columns(i).SortExpression <> "" Then
                If e.SortExpression = gridTeams.Columns(i).SortExpression Then

                    'Highlight column as sorting/desc
                    If gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"

                        ' The stored setting begins as "column index|class", for example
                        ' "2|gridHeaderSortDESC".
                        sColHeaderSetting = i & "|gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"

                        sColHeaderSetting = i & "|gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"

                        sColHeaderSetting = i & "|gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression.ToString() + " ASC"
                    Else
                        gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        Dim sDBSortField As String
        ' The setting key is per user, so each user gets back their own sort.
        sDBSortField = "PrefProjectTeamSortOrder|" & Session("gs_user_Id").ToString
        ' Stored as "index|class|order by", for example "2|gridHeaderSortDESC|description DESC".
        ' fp_getGridTeamSortOrder splits this on '|' when it reads it back.
        gf_WriteSettings("", sDBSortField, sColHeaderSetting & "|" & ViewState("OrderBy"))

        ' bindTeamGrid passes OrderBy through fp_GetGridOrderBy, so only a known field with ASC or
        ' DESC reaches the query.
        Me.bindTeamGrid()
        fp_Refresh()
    End Sub
#End Region
    Private Sub ProjectTeams_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

    End Sub
    ''' <summary>
    ''' Sorts the member grid. It rebinds first so the grid has a DataTable source, toggles sSortDir
    ''' between "Asc" and "Desc", and lets the clicked column's header class replace that with
    ''' "field ASC" or "field DESC". It then saves the setting and re-sorts the already loaded table
    ''' in memory rather than querying again.
    ''' </summary>
    Private Sub gridMembers_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridMembers.SortCommand
        Dim i As Integer
        Dim sColHeaderSetting As String

        ' This bind uses the previous sSortDir. Its only purpose is to leave a DataTable in
        ' DataSource for the DataView below.
        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)

        'Check the previous order by the column name
        'Reverse if sorting with the same column
        If Not ViewState("sSortDir") Is Nothing AndAlso ViewState("sSortDir").ToString = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        ' This is the same header-class cycle as the team grid: NoSort or ASC gives DESC, DESC
        ' gives ASC, and every other sortable column is reset to NoSort.
        For i = 1 To gridMembers.Columns.Count - 1

            If gridMembers.Columns(i).SortExpression <> "" Then
                If e.SortExpression = gridMembers.Columns(i).SortExpression Then

                    'Highlight column as sorting/desc
                    If gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"

                        sColHeaderSetting = i & "|gridHeaderSortDESC"
                        ViewState("sSortDir") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"

                        sColHeaderSetting = i & "|gridHeaderSortDESC"
                        ViewState("sSortDir") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"

                        sColHeaderSetting = i & "|gridHeaderSortASC"
                        ViewState("sSortDir") = e.SortExpression.ToString() + " ASC"
                    Else
                        gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        Dim sDBSortField As String
        sDBSortField = "PrefProjectTeamMemberSortOrder|" & Session("gs_user_Id").ToString
        gf_WriteSettings("", sDBSortField, sColHeaderSetting & "|" & ViewState("sSortDir"))

        ' DataSource is set only by bindMemberGrid within this request. When no team is selected
        ' nothing was bound, so the cast gives Nothing and the method stops.
        Dim gridView As System.Data.DataTable = TryCast(gridMembers.DataSource, System.Data.DataTable)
        If gridView Is Nothing Then Exit Sub
        Dim dataView As New System.Data.DataView(gridView)
        ' The DataView sort takes the same "field DIR" text, for example "clc_user_name ASC", and
        ' DataBind shows the rows in that order.
        dataView.Sort = ViewState("sSortDir").ToString
        gridMembers.DataSource = dataView
        gridMembers.DataBind()
    End Sub
#Region "AddTeamsToProjects"
    ''' <summary>
    ''' Opens the assign-to-projects panel only when a team row is selected. The label is built from
    ''' the selected team's name box, the project and project-type lists are filled, and
    ''' HiddenDialog is set to 1 for client script.
    ''' </summary>
    Private Sub btnAssignProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssignProject.Click
        If Not gridTeams.SelectedItem Is Nothing Then


            pnlAssignProject.Style.Add("display", "block")
            lblTN.Text = "Use team '" & CType(gridTeams.SelectedItem.FindControl("txtname"), TextBox).Text & "' to... "
            fp_fillDropdowns()
            HiddenDialog.Value = 1

        End If
    End Sub

    Private Sub btnAPCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAPCancel.Click

    End Sub

    ''' <summary>
    ''' Copies the selected team's members into project_member rows. It works on either every
    ''' project of the chosen project type or on one chosen project, and skips users who are already
    ''' members there. Each new row copies the team member's role, bill rate, active flag and
    ''' approve flag.
    ''' </summary>
    Private Sub btnAPOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAPOK.Click

        Dim lsSQL = ""
        ' The role table is loaded once from the same value list that fillAjaxSessions uses for
        ' the role autocomplete. It is searched by vl_values_id for each new row.
        lsSQL = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= 4 ;"
        Dim tbRoly As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        ' hdnprojectLst holds one id: a project type id in the first branch, or a project id in
        ' the other. An empty value skips all the work.
        If hdnprojectLst.Value.Trim <> "" Then ' NoT nothing selected in listbox
            ' Only the exact text "Project Type" takes this branch. Any other hdnType value is
            ' treated as a single project.
            If hdnType.Value = "Project Type" Then ' user selected project type
                'get all team members from selected team in where clause
                'get all projects, project type in where clause
                'get all project members from all selected project / project type in where clause
                'select all member from all teams where all mambers is going to be added
                'excluding team members who are already in the project(s)/project type(s) as project member 
                'insert record of these members into project_member table
                'record of each project member row will be inserted once per project
                lsSQL = "SELECT pref_project_team_member.user_id,  pref_project_team_member.billing_rate, pref_project_team_member.flag_approve_slips, pref_project_team_member.role_id, "
                lsSQL += "pref_project_team_member.flag_active FROM pref_project_team_member WHERE pref_project_team_member.pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "'"
                Dim lsTeamMemberId As String = ""
                Dim lsTMemberToAdd As String = ""
                Dim tbTeamMembers As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
                If (Not tbTeamMembers Is Nothing) AndAlso tbTeamMembers.Rows.Count > 0 Then
                    For i As Int16 = 0 To tbTeamMembers.Rows.Count - 1
                        ' Builds a quoted, comma-separated id list. For two members this gives
                        ' 'id1','id2' once the trailing comma is trimmed.
                        lsTeamMemberId += "'" & tbTeamMembers.Rows(i)(0).ToString & "',"
                    Next
                    If lsTeamMemberId.EndsWith(",") Then lsTeamMemberId = lsTeamMemberId.TrimEnd(",")
                End If
                ' all projects type in where clause
                lsSQL = "SELECT project.project_id, project_name FROM project WHERE project.project_type_id = '" & hdnprojectLst.Value.Replace("'", "''") & "'"
                ' all projects in where clause
                Dim tbProjects As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
                If (Not tbProjects Is Nothing) AndAlso tbProjects.Rows.Count > 0 Then
                    For index As Int16 = 0 To tbProjects.Rows.Count - 1

                        'Loop through the projects
                        lsTMemberToAdd = ""

                        'build sql to get new users needed to be inserted into project_memeber table
                        'build in where clause
                        lsSQL = "SELECT u.user_id FROM [user_table] u WHERE u.user_id IN (" & lsTeamMemberId & ") AND NOT EXISTS (Select Project_member.user_id FROM project_member WHERE"

                        'add the project's comparison to the where clause
                        lsSQL += " project_member.user_id IN (" & lsTeamMemberId & ") AND project_member.project_id = '" & tbProjects.Rows(index)("project_id").ToString & "'" _
                                & " " _
                                & " AND project_member.user_id = u.user_id )"

                        Dim tbTMemberProjectMember As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)

                        If (Not tbTMemberProjectMember Is Nothing) AndAlso tbTMemberProjectMember.Rows.Count > 0 Then
                            For i As Int16 = 0 To tbTMemberProjectMember.Rows.Count - 1
                                lsTMemberToAdd += "'" & tbTMemberProjectMember.Rows(i)(0).ToString & "',"
                            Next
                            If lsTMemberToAdd.EndsWith(",") Then lsTMemberToAdd = lsTMemberToAdd.TrimEnd(",")

                        End If

                        If Not lsTMemberToAdd = "" Then
                            ' user_id is converted to a string so it can be compared with the
                            ' quoted id list. The result is the team-member rows to copy rates and
                            ' flags from.
                            Dim dr As DataRow() = tbTeamMembers.Select("Convert([user_id], 'System.String') in (" & lsTMemberToAdd & ")")
                            If dr.Length > 0 Then
                                'New team member added. insert into project_member table for this project
                                For index1 As Int16 = 0 To dr.Length - 1
                                    Dim oProjectMember As New Project_member
                                    oProjectMember.user_id = Guid.Parse(dr(index1).Item("user_id").ToString)
                                    oProjectMember.project_member_id = Guid.NewGuid

                                    'retrieve member role name from valueList_Values table based on the selected team member role
                                    Try
                                        oProjectMember.role_id = Guid.Parse(dr(index1).Item("role_id").ToString)
                                        oProjectMember.member_role = CType(tbRoly.Select("vl_values_id = '" & oProjectMember.role_id.ToString & "'"), DataRow())(0).Item("description")
                                    Catch
                                    End Try

                                    oProjectMember.ol_client_id = Session("gs_ol_client")
                                    oProjectMember.sort_order = 0

                                    oProjectMember.bill_rate = CDbl(dr(index1).Item("billing_rate").ToString)
                                    ' An empty flag value becomes 0. Any other value is converted
                                    ' with CDbl.
                                    oProjectMember.flag_active = CDbl(IIf(dr(index1).Item("flag_active").ToString <> "", dr(index1).Item("flag_active").ToString, 0))
                                    oProjectMember.flag_approve_slips = CDbl(IIf(dr(index1).Item("flag_approve_slips").ToString <> "", dr(index1).Item("flag_approve_slips").ToString, 0))
                                    'Assigns project id of the project being inserted to the project_member table
                                    oProjectMember.project_id = Guid.Parse(tbProjects.Rows(index)("project_id").ToString)
                                    oProjectMember.Insert_project_member()
                                Next
                            Else
                                'No team member that needed to be inserted as a project member
                            End If
                        Else
                            'no team member are needed to be inserted into the project_member table
                        End If

                    Next

                End If

            Else
                ' user selected project
                'get all team members from selected team in where clause
                'select all member from all teams where all mambers is going to be added
                'excluding team members who are already in the project as project member
                'insert record of these members into project_member table
                lsSQL = "SELECT pref_project_team_member.user_id,  pref_project_team_member.billing_rate, pref_project_team_member.flag_approve_slips, pref_project_team_member.role_id, "
                lsSQL += "pref_project_team_member.flag_active FROM pref_project_team_member WHERE pref_project_team_member.pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "'"
                Dim lsTeamMemberId As String = ""
                Dim tbTeamMembers As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
                If (Not tbTeamMembers Is Nothing) AndAlso tbTeamMembers.Rows.Count > 0 Then
                    For i As Int16 = 0 To tbTeamMembers.Rows.Count - 1
                        lsTeamMemberId += "'" & tbTeamMembers.Rows(i)(0).ToString & "',"
                    Next
                    If lsTeamMemberId.EndsWith(",") Then lsTeamMemberId = lsTeamMemberId.TrimEnd(",")

                End If
                'strongly build to get new users needed to be inserted into project_memeber table
                lsSQL = "SELECT u.user_id FROM [user_table] u WHERE u.user_id IN (" & lsTeamMemberId & ") AND NOT EXISTS (Select Project_member.user_id FROM project_member WHERE"
                ' This uses the same NOT EXISTS filter, limited to the one project id held in
                ' hdnprojectLst.
                lsSQL += " project_member.user_id IN (" & lsTeamMemberId & ") AND project_member.project_id = '" & hdnprojectLst.Value.ToString.Replace("'", "''") & "'" _
                        & " " _
                        & " AND project_member.user_id = u.user_id )"
                Dim tbTMembersPMember As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
                ' From here on, the variable holds only the ids that need inserting, not the whole
                ' team.
                lsTeamMemberId = ""
                If (Not tbTMembersPMember Is Nothing) AndAlso tbTMembersPMember.Rows.Count > 0 Then
                    For i As Int16 = 0 To tbTMembersPMember.Rows.Count - 1
                        lsTeamMemberId += "'" & tbTMembersPMember.Rows(i)(0).ToString & "',"
                    Next
                    If lsTeamMemberId.EndsWith(",") Then lsTeamMemberId = lsTeamMemberId.TrimEnd(",")
                End If
                If Not lsTeamMemberId = "" Then
                    Dim dr As DataRow() = tbTeamMembers.Select("Convert([user_id], 'System.String') in (" & lsTeamMemberId & ")")
                    If dr.Length > 0 Then
                        'New team member added. insert into project_member table for this project
                        For index As Int16 = 0 To dr.Length - 1
                            Dim oProjectMember As New Project_member
                            oProjectMember.user_id = Guid.Parse(dr(index).Item("user_id").ToString)
                            oProjectMember.project_member_id = Guid.NewGuid

                            'retrieve member role name from valueList_Values table based on the selected team member role
                            Try
                                oProjectMember.role_id = Guid.Parse(dr(index).Item("role_id").ToString)
                                oProjectMember.member_role = CType(tbRoly.Select("vl_values_id = '" & oProjectMember.role_id.ToString & "'"), DataRow())(0).Item("description")
                            Catch
                            End Try
                            oProjectMember.ol_client_id = Session("gs_ol_client")
                            oProjectMember.sort_order = 0
                            ' The bill rate is set only when the team row has one. Otherwise it
                            ' keeps whatever default Project_member gives it.
                            If Not dr(index).Item("billing_rate").ToString = "" Then
                                oProjectMember.bill_rate = dr(index).Item("billing_rate").ToString
                            End If
                            oProjectMember.flag_active = CDbl(IIf(dr(index).Item("flag_active").ToString <> "", dr(index).Item("flag_active").ToString, 0))
                            'flag_approve_slips get changed from true to 1 and templates stops running. changed it to integer how everas in project member.aspx page
                            oProjectMember.flag_approve_slips = CDbl(IIf(dr(index).Item("flag_approve_slips").ToString <> "", dr(index).Item("flag_approve_slips").ToString, 0))
                            'Assigns project id of the project being inserted to the project_member table
                            oProjectMember.project_id = Guid.Parse(hdnprojectLst.Value.ToString)
                            oProjectMember.Insert_project_member()
                        Next
                    Else
                        'No team member that needed to be inserted as a project member
                    End If
                Else
                    'no team member are needed to be inserted into the project_member table
                End If
            End If 'project type/ project project 

            ' Clears the disabled state on pnlAll once the assignment has finished.
            pnlAll.Disabled = False
        End If ' item is not nothing --- code will execute only if user actually select a row on gridTeam
    End Sub

#End Region
    ''' <summary>
    ''' A single UPDATE copies each user's user_hr bill_rate onto every team-member row for that
    ''' user, across all teams. Rows for users with no user_hr record keep their current rate. The
    ''' member grid is then rebound.
    ''' </summary>
    Private Sub btnUpdateRates_Click(sender As Object, e As EventArgs) Handles btnUpdateRates.Click

        Dim sSQL As String = "Update pref_project_team_member set billing_rate = hr.bill_rate " &
                            "from user_hr hr , pref_project_team_member " &
                            "where pref_project_team_member.user_id = hr.user_id;"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

        ' SelectedItem can be used only when an index is set. With -1, bindMemberGrid returns
        ' without binding, because it checks the same index itself.
        If gridTeams.SelectedIndex <> -1 Then
            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
        Else
            bindMemberGrid("")
        End If

    End Sub

    ''' <summary>
    ''' Keeps a team selected whenever any teams exist, then binds that team's members. A missing or
    ''' out-of-range index moves to the last row; for example, with 5 teams and index 4 deleted,
    ''' index 4 is past 3 and row 3 is chosen. With no teams, nothing is rebound.
    ''' </summary>
    Private Sub fp_Refresh()
        If gridTeams.Items.Count > 0 Then

            If gridTeams.SelectedIndex = -1 OrElse gridTeams.SelectedIndex > gridTeams.Items.Count - 1 Then
                If gridTeams.Items.Count > 0 Then

                    gridTeams.SelectedIndex = gridTeams.Items.Count - 1

                End If

            End If

            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)

        End If

    End Sub

    '/*************************************************************************
    '//Procedure:       bindTeamGrid()
    '//Description:     Fetch and place record into grid
    '//Parameter:
    '//Returns:         Null
    '*************************************************************************/
    Protected Sub bindTeamGrid()
        ' The ORDER BY text always comes from fp_GetGridOrderBy, which returns either a checked
        ' sort or "sort_order DESC".
        Dim lsSQL As String
        lsSQL = "SELECT [pref_project_team_id], [description], [is_active], [add_to_project] FROM pref_project_team ORDER BY " & fp_GetGridOrderBy(gridTeams, ViewState("OrderBy")) & ";"

        ' DataBind raises gridTeams_ItemDataBound for each row, and that is where the client
        ' handlers and the added-row index are set.
        gridTeams.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        gridTeams.DataBind()

    End Sub

    '/*************************************************************************
    '//Procedure:       bindMemberGrid()
    '//Description:     Fetch and place record into grid
    '//Parameter:
    '//Returns:         Null
    '*************************************************************************/
    Protected Overloads Sub bindMemberGrid(Optional ByVal pGroupID As String = "")
        ' Binds the selected team's members only when the team grid has a selection; pGroupID is
        ' ignored otherwise. The LEFT JOINs keep member rows that have no user or role yet, such
        ' as a freshly added blank row, with NULL name and description.
        Dim lsSQL As String
        If gridTeams.SelectedIndex <> -1 Then
            lsSQL = " SELECT a.*, b.clc_user_name, c.[description]"
            lsSQL = lsSQL & " FROM ((pref_project_team_member a LEFT JOIN user_table b"
            lsSQL = lsSQL & " ON  b.user_id = a.user_id) LEFT JOIN value_lists_values c ON c.vl_values_id = a.role_id) "
            ' The member order is checked against gridMembers' own columns. A bare "Asc" or "Desc"
            ' left by the sort toggle falls back to "sort_order DESC".
            lsSQL = lsSQL + " WHERE a.pref_project_team_id = '" & pGroupID & "' ORDER BY " & fp_GetGridOrderBy(gridMembers, ViewState("sSortDir")) & ""

            lsSQL = lsSQL + " ;"

            gridMembers.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
            gridMembers.DataBind()

            ' txtTeam shows whatever the selected row's name box holds at this moment.
            txtTeam.Text = CType(gridTeams.SelectedItem.FindControl("txtname"), System.Web.UI.WebControls.TextBox).Text
        End If
    End Sub

    ''' <summary>
    ''' Accepts only "field DIR" text where DIR is ASC or DESC in any case, and field is sort_order
    ''' or the SortExpression of a column in the given grid. Any other text returns the default. For
    ''' example, "description asc" passes if a column sorts by description, while "Asc" or
    ''' "description UP" give "sort_order DESC".
    ''' </summary>
    Private Function fp_GetGridOrderBy(ByVal grid As DataGrid, ByVal sOrderBy As Object) As String
        Const sDefaultOrderBy As String = "sort_order DESC"
        Dim sValue As String = If(sOrderBy Is Nothing, "", sOrderBy.ToString.Trim)
        ' Splitting at the last space keeps a field name with spaces intact. Because the value is
        ' trimmed first, a position above 0 means there is text before the direction.
        Dim iPos As Integer = sValue.LastIndexOf(" "c)
        If iPos > 0 Then
            Dim sField As String = sValue.Substring(0, iPos).Trim
            Dim sDir As String = sValue.Substring(iPos + 1)
            If sDir.Equals("ASC", StringComparison.OrdinalIgnoreCase) OrElse sDir.Equals("DESC", StringComparison.OrdinalIgnoreCase) Then
                ' sort_order is accepted even when no column uses it as a SortExpression, which
                ' lets the default order pass through.
                If sField.Equals("sort_order", StringComparison.OrdinalIgnoreCase) Then Return sValue
                For Each col As DataGridColumn In grid.Columns
                    If col.SortExpression <> "" AndAlso sField.Equals(col.SortExpression, StringComparison.OrdinalIgnoreCase) Then Return sValue
                Next
            End If
        End If
        Return sDefaultOrderBy
    End Function
#Region "FillAjaxSession"
    ''' <summary>
    ''' Returns the Boolean value of objParam, not whether it is null. DBNull and values CBool
    ''' cannot convert give False. For example, 1 gives True, 0 gives False, and "abc" gives False
    ''' through the Catch.
    ''' </summary>
    Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
            Else
                ff_IsNull = CBool(objParam)
            End If
        Catch ex As Exception
            ff_IsNull = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the two lookup tables that client GetItems calls read by Session key. Each entry has
    ''' the form "name |. guid", with the id after the separator. Both loads happen only on the
    ''' first GET, so later changes to users or roles appear only after a fresh page load.
    ''' </summary>
    Protected Sub fillAjaxSessions()

        Session("ProjectTeams_Role") = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=4 ORDER BY description;")
        ' The inner join leaves out users with no user_hr row, and deleted users are filtered out.
        ' fp_setBillrate reads bill_rate and status from this table by column position.
        Session("ProjectTeams_Members") = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), " Select  ut.clc_user_name + ' |. ' + CAST(ut.user_id AS VARCHAR(100)) AS ID, uh.bill_rate,ut.user_id,status FROM user_table ut inner join user_hr uh on ut.user_id=uh.user_id WHERE ISNULL(ut.is_deleted,0) <> 1 ORDER BY ut.clc_user_name;")

    End Sub

#End Region
#Region "Fill projects projecttype into combo box"
    ''' <summary>
    ''' Fills the project list, sorted by name, and the project-type list for the assign dialog.
    ''' Each list's value field is the id that btnAPOK_Click later receives through hdnprojectLst.
    ''' </summary>
    Private Sub fp_fillDropdowns()
        Dim lsSQL As String

        lsSQL = "SELECT project_id, project_name FROM project ORDER BY project_name;"
        Dim tbProject As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        ddListProject.DataSource = tbProject
        ddListProject.DataTextField = "project_name"
        ddListProject.DataValueField = "project_id"
        ddListProject.DataBind()

        ' The type ids listed here are the values the project-type branch compares with
        ' project.project_type_id.
        lsSQL = "SELECT vl_values_id, description FROM value_lists_values WHERE vl_id = 3;"
        Dim tbPT As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        ddListProjectTypes.DataSource = tbPT
        ddListProjectTypes.DataTextField = "description"
        ddListProjectTypes.DataValueField = "vl_values_id"
        ddListProjectTypes.DataBind()

    End Sub
#End Region

    ''' <summary>
    ''' Restores the user's saved team sort from a setting written by gridTeams_SortCommand. Part 2
    ''' becomes OrderBy, and part 0 is the column index whose header gets the class in part 1. A
    ''' malformed setting or a bad index throws, and the empty Catch leaves whatever was set before
    ''' the error.
    ''' </summary>
    Private Sub fp_getGridTeamSortOrder()
        Dim sSortInfo As String
        Dim sDBSortField As String

        Try
            'Pull sort field from db, column order and sort order were stored together in db. Format: '1|gridHeaderSortASC|emp_id ASC'
            sDBSortField = gf_GetSettings("", "PrefProjectTeamSortOrder|" + Session("gs_user_Id"), "", "String")
            If sDBSortField = "" Then
                ViewState("OrderBy") = "sort_order DESC"
            Else
                'Set last sort order specified by user
                ViewState("OrderBy") = sDBSortField.Split("|")(2)
                'Gets user selected sort column
                sSortInfo = sDBSortField.Split("|")(0)
                ' The string index is converted to an integer column position, so "2" picks the
                ' third column.
                gridTeams.Columns(sSortInfo).HeaderStyle.CssClass = sDBSortField.Split("|")(1)
            End If
        Catch eErr As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors fp_getGridTeamSortOrder for the member grid, writing part 2 into sSortDir.
    ''' bindMemberGrid later checks that value through fp_GetGridOrderBy.
    ''' </summary>
    Private Sub fp_getGridMemberSortOrder()
        Dim sSortInfo As String
        Dim sDBSortField As String

        Try
            'Pull sort field from db, column order and sort order were stored together in db. Format: '1|gridHeaderSortASC|emp_id ASC'
            sDBSortField = gf_GetSettings("", "PrefProjectTeamMemberSortOrder|" + Session("gs_user_Id"), "", "String")
            If sDBSortField = "" Then
                ViewState("sSortDir") = "sort_order DESC"
            Else
                'Set last sort order specified by user
                ViewState("sSortDir") = sDBSortField.Split("|")(2)
                'Gets user selected sort column
                sSortInfo = sDBSortField.Split("|")(0)
                gridMembers.Columns(sSortInfo).HeaderStyle.CssClass = sDBSortField.Split("|")(1)
            End If

        Catch eErr As Exception

        End Try
    End Sub
#Region "SaveCode"
    ''' <summary>
    ''' Saves only the rows marked "RowChanged", first teams and then members. A member is skipped
    ''' when the same user already sits in the selected team on another row. When pFromCode is True,
    ''' as the add handlers pass, it skips the rebind and the success message, so the caller can
    ''' rebind itself.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional ByVal pFromCode As Boolean = False) Handles lnkSave.Click
        Dim lsSQL As String
        Dim lsAmount As String

        ' One object is reused for all team rows. Each update sets the description and both flags
        ' again, so those values never carry over from an earlier row.
        Dim oTeam As New pref_project_team
        For i As Integer = 0 To gridTeams.Items.Count - 1
            If CType(gridTeams.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                ' The marker is cleared before saving, so a second save in the same request does
                ' not repeat this row.
                CType(gridTeams.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""

                oTeam.description = CType(gridTeams.Items(i).FindControl("txtname"), TextBox).Text
                ' In VB, CType(True, Integer) gives -1, and Math.Abs turns that into 1. So a
                ' checked box stores 1 and an unchecked box stores 0.
                oTeam.is_active = Math.Abs(CType(CType(gridTeams.Items(i).FindControl("chkis_active"), CheckBox).Checked, Integer))
                oTeam.add_to_project = Math.Abs(CType(CType(gridTeams.Items(i).FindControl("chkAdd"), CheckBox).Checked, Integer))

                oTeam.Update_pref_project_team(Guid.Parse(gridTeams.Items(i).Cells(0).Text))
            End If
        Next

        ' The duplicate alert is shown at most once per save, however many rows clash.
        Dim bMsgSkipUserExist = False
        For i As Integer = 0 To gridMembers.Items.Count - 1
            ' A new object for each row keeps an earlier row's user, role or rate from leaking
            ' into a row whose hidden fields are empty.
            Dim oMember As New pref_project_team_member
            If CType(gridMembers.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged" Then
                CType(gridMembers.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""

                lsSQL = "SELECT COUNT(*) FROM pref_project_team_member WHERE user_id ='" & CType(gridMembers.Items(i).FindControl("HiddenMember"), HiddenField).Value.Replace("'", "''") & "'"
                ' Excluding the row's own id means the row itself is not counted. Only another row
                ' in the same team with the same user counts as a duplicate.
                lsSQL = lsSQL & " AND pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "' AND pref_project_team_member_id <> '" & gridMembers.Items(i).Cells(0).Text & "';"
                lsSQL = gf_ExecuteQueryScalar(lsSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                ' A duplicate row is not written. Its marker is already cleared, so it is not
                ' retried on the next save unless it is edited again.
                If lsSQL <> "" And lsSQL <> "0" Then
                    If Not bMsgSkipUserExist Then
                        Alert.Show("User is already added")
                        bMsgSkipUserExist = True
                    End If
                Else

                    ' HiddenMember holds the picked user's GUID. When it is empty, user_id is left
                    ' unset on the object.
                    If CType(gridMembers.Items(i).FindControl("HiddenMember"), HiddenField).Value & "" <> "" Then
                        oMember.user_id = Guid.Parse(CType(gridMembers.Items(i).FindControl("HiddenMember"), HiddenField).Value)
                    End If

                    If CType(gridMembers.Items(i).FindControl("HiddenRole"), HiddenField).Value & "" <> "" Then
                        oMember.role_id = Guid.Parse(CType(gridMembers.Items(i).FindControl("HiddenRole"), HiddenField).Value)
                    End If

                    lsAmount = CType(gridMembers.Items(i).FindControl("txtBillRate"), TextBox).Text

                    ' This converts the user's currency-formatted text into a plain decimal
                    ' string. Text that is still not numeric leaves billing_rate unset.
                    lsAmount = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(lsAmount)

                    If IsNumeric(lsAmount) Then
                        oMember.billing_rate = lsAmount
                    End If

                    oMember.flag_approve_slips = Math.Abs(CType(CType(gridMembers.Items(i).FindControl("chkApprove"), CheckBox).Checked, Integer))
                    oMember.flag_active = Math.Abs(CType(CType(gridMembers.Items(i).FindControl("chkActive"), CheckBox).Checked, Integer))

                    oMember.Update_pref_project_team_member(Guid.Parse(gridMembers.Items(i).Cells(0).Text))
                End If
            End If
        Next

        If Not pFromCode Then

            bindTeamGrid()
            fp_Refresh()

            ' fp_Refresh may have picked a different row, so the index stored when the team was
            ' last selected is put back afterwards.
            If ViewState("SelectedTeamsId") & "" <> "" Then
                If ViewState("SelectedTeamsId") <> "-1" Then
                    gridTeams.SelectedIndex = ViewState("SelectedTeamsId")
                End If
            End If

            ' GetType(ContactEdit) and "Alert Message" only key the startup-script registration.
            ' The script shows the success message.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If

    End Sub
#End Region
    ''' <summary>
    ''' Runs the same rate copy as btnUpdateRates_Click: every member row gets its user's user_hr
    ''' bill rate, and then the selected team's members are rebound.
    ''' </summary>
    Protected Sub lnkbtnUpdateRates_Click(sender As Object, e As EventArgs) Handles lnkbtnUpdateRates.Click

        Dim sSQL As String = "Update pref_project_team_member set billing_rate = hr.bill_rate " &
                            "from user_hr hr , pref_project_team_member " &
                              "where pref_project_team_member.user_id = hr.user_id;"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

        If gridTeams.SelectedIndex <> -1 Then
            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
        Else
            bindMemberGrid("")
        End If
    End Sub

    ''' <summary>
    ''' Adds a blank member to the selected team, in the same way as btnAddRecordMember_Click.
    ''' Unlike that handler, it does not save pending edits before the rebind. It does nothing when
    ''' no team is selected.
    ''' </summary>
    Protected Sub lnkbtnAdd_Click(sender As Object, e As EventArgs) Handles lnkbtnAdd.Click
        If gridTeams.SelectedIndex <> -1 Then
            'Link button to add 'team' meber to the selected team
            Dim oMember As New pref_project_team_member
            oMember.pref_project_team_member_id = Guid.NewGuid
            oMember.pref_project_team_id = Guid.Parse(gridTeams.SelectedItem.Cells(0).Text)

            ' The maximum is again taken across all teams for client 1. For example, a maximum of
            ' 12 gives the new row 13.
            Dim sResult As String = "SELECT max(sort_order) FROM pref_project_team_member WHERE ol_client_id = 1;"
            sResult = gf_ExecuteQueryScalar(sResult, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If sResult = "" Then
                oMember.sort_order = 0
            Else
                oMember.sort_order = CInt(sResult) + 1
            End If
            oMember.ol_client_id = Session("gs_ol_client")
            oMember.Insert_pref_project_team_member()

            lsAddedRecordMember = oMember.pref_project_team_member_id.ToString

            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
            If gridMembers.Items.Count > 0 Then
                gridMembers.SelectedIndex = (IIf(IsNumeric(lsAddedRecordMember), lsAddedRecordMember, 0))
                gridMembers.SelectedItem.FindControl("txtMember").Focus()
            End If
            lsAddedRecordMember = ""
        End If
    End Sub

    ''' <summary>
    ''' Adds every active, non-deleted user with an HR record who is not yet in the selected team. A
    ''' missing bill rate becomes 0. Any error, including having no team selected, is swallowed and
    ''' nothing is refreshed.
    ''' </summary>
    Protected Sub lnkbtnAddALLActive_Click(sender As Object, e As EventArgs) Handles lnkbtnAddALLActive.Click
        Try
            Dim serSQL As String
            ' One object is reused. Each insert gets a fresh GUID and resets the user, rate and
            ' flags, so only these fields change between rows.
            Dim oMember As New pref_project_team_member

            serSQL = "SELECT ut.user_id, ut.clc_user_name,isnull(uh.bill_rate,0)" &
                     "as bill_rate FROM user_table ut inner join user_hr uh on ut.user_id = uh.user_id" &
                     " WHERE ut.status='Active' AND ISNULL(ut.is_deleted,0) <> 1 ORDER BY ut.clc_user_name;"
            Dim tbProject As DataTable = New DataTable
            tbProject = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), serSQL)

            If Not tbProject Is Nothing AndAlso tbProject.Rows.Count > 0 Then
                For i As Integer = 0 To tbProject.Rows.Count - 1
                    oMember.pref_project_team_member_id = Guid.NewGuid
                    oMember.pref_project_team_id = Guid.Parse(gridTeams.SelectedItem.Cells(0).Text)

                    Dim sResult As String = "SELECT max(sort_order) FROM pref_project_team_member WHERE ol_client_id = 1;"
                    ' The maximum is queried again on each pass, so consecutive inserts number
                    ' upward. For example, with a maximum of 10, the first added user gets 11 and
                    ' the next gets 12.
                    sResult = gf_ExecuteQueryScalar(sResult, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

                    If sResult = "" Then
                        oMember.sort_order = 0
                    Else
                        oMember.sort_order = CInt(sResult) + 1
                    End If

                    serSQL = "SELECT COUNT(*) FROM pref_project_team_member WHERE user_id ='" & tbProject.Rows(i)("user_id").ToString & "'"
                    serSQL = serSQL & " AND pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "';"
                    serSQL = gf_ExecuteQueryScalar(serSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

                    ' An empty count or "0" means the user is not yet in this team. Users already
                    ' present are skipped without a message.
                    If serSQL = "" Or serSQL = "0" Then
                        oMember.user_id = Guid.Parse(tbProject.Rows(i)("user_id").ToString)
                        oMember.billing_rate = tbProject.Rows(i)("bill_rate")
                        oMember.flag_approve_slips = 0
                        oMember.flag_active = 1
                        ' The client id is set to the literal 1 here, not read from the session as
                        ' in the other add handlers.
                        oMember.ol_client_id = 1
                        oMember.Insert_pref_project_team_member()
                    End If

                Next
                ' The refresh runs only when the user query returned rows.
                fp_Refresh()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes members through the delete mode "InActive" with the selected team's id. Which rows
    ''' go is decided inside that delete method. With no team selected, SelectedItem fails and the
    ''' empty Catch leaves the page unchanged.
    ''' </summary>
    Protected Sub lnkbtnRemoveInactive_Click(sender As Object, e As EventArgs) Handles lnkbtnRemoveInactive.Click
        Try
            Dim oMember As New pref_project_team_member
            oMember.Delete_pref_project_team_member(Guid.Empty, "InActive", gridTeams.SelectedItem.Cells(0).Text)
            fp_Refresh()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Works like lnkbtnRemoveInactive_Click but passes the mode "Terminated". Errors, including
    ''' having no team selected, are swallowed.
    ''' </summary>
    Protected Sub lnkbtnRemoveTerminated_Click(sender As Object, e As EventArgs) Handles lnkbtnRemoveTerminated.Click
        Try
            Dim oMember As New pref_project_team_member
            oMember.Delete_pref_project_team_member(Guid.Empty, "Terminated", gridTeams.SelectedItem.Cells(0).Text)
            fp_Refresh()
        Catch ex As Exception

        End Try
    End Sub
End Class

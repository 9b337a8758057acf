Imports System
Imports System.Collections.ObjectModel
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.TimeZone
Imports System.TimeZoneInfo
Imports Security


''' <summary>
''' Code-behind for the user list page that also holds each user's personal options. It rebuilds the
''' user grid from filter values kept in Session, loads the selected user's options into the edit
''' controls, and writes them back on save.
''' </summary>
Public Class UsersOtherOptions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On the first request this restores the filters, fills the drop-downs, binds the grid, then
    ''' selects a user and loads that user. On postbacks it picks an action by the event source name
    ''' sent in the form.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) _
        Handles Me.Load

        ' A stored session ID that differs from the current one means the session has expired. The
        ' message is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then     'Check if there is ActiveSesion... 
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        hdnAOMode.Value = CStr(Session("Mode"))
        ' These hidden fields pass the product flavor and mode to client script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        If Not IsPostBack Then
            ' The strong-password flag is kept in ViewState, so later postbacks still have it
            ' without reading the setting again.
            ViewState("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))

            ' Appending "" turns a missing Session entry (Nothing) into "". A filter the user
            ' never set therefore keeps the control's markup default, and each saved filter is
            ' copied back only when it exists.
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then
                txtStart.Text = CStr(Session("gridUser_Filter_txtStartText"))
            End If
            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then
                ddOrAnd.SelectedValue = CStr(Session("gridUser_Filter_ddOrAnd"))
            End If
            If Session("gridUser_Filter_txtContains") & "" <> "" Then
                txtContains.Text = CStr(Session("gridUser_Filter_txtContains"))
            End If
            If Session("gridUser_Filter_chkActive") & "" <> "" Then
                chkActive.Checked = CBool(Session("gridUser_Filter_chkActive"))
            End If
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = CBool(Session("gridUser_Filter_chkOnLeave"))
            End If
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = CBool(Session("gridUser_Filter_chkOnLeave"))
            End If

            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then
                chkTerminated.Checked = CBool(Session("gridUser_Filter_chkTerminated"))
            End If
            If Session("gridUser_Filter_ddFGroup") & "" <> "" Then
                ' The empty Guid is the value of the blank first item in ddFGroup, and it stands
                ' for no group filter. It is not copied into the control.
                If Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then
                    ddFGroup.SelectedValue = CStr(Session("gridUser_Filter_ddFGroup"))
                End If
            End If
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = CBool(Session("gridUser_Filter_chkFilter"))
            End If
            ' The group table is loaded into ViewState here because gridUser_ItemDataBound binds
            ' each row's ddGroup to it.
            fp_fillGroupDropDown()

            ' Default sort is by user name, ascending. bindGridUser reads this ViewState value
            ' every time it binds.
            ViewState("OrderBy") = "clc_user_name ASC"
            bindGridUser()
            ' fp_Refresh rebinds the grid and, when there are rows, loads the detail controls from
            ' the selected row.
            fp_Refresh()
            ' This sets hdnSecChk for the client side, based on whether any group is flagged as
            ' default.
            fp_CheckForDefaultGroup()

            ' Users without preference access get a read-only view: the contact and new buttons
            ' are hidden, and so is the filter panel.
            If Session("AccessPreferences") = False Then
                'Hide the controls when no access
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divOtherOptionsFilterUsers.Visible = False
            End If
        Else
            ' The form's event source field names the client-raised action. "ApplyFilter" reuses
            ' the filter checkbox handler. "SELECTROW" selects a row from hdnSelRowId.
            ' "MakeOnlineUser" runs the online-user creation.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If
            If Request.Form(postEventSourceID) = "SELECTROW" Then
                fp_gridRowSelect("Row")
            End If
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then
                fp_MakeOnlineUser()
            End If
        End If

        ' In HOST mode the owner flag is passed to the client and the online-user controls are
        ' shown. fp_fillOnlineControls is also called only in this mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", CStr(HttpContext.Current.Session("IsOwner")))
            btnAddOnlineUser.Visible = True : divEmail.Visible = True
        End If

        If Not IsPostBack Then
            ' The page view is recorded on the first request only, not on postbacks.
            AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Other:UsersOtherOptions", "")
        End If

        'Time zone settings
        If Not IsPostBack Then
            'On page load, if a TimeZone is already set for the user then show it, else show the server standard time zone
            Dim objDataTable = New DataTable
            ' The list uses a two-column table, so each item shows the zone's ToString text and
            ' keeps its Id as the value.
            objDataTable.Columns.Add("text")
            objDataTable.Columns.Add("value")
            Dim objTimeZones As ReadOnlyCollection(Of System.TimeZoneInfo)
            objTimeZones = GetSystemTimeZones
            For Each objTimeZone In objTimeZones
                objDataTable.Rows.Add(Convert.ToString(objTimeZone), Convert.ToString(objTimeZone.Id))
            Next
            ' The server's local zone is added when it is not in the system list, so selecting
            ' TimeZoneInfo.Local.Id below finds a matching item.
            If Not objTimeZones.Contains(TimeZoneInfo.Local) Then objDataTable.Rows.Add(Convert.ToString(TimeZoneInfo.Local), TimeZoneInfo.Local.Id)
            ddlTimeZones.DataSource = objDataTable
            ddlTimeZones.DataTextField = "text"
            ddlTimeZones.DataValueField = "value"
            ddlTimeZones.DataBind()
            ' The key is "TimeZone_" followed by the logged-in user's gs_user_id. For example,
            ' user id abc gives "TimeZone_abc". An empty result means no zone has been saved, and
            ' the local zone is shown instead.
            Dim sSetDefaultTimeZone As String = gf_GetSettings("", "TimeZone_" & HttpContext.Current.Session("gs_user_id"), "", "String")
            If Not String.IsNullOrEmpty(sSetDefaultTimeZone) Then
                ddlTimeZones.SelectedValue = gf_GetSettings("", "TimeZone_" & HttpContext.Current.Session("gs_user_id"), "", "String")
            Else
                ddlTimeZones.SelectedValue = TimeZoneInfo.Local.Id
            End If
        End If

    End Sub

    ''' <summary>
    ''' The group table is stored in ViewState so row binding can reuse it on later postbacks
    ''' without another query.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim cmd As String = "SELECT [security_group_id], [name] FROM security_group;"
        ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), cmd)

        Dim Group As DataTable = ViewState("GroupDataTable")
        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()
        ' The blank item is inserted after DataBind, because binding would otherwise replace the
        ' item list.
        ddFGroup.Items.Insert(0, New ListItem("", Guid.Empty.ToString))

        Group = Nothing
        Dim NewRow As DataRow = Nothing
        ' The map website choices are the value list entries with the fixed list id given in this
        ' query.
        cmd = "Select [vl_values_id], [name] FROM [value_lists_values] WHERE vl_id= 22;"
        Group = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), cmd)
        ' A blank row with an empty Guid is added at position 0 of the table before binding. The
        ' first option is therefore blank, and its value still parses with Guid.Parse when saving.
        NewRow = Group.NewRow()
        NewRow(0) = Guid.Empty
        NewRow(1) = ""
        Group.Rows.InsertAt(NewRow, 0)
        ddMapWebsite.DataTextField = "name"
        ddMapWebsite.DataValueField = "vl_values_id"
        ddMapWebsite.DataSource = Group
        ddMapWebsite.DataBind()

    End Sub

    ''' <summary>
    ''' fp_CheckForDefaultGroup
    ''' </summary>
    ''' <remarks>
    ''' Check that a default group is available.
    ''' There should always be a default group available
    ''' </remarks>
    Public Sub fp_CheckForDefaultGroup()
        Dim sSQL As String
        Dim sRetVal As String
        sSQL = "SELECT COUNT(*) " & _
                "FROM [security_group] " & _
                "WHERE [is_default] <> 0;"
        sRetVal = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        ' An empty scalar is treated the same as a count of zero. hdnSecChk gets "True" only when
        ' no group has is_default set.
        If sRetVal = "" Or sRetVal = "0" Then
            'default group must be set
            hdnSecChk.Value = CStr(True)
        Else
            hdnSecChk.Value = False
        End If
    End Sub


    ''' <summary>
    ''' Returns False for DBNull, and False when converting objParam to Boolean throws. Otherwise it
    ''' returns the converted value; for example, 1 gives True and 0 gives False.
    ''' </summary>
    Public Function ff_IsNull(objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
            Else
                ff_IsNull = objParam
            End If
        Catch ex As Exception
            ff_IsNull = False
        End Try
    End Function

    ''' <summary>
    ''' The filter controls and the ViewState sort order are passed to the shared binder, so each
    ''' refresh applies the current filters.
    ''' </summary>
    Protected Sub bindGridUser()
        pref_User_functions.bindGridUser(
                     gridUser,
                     chkFilter,
                     txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString)
    End Sub

    ''' <summary>
    ''' The page is refreshed only when the delete helper returns 1.
    ''' </summary>
    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        '-- Delete the record
        Dim iReturnValue As Integer = pref_User_functions.gridUser_DeleteCommand(e)
        If iReturnValue = 1 Then
            fp_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Cell positions are fixed. Cell 1 holds the group id used to preselect ddGroup in cell 2.
    ''' Cell 3 holds the license checkbox. Cells 4 and 5 select the row when clicked. Cells 7 and 8
    ''' are hidden for users without access.
    ''' </summary>
    Private Sub gridUser_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(3).ToolTip = "License"
        End If
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then

            Dim ddGroup As DropDownList = CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList)

            ddGroup.DataTextField = "name"
            ddGroup.DataValueField = "security_group_id"
            ddGroup.DataSource = ViewState("GroupDataTable")
            ddGroup.DataBind()

            ' SelectedValue is set after DataBind, so the item exists. The text in cell 1 must
            ' match a security_group_id in the group table.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

            If HttpContext.Current.Session("AccessPreferences") = False Then
                'Disable the controls when no access
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False

            End If

            ' Clicking these cells calls the client function fp_SelRow with the zero-based
            ' ItemIndex of the row.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" + e.Item.ItemIndex.ToString + ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" + e.Item.ItemIndex.ToString + ")")
            ' Changing the license or the group calls fpSetRowChangedState. cmdSave_Click saves
            ' grid edits only when hdngridUserUpdated holds True.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")

        End If
    End Sub

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect()
    End Sub


    ''' <summary>
    ''' With "Row", hdnSelRowId is split on "^": field 0 is the user id and field 2 is a one-based
    ''' row number. For example, "abc^x^3" selects index 2. Otherwise the grid's own selection is
    ''' used. Both paths store the id and index in Session, then load the controls from cell 0 of
    ''' the selected row.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        If flag = "Row" Then
            If hdnSelRowId.Value IsNot Nothing Then
                Dim Str As String() = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = CStr(Str(0))
                gridUser.SelectedIndex = Convert.ToInt32(Str(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If

        fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub

    ''' <summary>
    ''' hdnUserDetails carries four "^"-separated fields. The user is inserted only when validation
    ''' returns an empty string; otherwise the error text is shown through Alert.
    ''' </summary>
    Private Sub btnDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDone.Click
        Dim sErr = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If sErr = "" Then
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(sErr)
        End If
    End Sub

    ''' <summary>
    ''' Page_Load also calls this handler directly, with Nothing arguments, for the "ApplyFilter"
    ''' postback.
    ''' </summary>
    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()

    End Sub

    ''' <summary>
    ''' The lines after the rebind read SelectedItem, so they run only when the grid has rows.
    ''' </summary>
    Protected Sub fp_Refresh()
        bindGridUser()

        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)
            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Cell 10 supplies the displayed name. The user_table row is looked up by id, with single
    ''' quotes doubled. Each field is copied only when it is not DBNull, so a null column leaves the
    ''' control's previous value in place.
    ''' </summary>
    Public Sub fp_fillControls(ByVal pUserID As String)
        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text

        Dim sSQL As String
        sSQL = "SELECT calendar_view, [calendar_set_assigned], [skype_default_option], [flag_update_check], [todo_look_ahead], [web_map_url_id] ,[flag_maintain_state] FROM [user_table] WHERE [user_id] = '" & (pUserID & "").Replace("'", "''") & "';"
        Dim dtUserDetails As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

        If Not dtUserDetails Is Nothing AndAlso dtUserDetails.Rows.Count > 0 Then
            If dtUserDetails.Rows(0)("calendar_view") IsNot DBNull.Value Then
                ddCalendarView.SelectedValue = CStr(dtUserDetails.Rows(0)("calendar_view"))
            End If

            If dtUserDetails.Rows(0)("calendar_set_assigned") IsNot DBNull.Value Then
                chkCalenderFilter.Checked = CBool(dtUserDetails.Rows(0)("calendar_set_assigned"))
            End If
            ' DBNull.ToString gives "", so a null map id leaves the current selection unchanged.
            If dtUserDetails.Rows(0)("web_map_url_id").ToString <> "" Then
                ddMapWebsite.SelectedValue = dtUserDetails.Rows(0)("web_map_url_id").ToString
            End If

            If dtUserDetails.Rows(0)("skype_default_option") IsNot DBNull.Value Then
                chkUseSkype.Checked = CBool(dtUserDetails.Rows(0)("skype_default_option"))
            End If

            If dtUserDetails.Rows(0)("flag_update_check") IsNot DBNull.Value Then
                chkTurnOffAutomaticUpdates.Checked = CBool(dtUserDetails.Rows(0)("flag_update_check"))
            End If

            ' Appending "" turns a DBNull look-ahead into empty text instead of raising an error.
            txtTodoLookAhead.Text = dtUserDetails.Rows(0)("todo_look_ahead") & ""

            If dtUserDetails.Rows(0)("flag_maintain_state") IsNot DBNull.Value Then
                chkMaintainState.Checked = CBool(dtUserDetails.Rows(0)("flag_maintain_state"))
            End If

            chkShowColorScheme.Checked = Document.Show_document_colorScheme(CStr(gridUser.SelectedItem.Cells(0).Text))

            ' A DataGrid renders an empty bound cell as "&nbsp;". Cell 12 therefore counts as
            ' linked only when it holds real text.
            If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
                hdnIsLinked.Value = True
            Else
                hdnIsLinked.Value = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The Go to Contact click script is rebuilt on every request from the contact id in cell 9.
    ''' With no matching Contact row, the button only shows an alert. Otherwise it sends the parent
    ''' window to the contact edit page. "return false" stops the postback in both cases.
    ''' </summary>
    Private Sub UsersOtherOptions_PreRender(sender As Object, e As System.EventArgs) _
       Handles Me.PreRender

        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0 Then
            Dim sSQL As String = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & (gridUser.SelectedItem.Cells(9).Text & "").Replace("'", "''") & "';"
            Dim sRetVal As String
            sRetVal = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
            If sRetVal = "" Or sRetVal = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '" & "../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Grid edits are saved first, and only when flagged; the flag is then reset so the same edits
    ''' are not saved twice.
    ''' </summary>
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If gridUser.SelectedItem Is Nothing = False Then
            If CBool(hdngridUserUpdated.Value) Then
                pref_User_functions.gridUserUpdate(gridUser)
                hdngridUserUpdated.Value = False
            End If

            Dim colUser As New users
            colUser.calendar_view = ddCalendarView.SelectedItem.Value
            ' In VB, CType(True, Integer) is -1, so Math.Abs stores 1 for checked and 0 for
            ' unchecked.
            colUser.calendar_set_assigned = Math.Abs(CType(chkCalenderFilter.Checked, Integer))
            ' The blank option's value is the empty Guid string, so Guid.Parse succeeds even when
            ' no map website is chosen.
            colUser.web_map_url_id = Guid.Parse(ddMapWebsite.SelectedItem.Value)
            colUser.skype_default_option = Math.Abs(CType(chkUseSkype.Checked, Integer))
            colUser.flag_update_check = Math.Abs(CType(chkTurnOffAutomaticUpdates.Checked, Integer))
            ' An empty look-ahead is stored as "0".
            colUser.todo_look_ahead = If(String.IsNullOrEmpty(txtTodoLookAhead.Text), "0", txtTodoLookAhead.Text)
            colUser.flag_maintain_state = Math.Abs(CType(chkMaintainState.Checked, Integer))

            ' The color scheme is saved as a setting keyed "DocumentColorScheme|" plus the
            ' selected user's id, not as a column of users.
            gf_WriteSettings("", "DocumentColorScheme|" & CStr(gridUser.SelectedItem.Cells(0).Text), Math.Abs(CType(chkShowColorScheme.Checked, Integer)))
            colUser.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))

            ' The controls are reloaded from the database, so they show what was actually stored.
            Me.fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
            Session("maintain_state") = colUser.flag_maintain_state

            'Time zone settings
            gf_WriteSettings("", "TimeZone_" & Session("gs_user_id"), ddlTimeZones.SelectedValue)
            ' The zone is saved under the logged-in user's key, not the selected row's user. It is
            ' then read back, falling back to the server's standard zone name, and the resolved
            ' TimeZoneInfo and its id are cached in Session.
            Dim objTimeZone As TimeZoneInfo
            Dim CurrentSetTimeZone As String = gf_GetSettings("", "TimeZone_" & HttpContext.Current.Session("gs_user_id"), CurrentTimeZone.StandardName, "String")
            If Not String.IsNullOrEmpty(CurrentSetTimeZone) Then
                objTimeZone = TimeZoneInfo.FindSystemTimeZoneById(CurrentSetTimeZone)
                Session("TimeZone") = objTimeZone
                Session("TimeZoneID") = CurrentSetTimeZone
            End If


        End If


    End Sub

    ''' <summary>
    ''' Runs the same save with Nothing arguments, which cmdSave_Click does not use, then registers
    ''' a startup script that shows the saved message.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs) Handles lnkSave.Click
        Call cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub fp_MakeOnlineUser()
        ' hdnUserDetailsOnline carries four "^"-separated fields. They are combined with the user
        ' id that fp_gridRowSelect stored in Session. The helper's result is shown through Alert,
        ' and the grid is rebound afterwards.
        Alert.Show(CStr(pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), CStr(Session("gridUser_SelectedUserID")))))
        bindGridUser()
    End Sub

    ''' <summary>
    ''' Looks up the user's contact id first, and stops if it is empty. Otherwise it reads the names
    ''' and the description of the communication with the fixed type id on tab 1, filling the fields
    ''' from the first matching row only.
    ''' </summary>
    Private Sub fp_fillOnlineControls(ByVal pUserID As String)

        Dim sSQL As String = "SELECT contact_id FROM user_table WHERE user_id = '" & (pUserID & "").Replace("'", "''") & "';"
        Dim sContactID As String = ""
        sContactID = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))

        If sContactID <> "" Then
            sSQL = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id  INNER JOIN communications COM ON A.address_id = COM.address_id WHERE tab_number = 1 AND C.contact_id='" & sContactID.Replace("'", "''") & "' AND communication_type_id = '00000002-0000-0000-0000-000000000000';"
            Dim dtEmail As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
            If Not dtEmail Is Nothing AndAlso dtEmail.Rows.Count > 0 Then
                txtFirstName.Text = dtEmail.Rows(0)("firstName").ToString
                txtLastName.Text = dtEmail.Rows(0)("lastName").ToString
                txtEmail.Text = dtEmail.Rows(0)("description").ToString
            End If
        End If

    End Sub
End Class

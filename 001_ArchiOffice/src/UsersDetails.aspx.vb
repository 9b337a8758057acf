Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


''' <summary>
''' Code-behind page that lists users in gridUser and, for the selected row, shows the linked
''' contact's address tab, communication rows and project memberships, and saves them back. The
''' selection drives everything else. fp_Refresh rebinds the grid, and the selected row's cells feed
''' fp_fillContactDetails: cell 0 is the user id, 9 the contact id, 10 the display name and 12 the
''' link marker. Page state is kept in two places. ViewState holds the group table, contact id,
''' address id and communication type table. Session holds the filter values, the selected user and
''' the remembered address tab for each contact.
''' </summary>
Public Class UsersDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A new instance is created in fp_GetAddressDetails for each address query.
    ''' </summary>
    Private sqlnative As SQLNative
    ''' <summary>
    ''' Scratch buffer for SQL text. fp_GetTabs, fp_GetCommunicationDetails and fp_BindProjectGrid
    ''' each overwrite it before use, so no value is carried from one of them to another.
    ''' </summary>
    Private fs_SQL As String = ""
    ''' <summary>
    ''' Holds the tab list last loaded by fp_GetTabs.
    ''' </summary>
    Dim fdt As DataTable = Nothing
    ''' <summary>
    ''' Receives the address query result in fp_GetAddressDetails; only table 0, row 0 is read.
    ''' </summary>
    Dim fds As New DataSet
    ''' <summary>
    ''' Passed to pref_User_functions.bindGridUser. It is set to False near the end of Page_Load,
    ''' and postback event handlers run after Load, so any binding they trigger in the same request
    ''' sees False.
    ''' </summary>
    Private bFirstLoad As Boolean = True
    ''' <summary>
    ''' Holds the id of a communication row just inserted by btnAddRecord_Click. During the rebind,
    ''' gridContactCommunication_RowDataBound swaps it for that row's index. btnAddRecord_Click
    ''' clears it afterwards.
    ''' </summary>
    Dim lsAddedRecord As String

#Region "   Page Load"

    ''' <summary>
    ''' Runs on every request in this order: check the session, register hidden fields, handle the
    ''' custom postback sources, and on the first GET restore the filters and bind the grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session counts as expired when the stored "ID" differs from the current session id.
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Product flavor and mode are exposed to client script as hidden fields.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        hdnUserID.Value = Session("gs_user_id")

        ' The client can post "SELECTROW" as the event source after writing the clicked row into
        ' hdnSelRowId. This check sits before the IsPostBack split, so it runs on any request
        ' carrying that source.
        If Request.Form(postEventSourceID) = "SELECTROW" Then
            Call fp_gridRowSelect("Row")
        End If

        If Not IsPostBack Then
            ' The strong-password setting is read once and kept in ViewState for later postbacks;
            ' the "0" default means it is off when no setting exists.
            ViewState("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))

            ' Each filter control is restored from Session only when the stored value is
            ' non-empty. Appending "" turns Nothing into "", so missing keys are skipped rather
            ' than assigned.
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then
                txtStart.Text = Session("gridUser_Filter_txtStartText")
            End If

            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then
                ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")
            End If

            If Session("gridUser_Filter_txtContains") & "" <> "" Then
                txtContains.Text = Session("gridUser_Filter_txtContains")
            End If

            If Session("gridUser_Filter_chkActive") & "" <> "" Then
                chkActive.Checked = Session("gridUser_Filter_chkActive")
            End If

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            End If

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            End If

            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then
                chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")
            End If

            If Session("gridUser_Filter_ddFGroup") & "" <> "" Then
                ' Guid.Empty is the value of the blank item that fp_fillGroupDropDown inserts at
                ' index 0. That item is already the default selection, so it is not set
                ' explicitly.
                If Not Session("gridUser_Filter_ddFGroup") = Guid.Empty.ToString Then
                    ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
                End If
            End If

            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = Session("gridUser_Filter_chkFilter")
            End If

            ' The group table must be in ViewState before fp_Refresh binds the grid, because
            ' gridUser_ItemDataBound fills each row's ddGroup from it. fp_fillDropdowns comes
            ' after the refresh because it reads the selected grid row.
            fp_GetFormat()

            fp_fillGroupDropDown()

            ' Default sort order, passed to bindGridUser on every later binding through ViewState.
            ViewState("OrderBy") = "clc_user_name ASC"
            fp_Refresh()

            fp_CheckForDefaultGroup()
            fillAjaxSessions()
            fp_fillDropdowns()

            ' Without preference access, the filter and project panels and the editing buttons are
            ' hidden; gridUser_ItemDataBound also disables the per-row editors in that case.
            If Session("AccessPreferences") = False Then
                divFilterUsers.Visible = False
                divProjectsUsers.Visible = False
                btnAssignProject.Visible = False
                Label2.Visible = False
                btnGoToContact.Visible = False
                btnNew.Visible = False
                chkPrincipal.Visible = False
            End If
        Else
            ' On postback, client script can trigger a filter refresh or the online-user action by
            ' posting these event source names.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                Call chkFilter_CheckedChanged(Nothing, Nothing)
            End If

            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then
                Call fp_MakeOnlineUser()
            End If
        End If
        ' In HOST mode, on every request, the owner flag is exposed to script and the online-user
        ' button and email area are made visible.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
            btnAddOnlineUser.Visible = True : divEmail.Visible = True
        End If
        ' A partial render replaces the grid markup, so after an async postback the startup script
        ' re-attaches the hover handlers.
        If ScriptManager.GetCurrent(Me).IsInAsyncPostBack = True Then
            ScriptManager.RegisterStartupScript(Me.Page, Me.GetType, "", "javascript: RebindOnHover();", True)
        End If
        ' From here on, any binding done by event handlers in this request passes bFirstLoad =
        ' False.
        bFirstLoad = False

        If IsPostBack = False Then
            ' The page view is recorded only on the initial GET, not on postbacks.
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Details:UsersDetails", "")
        End If
    End Sub

    ''' <summary>
    ''' Copies three locale preferences into hidden fields read by client script. Any exception is
    ''' swallowed and leaves the fields unchanged.
    ''' </summary>
    Private Sub fp_GetFormat()
        Try
            phone_format.Value = pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_format")
            phone_ext.Value = pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_split_extension")
            phone_format_flag.Value = pref_User_functions.gf_GetPreferenceLocaleValue("flag_use_no_phone_format")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads every security group and keeps the DataTable in ViewState, so row binding on later
    ''' postbacks reuses it without another query. It then binds ddFGroup and inserts a blank item
    ''' at index 0 whose value is Guid.Empty.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim qsGroupDT As String = "SELECT [security_group_id], [name] FROM security_group;"
        ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qsGroupDT)
        Dim dt As DataTable = CType(ViewState("GroupDataTable"), DataTable)

        Dim item As ListItem

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()

        item = New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, item)
    End Sub

    Protected Sub fillAjaxSessions()
        ' Each value is the description, the literal " |. " and the numeric id, for example "Lead
        ' |. 12".
        Session("UserDetails_Role") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=4;")
    End Sub

    ''' <summary>
    ''' Sets hdnSecChk to True when no group has is_default set (count "0") or the scalar comes back
    ''' empty; otherwise it sets False.
    ''' </summary>
    Sub fp_CheckForDefaultGroup()
        Dim lsSQL As String = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        lsSQL = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))

        If lsSQL = "" Or lsSQL = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If
    End Sub

    ''' <summary>
    ''' Returns objParam coerced to Boolean unless it is DBNull. Non-zero numbers give True and 0
    ''' gives False. DBNull, or a value that cannot convert such as "abc", gives False instead of
    ''' throwing.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) = False Then
                Return objParam
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "   Filter"


    ''' <summary>
    ''' Hands every filter control, bFirstLoad and the current sort to the shared binder.
    ''' ViewState("OrderBy") is set on the first load and carried in ViewState on postbacks, so
    ''' ToString has a value to read.
    ''' </summary>
    Protected Sub bindGridUser()
        pref_User_functions.bindGridUser(Me.gridUser, Me.chkFilter, Me.txtStart, Me.txtContains, Me.ddOrAnd, Me.chkActive, Me.chkOnLeave, Me.chkTerminated, Me.ddFGroup, Me.bFirstLoad, ViewState("OrderBy").ToString)
    End Sub

#End Region

#Region "   Grid"

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is rebound only when the shared delete routine returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Per-row setup of gridUser. Cell 1 holds the row's group id, cell 2 the ddGroup dropdown and
    ''' cell 3 the license checkbox; cells 4 and 5 are clickable for selection.
    ''' </summary>
    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(3).ToolTip() = "License"
        End If
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' Each row's group dropdown is bound from the ViewState copy of the group table and
            ' preselected with the id in cell 1.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text


            ' Read-only mode: for each data row the group and license editors are disabled and
            ' cells 7 and 8 are hidden.
            If HttpContext.Current.Session("AccessPreferences") = False Then
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If
            ' Clicking cell 4 or 5 calls the client fp_SelRow with the row's zero-based ItemIndex.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:return fp_SelRow(" + e.Item.ItemIndex.ToString + ");")


            e.Item.Cells(5).Attributes.Add("onclick", "javascript:return fp_SelRow(" + e.Item.ItemIndex.ToString + ");")
            ' Clicking the license cell marks the row as changed on the client.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript:fpSetRowChangedState(this);")

            ' FindControl on a cell searches the row's naming container, so this finds the same
            ' ddGroup as the Cells(2) lookups above.
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If
    End Sub

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        ' Server-side selection path. The default flag makes fp_gridRowSelect read the grid's
        ' selected item directly.
        fp_gridRowSelect()
    End Sub

    ''' <summary>
    ''' There are two entry points. Flag "Row" comes from the SELECTROW postback; any other flag
    ''' comes from SelectedIndexChanged. Both store the selected index and user id in Session, then
    ''' load details for the contact id in cell 9.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        If flag = "Row" Then
            If (hdnSelRowId.Value IsNot Nothing) Then
                Dim SelectColDesc() As String
                ' The hidden value is "^"-separated: part 0 is the user id and part 2 a one-based
                ' row number. For example "abc^x^3" gives SelectedIndex 2.
                SelectColDesc = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = SelectColDesc(0) 'Passing User ID in the Form Locator
                gridUser.SelectedIndex = Convert.ToInt32(SelectColDesc(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex 'Save Row index
            End If
        Else
            Session("gridUser_SelectedIndex") = Me.gridUser.SelectedIndex 'Save Row index
            Session("gridUser_SelectedUserID") = Me.gridUser.SelectedItem.Cells(0).Text 'User Selected ID
        End If
        ' Loads the contact details, then reapplies the address tab remembered for that contact,
        ' if any.
        fp_fillContactDetails(gridUser.SelectedItem.Cells(9).Text, True)
        setUserAddType(gridUser.SelectedItem.Cells(9).Text)

    End Sub

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        ' hdnUserDetails carries four "^"-separated fields. gf_ValidateUser returns "" when they
        ' pass; otherwise its message is shown in an alert and nothing is inserted.
        Dim userId As String = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If userId = "" Then
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^"c)(0), hdnUserDetails.Value.Split("^"c)(1), hdnUserDetails.Value.Split("^"c)(2), hdnUserDetails.Value.Split("^"c)(3))
            ' After an insert the stored tab choice is cleared and the grid rebound.
            Session("ddType") = Nothing
            fp_Refresh()
        Else
            Alert.Show(userId)
            Exit Sub
        End If
    End Sub

    Private Sub lnkAssignContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssignContact.Click
        ' Sends the selected user's id to the contact list in assign mode.
        Response.Redirect("../Contact/ContactList.aspx?AssignContact=y&_setTab=UserDetails&UserId=" & gridUser.SelectedItem.Cells(0).Text)
    End Sub

#End Region

#Region "   Refresh Grid"

    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        ' Also called directly from Page_Load with Nothing arguments for the "ApplyFilter"
        ' postback.
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Rebinds the user grid and, when it has rows, calls gp_gridUserRefresh and then reloads
    ''' details for the selected item's contact. Any exception, including a null SelectedItem, is
    ''' swallowed, so the detail panels keep what they last showed.
    ''' </summary>
    Protected Sub fp_Refresh()
        Try

            Call bindGridUser()

            If gridUser.Items.Count > 0 Then
                mdlPreference.gp_gridUserRefresh(gridUser)
                fp_fillContactDetails(gridUser.SelectedItem.Cells(9).Text, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "   PreRender"

    ''' <summary>
    ''' Runs after all event handlers, so the links reflect the final selection of this request. It
    ''' counts Contact rows with the id in cell 9. A count of 0 or an empty result makes both links
    ''' only show an alert; otherwise they send the parent window to the contact editor.
    ''' </summary>
    Private Sub UsersDetails_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count <> 0 Then
            Dim ls_contact_id As String = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & gridUser.SelectedItem.Cells(9).Text & "';"
            ls_contact_id = gf_ExecuteQueryScalar(ls_contact_id, HttpContext.Current.Session("cnGlobal"))
            If ls_contact_id = "" Or ls_contact_id = "0" Then
                lnkGotoContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                lnkGotoContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If
    End Sub

#End Region

#Region "   Fill Details"

    ''' <summary>
    ''' Central loader for one contact, and the order of calls matters. fp_GetTabs binds ddType
    ''' first. fp_GetAddressDetails then reads ddType's selection and stores address_id in
    ''' ViewState. fp_GetCommunicationDetails filters by that address_id. The project grid is keyed
    ''' by the user id in cell 0, not by the contact.
    ''' </summary>
    Private Sub fp_fillContactDetails(ByVal pContact_id As String, Optional ByVal pSetValues As Boolean = False)

        ViewState("Contact_id") = pContact_id
        ' Cell 10 of the selected row holds the display name.
        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text

        btnGoToContact.ToolTip = "Go to the Contact Record of " + lblUserName.Text
        fp_GetTabs(pContact_id)
        fp_GetAddressDetails(pContact_id, ddType.SelectedValue)
        fp_GetCommunicationDetails(pContact_id)
        'Added for adding user to a project
        fp_BindProjectGrid(gridUser.SelectedItem.Cells(0).Text)

        ' Only when pSetValues is True are the user id, principal checkbox and project dropdowns
        ' refreshed. An empty or "0" principal_flag leaves the box unchecked.
        If pSetValues = True Then
            ViewState("user_id") = gridUser.SelectedItem.Cells(0).Text
            hdnUserID.Value = gridUser.SelectedItem.Cells(0).Text

            Dim lsSQL As String = "SELECT [principal_flag] FROM [user_table] WHERE [user_id] = '" & gridUser.SelectedItem.Cells(0).Text & "';"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))

            If lsSQL = "" Or lsSQL = "0" Then
                chkPrincipal.Checked = False
            Else
                chkPrincipal.Checked = True
            End If

            fp_fillDropdowns()
        End If

        'To check if the contact record of the selected user has already been created
        If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
            ' Cell 12 counts as empty when it is blank or "&nbsp;", the text a DataGrid renders
            ' for empty values; hdnIsLinked passes the result to the client.
            hdnIsLinked.Value = True
        Else
            hdnIsLinked.Value = False
        End If

    End Sub

#Region "Address"


    ''' <summary>
    ''' Binds ddType to the contact's named address tabs with ol_client_id 1, ordered by tab_number;
    ''' the value is tab_number and the text is the tab name. Rebinding resets the selection, which
    ''' fp_GetAddressDetails then reads.
    ''' </summary>
    Private Sub fp_GetTabs(ByVal pContact_id As String)
        'get all tabs for this contact
        fs_SQL = "SELECT address_id,convert(varchar(100),tab_name) AS name,tab_number  from address where contact_id = '" & pContact_id & "' and ol_client_id = 1 AND tab_name is not null and tab_name <>'' ORDER BY tab_number;"
        fdt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fs_SQL)
        ddType.DataSource = fdt
        ddType.DataValueField = "tab_number"
        ddType.DataTextField = "name"
        ddType.DataBind()

    End Sub

    ''' <summary>
    ''' Loads one address by contact and tab number. A non-numeric tab, such as the empty value when
    ''' ddType has no items, falls back to tab 1. A found row stores its address_id in ViewState for
    ''' saving and for the communication lookup.
    ''' </summary>
    Private Sub fp_GetAddressDetails(ByVal pContact_id As String, ByVal pTabnumber As String)
        Dim sql As String = String.Empty
        sqlnative = New SQLNative
        If Not (IsNumeric(pTabnumber)) Then pTabnumber = 1
        sql = "SELECT address_id,salutation,first_name,middle_initial,last_name,address1,address2,city,state,country,zip,first_name,last_name FROM address WHERE contact_id = '" & pContact_id & "' AND tab_number=" & CInt(pTabnumber)
        fds = sqlnative.ExecuteSqlDataSet(sql)


        If fds.Tables(0).Rows.Count > 0 Then
            ViewState("address_id") = Convert.ToString(fds.Tables(0).Rows(0)("address_id"))
            ' The job title comes from the contact table, not the address; appending "" turns
            ' Nothing into "".
            txt_title.Text = gf_ExecuteQueryScalar("SELECT job_title FROM contact WHERE contact_id = '" & pContact_id & "'", HttpContext.Current.Session("cnGlobal")) & ""
            txt_salutation.Text = Convert.ToString(fds.Tables(0).Rows(0)("salutation"))
            txt_firstname.Text = Convert.ToString(fds.Tables(0).Rows(0)("first_name"))
            txt_middleintial.Text = Convert.ToString(fds.Tables(0).Rows(0)("middle_initial"))
            txt_lastname.Text = Convert.ToString(fds.Tables(0).Rows(0)("last_name"))
            txt_address1.Text = Convert.ToString(fds.Tables(0).Rows(0)("address1"))
            txt_address2.Text = Convert.ToString(fds.Tables(0).Rows(0)("address2"))
            txt_city.Text = Convert.ToString(fds.Tables(0).Rows(0)("city"))
            txt_state.Text = Convert.ToString(fds.Tables(0).Rows(0)("state"))
            txt_country.Text = Convert.ToString(fds.Tables(0).Rows(0)("country"))
            txt_zip.Text = Convert.ToString(fds.Tables(0).Rows(0)("zip"))
            ' The address first and last names are also copied into the separate txtFirstName and
            ' txtLastName boxes.
            txtFirstName.Text = Convert.ToString(fds.Tables(0).Rows(0)("first_name"))
            txtLastName.Text = Convert.ToString(fds.Tables(0).Rows(0)("last_name"))
        Else
            ' When no address row matches, the detail fields are blanked. ViewState("address_id"),
            ' txtFirstName and txtLastName are not touched on this path.
            txt_title.Text = ""
            txt_salutation.Text = ""
            txt_firstname.Text = ""
            txt_middleintial.Text = ""
            txt_lastname.Text = ""
            txt_address1.Text = ""
            txt_address2.Text = ""
            txt_city.Text = ""
            txt_state.Text = ""
            txt_country.Text = ""
            txt_zip.Text = ""
        End If
    End Sub
#End Region

#Region "Communication"
    ''' <summary>
    ''' First reloads the communication type list into ViewState("CommunicationDD"), which row
    ''' binding and the type-change handlers read. It then binds the contact's communications for
    ''' the current ViewState address_id.
    ''' </summary>
    Private Sub fp_GetCommunicationDetails(ByVal pContact_id As String)

        fs_SQL = "Select  description,communication_type_id,item_image,system_type_id FROM pref_communication_types"
        ViewState("CommunicationDD") = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fs_SQL)

        fs_SQL = "SELECT communications.communication_type_id,communication_id,communications.description,extension,item_image,communications.system_type_id FROM communications LEFT JOIN pref_communication_types ON communications.communication_type_id=pref_communication_types.communication_type_id WHERE communications.contact_id= '" & pContact_id & "' AND communications.address_id='" & ViewState("address_id") & "'"
        gridContactCommunication.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fs_SQL)
        ' The bound table is kept so ShowNoResultFound can render the grid with the empty-state
        ' message when there are no rows.
        ViewState("CommunicationDetails") = gridContactCommunication.DataSource
        gridContactCommunication.DataBind()

        If gridContactCommunication.Rows.Count <= 0 Then
            Dim refContact As Contact = New Contact
            refContact.ShowNoResultFound(ViewState("CommunicationDetails"), gridContactCommunication, "No communication details!")
        End If

    End Sub

#End Region

#Region "Projects"

    'Added for adding user to a project
    Private Sub fp_BindProjectGrid(ByVal pUser_id As String)

        fs_SQL = "SELECT pm.project_member_id, p.project_name, pm.member_role, pm.flag_active,pm.role_id, p.project_number, p.project_id"
        fs_SQL = fs_SQL & " FROM project_member pm "
        fs_SQL = fs_SQL & " INNER JOIN project p ON pm.project_id = p.project_id "

        fs_SQL = fs_SQL & " WHERE pm.user_id = '" & pUser_id & "'"
        fs_SQL = fs_SQL & " ORDER BY p.project_name ASC"
        gridProject.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fs_SQL)
        gridProject.DataBind()

    End Sub

#End Region

#End Region

#Region "gridContactCommunication"

    ''' <summary>
    ''' Row binding for communications. Cell 0 holds the type id, 1 the communication id, 8 the
    ''' image type and 9 the system type id.
    ''' </summary>
    Private Sub gridContactCommunication_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridContactCommunication.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            CType(e.Row.FindControl("txtDescription"), TextBox).Attributes.Add("onblur", "javascript: showformat(this,false);")
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataTextField = "description"
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataValueField = "communication_type_id"
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataSource = ViewState("CommunicationDD")
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataBind()

            ' The type dropdown is preselected from cell 0 only when the bound list has items,
            ' that is when its Text is non-empty.
            If CType(e.Row.FindControl("ddCommunication"), DropDownList).Text.ToString <> "" Then
                CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedValue = e.Row.Cells(0).Text
            End If
            ' The image file name is the enum member name for the image value in cell 8, with "__"
            ' replaced by ".". A member named like icon__gif would give "../images/icon.gif". An
            ' empty or "&nbsp;" cell maps to 0.
            CType(e.Row.FindControl("cmd_CommType"), ImageButton).ImageUrl = "../images/" & System.Enum.GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(If((e.Row.Cells(8).Text.Replace("&nbsp;", "") & "") = "", 0, e.Row.Cells(8).Text))).Replace("__", ".")
            ' When this row holds the just-added communication id, lsAddedRecord is replaced by
            ' the row index so btnAddRecord_Click can select that row.
            If lsAddedRecord & "" <> "" And lsAddedRecord = e.Row.Cells(1).Text Then
                lsAddedRecord = e.Row.RowIndex
            End If
            If CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedItem IsNot Nothing Then
                ' Rows whose type equals this fixed id copy their description into txtEmail.
                If CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedValue = "00000002-0000-0000-0000-000000000000" Then
                    txtEmail.Text = CType(e.Row.FindControl("txtDescription"), TextBox).Text
                End If
            End If

        End If
        ' Footer row: sets up the new-record controls and stores the footer textbox's client id
        ' under SetContactCommunicationGridFocus.
        If e.Row.RowType = DataControlRowType.Footer Then
            CType(e.Row.FindControl("txtDescriptionTypeFooter"), TextBox).Attributes.Add("onblur", "javascript: showformat(this,true);")
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataTextField = "description"
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataValueField = "communication_type_id"
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataSource = ViewState("CommunicationDD")
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataBind()
            ViewState("SetContactCommunicationGridFocus") = CType(e.Row.FindControl("txtDescriptionTypeFooter"), TextBox).ClientID
        End If

    End Sub

    ''' <summary>
    ''' Switching tab reloads the address and communications for the stored contact. It does not
    ''' rebind ddType, so the chosen tab stays selected. The choice is remembered per contact in
    ''' Session("AddressType"), and the startup script re-attaches client lists after the partial
    ''' update.
    ''' </summary>
    Private Sub ddType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        fp_GetAddressDetails(ViewState("Contact_id"), ddType.SelectedValue)
        fp_GetCommunicationDetails(ViewState("Contact_id"))
        getUserAddType(ViewState("Contact_id"))
        ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "ReAssign", "javascript: ReassignAjaxList();", True)
    End Sub

    Protected Sub ddCommunication_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The dropdown sits in a template cell, so Parent.Parent is the GridViewRow. Guid.Parse
        ' normalises the value and throws if it is not a GUID.
        Dim ddCommunication As DropDownList = DirectCast(sender, DropDownList)
        Dim row As GridViewRow = TryCast(ddCommunication.Parent.Parent, GridViewRow)

        Dim communicationTypeId As String = Guid.Parse(ddCommunication.SelectedItem.Value.ToString()).ToString()
        Dim ImgTypeId As String
        ImgTypeId = gf_ExecuteQueryScalar("Select item_image FROM pref_communication_types where communication_type_id='" + communicationTypeId + "'", Session("cnGlobal"))
        If row.RowType = DataControlRowType.DataRow Then
            CType(row.FindControl("cmd_CommType"), ImageButton).ImageUrl = "../images/" & System.Enum.GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(If((ImgTypeId.Replace("&nbsp;", "") & "") = "", 0, ImgTypeId))).Replace("__", ".")
            ' Cell 9 takes the system type from CommunicationDD. Select(...)(0) expects the type
            ' to exist in that table.
            row.Cells(9).Text = CType(ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & communicationTypeId & "'")(0)("system_type_id").ToString
        End If
    End Sub

    Protected Sub ddCommunicationFooter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim ddCommunication As DropDownList = DirectCast(sender, DropDownList)
        Dim row As GridViewRow = TryCast(ddCommunication.Parent.Parent, GridViewRow)

        Dim communicationTypeId As String = Guid.Parse(ddCommunication.SelectedItem.Value.ToString()).ToString()
        Dim ImgTypeId As String
        ImgTypeId = gf_ExecuteQueryScalar("Select item_image FROM pref_communication_types where communication_type_id='" & communicationTypeId & "'", Session("cnGlobal"))

        If row.RowType = DataControlRowType.Footer Then
            ' Only footer rows update cell 9, from the same CommunicationDD lookup.
            row.Cells(9).Text = CType(ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & communicationTypeId & "'")(0)("system_type_id").ToString
        End If
    End Sub


    Private Sub gridContactCommunication_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridContactCommunication.RowCommand
        ' Every command ends in fp_Refresh, which reloads the selected user's details. The id to
        ' delete is read from cell 1 of the row holding the clicked control.
        Dim refContactCommunication As New ContactCommunicationDetails
        If e.CommandName = "deleterow" Then
            Dim lblCommunicationId As String = CType(CType((CType(e.CommandSource, Control).NamingContainer), GridViewRow).Cells(1), DataControlFieldCell).Text
            If lblCommunicationId <> "" Then
                refContactCommunication.DeleteCommunicationDetail(Guid.Parse(lblCommunicationId))
            End If
        End If

        fp_Refresh()

    End Sub

    ''' <summary>
    ''' Adding needs an address tab. Pending edits are saved first with fp_Save(True), which skips
    ''' the success message and refresh. A blank communication of the footer's chosen type is then
    ''' inserted for the current address, the grid reloaded, and the new row selected and focused.
    ''' </summary>
    Private Sub btnAddRecord_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        If ViewState("address_id") & "" = "" Or IsNothing(ddType.SelectedItem) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "javascript: alert('Please select Tab first.');", True)
            Exit Sub
        End If
        fp_Save(True)
        Dim refContactCommunication As New ContactCommunicationDetails
        refContactCommunication.communication_id = Guid.NewGuid
        refContactCommunication.communication_type_id = Guid.Parse(CType(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue)
        refContactCommunication.contact_id = Guid.Parse(ViewState("Contact_id"))
        refContactCommunication.description = ""
        refContactCommunication.extension = ""
        refContactCommunication.ol_client_id = Session("gs_ol_client")
        refContactCommunication.address_id = Guid.Parse(ViewState("address_id"))
        refContactCommunication.sort_order = 0
        refContactCommunication.shuffle = 0
        refContactCommunication.qblinkid = ""
        refContactCommunication.system_type_id = 1
        refContactCommunication.InsertCommunicatDetails()
        lsAddedRecord = refContactCommunication.communication_id.ToString

        fp_GetCommunicationDetails(ViewState("Contact_id"))

        If gridContactCommunication.Rows.Count > 0 Then
            ' After the reload, lsAddedRecord holds the new row's index if RowDataBound found it;
            ' otherwise it still holds the GUID text, which is not numeric, so row 0 is selected.
            gridContactCommunication.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            gridContactCommunication.SelectedRow.FindControl("txtDescription").Focus()

        End If
        lsAddedRecord = ""
    End Sub

#End Region

#Region "gridProject"

    ''' <summary>
    ''' Cell 3 holds the project id and cell 0 the project_member id. Removal is refused when
    ''' time_expense rows exist for this user and project. Otherwise the member is deleted, and both
    ''' the project grid and the assignable-project list are rebuilt so the project shows as
    ''' available again. Any exception shows a generic alert.
    ''' </summary>
    Private Sub gridProject_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.DeleteCommand

        Try

            Dim projectId As String
            projectId = e.Item.Cells(3).Text

            Dim lscnt As Integer = CInt(gf_ExecuteQueryScalar("SELECT COUNT(user_id)FROM time_expense WHERE user_id='" & gridUser.SelectedItem.Cells(0).Text & "' AND project_id='" & projectId & "'", HttpContext.Current.Session("cnGlobal")))


            If lscnt > 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('This Team Member has already contributed information to the project and cannot be deleted \n You can make this Team Member InActive on the  project so they can no longer work on it.');", True)
            Else
                Dim refProjectmember As New Project_member()
                refProjectmember.Delete_project_member(Guid.Parse(e.Item.Cells(0).Text))
                fp_BindProjectGrid(gridUser.SelectedItem.Cells(0).Text)
                fp_fillDropdowns()
            End If

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "alert('This Team Member could not be deleted.');", True)
        End Try

    End Sub

    Private Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.SelectedItem) Then

        End If
    End Sub

#End Region

#Region "   Assign Project"

    ''' <summary>
    ''' Fills ddListProject with the client's Active projects that the selected user is not yet a
    ''' member of, and ddListProjectTypes with the client's project types. Each list gets a blank
    ''' first item. It needs a selected gridUser row.
    ''' </summary>
    Private Sub fp_fillDropdowns()

        Dim ls_sql As String = "SELECT p.project_name, p.project_number, p.project_id "
        ls_sql = ls_sql & " FROM project p "
        'Active projects only should be added
        'Hide archived projects
        ls_sql = ls_sql & " WHERE p.ol_client_id = " & Session("gs_ol_client") & " AND p.status = 'Active' "
        ls_sql = ls_sql & " AND p.project_id NOT IN (SELECT pm.project_id "
        ls_sql = ls_sql & " FROM project_member pm  "
        ls_sql = ls_sql & " INNER JOIN project p2 "
        ls_sql = ls_sql & " ON pm.project_id = p2.project_id "
        ls_sql = ls_sql & " WHERE pm.user_id = '" & gridUser.SelectedItem.Cells(0).Text & "')"
        ls_sql = ls_sql & " ORDER BY p.project_name"

        Dim dtCompanies As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
        ddListProject.DataSource = dtCompanies
        ddListProject.DataTextField = "project_name"
        ddListProject.DataValueField = "project_id"
        ddListProject.DataBind()
        ddListProject.Items.Insert("0", "")

        'Dropdown for Project Types.
        ls_sql = "SELECT pref_project_types_id, description FROM pref_project_types WHERE ol_client_id = " & Session("gs_ol_client") & ";"
        dtCompanies = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
        ddListProjectTypes.DataSource = dtCompanies
        ddListProjectTypes.DataTextField = "description"
        ddListProjectTypes.DataValueField = "pref_project_types_id"
        ddListProjectTypes.DataBind()
        ddListProjectTypes.Items.Insert("0", "")

    End Sub

    Private Sub btnAPCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAPCancel.Click

    End Sub

    ''' <summary>
    ''' hdnProjectSelected carries either a project GUID, when hdnType is "Project", or a category
    ''' name. The user's bill rate from user_hr becomes the member rate, or 0 when it is missing or
    ''' non-numeric.
    ''' </summary>
    Private Sub btnAPOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAPOK.Click
        Dim cls_Project_member As New Project_member
        Dim drP() As DataRow
        Dim sHourlyrate As String
        Dim sProjectId As String
        If hdnProjectSelected.Value <> "" Then

            Dim sAllRate As String = "SELECT UH.bill_rate From user_hr UH"
            sAllRate = sAllRate & " INNER JOIN user_table U  ON UH.user_hr_id = U.user_hr_id "
            sAllRate = sAllRate & " WHERE UH.ol_client_id=" & Session("gs_ol_client")
            sAllRate = sAllRate & " AND U.user_id = '" & gridUser.SelectedItem.Cells(0).Text & "';"
            sHourlyrate = gf_ExecuteQueryScalar(sAllRate, HttpContext.Current.Session("cnGlobal"))
            If Not IsNumeric(sHourlyrate) Then sHourlyrate = "0"

            If hdnType.Value = "Project" Then
                cls_Project_member.bill_rate = CDbl(sHourlyrate)
                cls_Project_member.project_member_id = Guid.NewGuid
                cls_Project_member.project_id = Guid.Parse(hdnProjectSelected.Value)
                cls_Project_member.sort_order = 0
                cls_Project_member.ol_client_id = CDbl(Session("gs_ol_client"))
                cls_Project_member.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                cls_Project_member.flag_active = 1
                cls_Project_member.Insert_project_member()
            Else

                ' A category is BILLABLE, RFP or INTERNAL, compared without case. Every project of
                ' the client with that flag is added unless the user already belongs to it. One
                ' Project_member instance is reused, with each field reset before each insert.
                If hdnProjectSelected.Value.ToUpper = "BILLABLE" Then
                    sProjectId = "SELECT project_id FROM project WHERE flag_billable = 1 AND ol_client_id = " & Session("gs_ol_client") & " ; "
                ElseIf hdnProjectSelected.Value.ToUpper = "RFP" Then
                    sProjectId = "SELECT project_id FROM project WHERE flag_rfp = 1 AND ol_client_id = " & Session("gs_ol_client") & " ; "
                ElseIf hdnProjectSelected.Value.ToUpper = "INTERNAL" Then
                    sProjectId = "SELECT project_id FROM project WHERE flag_internal = 1 AND ol_client_id = " & Session("gs_ol_client") & " ; "
                End If
                Dim dt2Project As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sProjectId)

                Dim dtUserResources As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT project_id, user_id FROM project_member WHERE user_id = '" & gridUser.SelectedItem.Cells(0).Text & "';")

                If dt2Project IsNot Nothing Then
                    For Each dr2 As Object In dt2Project.Rows
                        drP = dtUserResources.Select("project_id = '" & dr2("project_id").ToString & "'")
                        If drP Is Nothing OrElse drP.Length <= 0 Then
                            cls_Project_member.project_member_id = Guid.NewGuid
                            cls_Project_member.project_id = dr2("project_id")
                            cls_Project_member.sort_order = 0
                            cls_Project_member.ol_client_id = CDbl(Session("gs_ol_client"))
                            cls_Project_member.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                            cls_Project_member.flag_active = 1
                            cls_Project_member.bill_rate = CDbl(sHourlyrate)
                            cls_Project_member.Insert_project_member()
                        End If
                    Next
                End If

            End If

            ' The selection is cleared so a later postback does not repeat the assignment, and
            ' both project lists are rebuilt.
            hdnProjectSelected.Value = ""
            fp_BindProjectGrid(gridUser.SelectedItem.Cells(0).Text)
            fp_fillDropdowns()


        End If

    End Sub


#End Region

#Region "   Save"

    ''' <summary>
    ''' Saves everything shown for the selected user, in this order: grid edits (only when flagged),
    ''' the principal flag, the address, the contact's name and title, each communication row, and
    ''' the project active flags. It needs an address tab and a selected user. pFromCode True, as
    ''' used by btnAddRecord_Click, skips the success message and the refresh.
    ''' </summary>
    Private Sub fp_Save(Optional ByVal pFromCode As Boolean = False)
        'Adding message if user tries to insert without Address_id
        If ViewState("address_id") & "" = "" Or IsNothing(ddType.SelectedItem) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "javascript: alert('Please select Tab first.');", True)
            Exit Sub
        End If

        If CBool(hdngridUserUpdated.Value) Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If
        'update principal

        Dim refu As New users
        ' A checked box converts to -1 in VB, so Math.Abs gives 1; an unchecked box gives 0.
        refu.principal_flag = Math.Abs(CInt(chkPrincipal.Checked))
        refu.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))

        'update address
        Dim refContactAddressdetails As New ContactAddressdetails(Guid.Parse(ViewState("address_id")))
        refContactAddressdetails.address1 = txt_address1.Text.Trim
        refContactAddressdetails.modify_date = Now
        refContactAddressdetails.zip = txt_zip.Text.Trim
        refContactAddressdetails.address2 = txt_address2.Text.Trim
        refContactAddressdetails.first_name = txt_firstname.Text.Trim
        refContactAddressdetails.middle_initial = txt_middleintial.Text.Trim
        refContactAddressdetails.last_name = txt_lastname.Text.Trim
        refContactAddressdetails.modified_by_id = Guid.Parse(Session("gs_user_id"))
        refContactAddressdetails.salutation = txt_salutation.Text.Trim
        refContactAddressdetails.country = txt_country.Text.Trim
        refContactAddressdetails.state = txt_state.Text.Trim
        ' tab_number is set only when the dropdown value is numeric, and Session("ddType") records
        ' whatever the object then holds.
        If IsNumeric(ddType.SelectedValue) Then
            refContactAddressdetails.tab_number = ddType.SelectedValue
        End If
        Session("ddType") = refContactAddressdetails.tab_number
        If Not IsNothing(ddType.SelectedItem) Then
            refContactAddressdetails.tab_name = If(ddType.SelectedItem.Text Is Nothing, "", ddType.SelectedItem.Text)
        End If
        refContactAddressdetails.ol_client_id = Session("gs_ol_client")
        refContactAddressdetails.contact_id = Guid.Parse(ViewState("Contact_id"))
        refContactAddressdetails.city = txt_city.Text.Trim
        refContactAddressdetails.UpdateAddressDetails()
        Dim refContact As New Contact(Guid.Parse(ViewState("Contact_id")))
        refContact.salutation = txt_salutation.Text.Trim
        refContact.first_name = txt_firstname.Text.Trim
        refContact.middle_initial = txt_middleintial.Text.Trim
        refContact.last_name = txt_lastname.Text.Trim
        refContact.job_title = txt_title.Text
        refContact.Update()

        'update communication
        Dim refContactCommunicationDetails As New ContactCommunicationDetails

        For intRows As Integer = 0 To (gridContactCommunication.Rows.Count - 1)
            ' Rows with an empty cell 1, meaning no communication id, are skipped.
            If gridContactCommunication.Rows(intRows).Cells(1).Text.ToString.Trim <> "" Then
                Dim gridrow As GridViewRow = gridContactCommunication.Rows(intRows)
                Dim ddCommunication As DropDownList = CType(gridrow.FindControl("ddCommunication"), DropDownList)
                Dim txtDescription As TextBox = CType(gridrow.FindControl("txtDescription"), TextBox)
                Dim txtExtension As TextBox = CType(gridrow.FindControl("txtExtension"), TextBox)
                refContactCommunicationDetails.communication_id = Guid.Parse(gridContactCommunication.Rows(intRows).Cells(1).Text.ToString)
                refContactCommunicationDetails.communication_type_id = Guid.Parse(ddCommunication.SelectedItem.Value)
                refContactCommunicationDetails.contact_id = Guid.Parse(ViewState("Contact_id"))
                refContactCommunicationDetails.description = txtDescription.Text
                refContactCommunicationDetails.extension = txtExtension.Text
                refContactCommunicationDetails.ol_client_id = 1
                refContactCommunicationDetails.address_id = Guid.Parse(ViewState("address_id"))
                ' The sort order is the one-based grid position, so the third row saves 3.
                refContactCommunicationDetails.sort_order = intRows + 1
                refContactCommunicationDetails.shuffle = 0
                ' Before saving, the system type is looked up again in CommunicationDD for the
                ' dropdown's current choice. The lookup expects that type to exist in the table.
                gridrow.Cells(9).Text = CType(ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & CType(gridrow.FindControl("ddCommunication"), DropDownList).SelectedValue & "'")(0)("system_type_id").ToString
                If gridrow.Cells(9).Text.Trim <> "" Then
                    refContactCommunicationDetails.system_type_id = gridrow.Cells(9).Text
                End If

                refContactCommunicationDetails.qblinkid = ""
                refContactCommunicationDetails.UpdateCommunicationDetails()
            End If
        Next

        'update project member
        Dim refProjectmember As New Project_member
        ' Each project row's chkActive becomes flag_active 1 or 0, keyed by the project_member id
        ' in cell 0.
        For intRows As Integer = 0 To (gridProject.Items.Count - 1)
            refProjectmember.flag_active = If(CType(gridProject.Items(intRows).FindControl("chkActive"), CheckBox).Checked, 1, 0)
            refProjectmember.Update_project_member(Guid.Parse(gridProject.Items(intRows).Cells(0).Text))
        Next


        If pFromCode = False Then
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Details saved successfully.','MID');", True)
            fp_Refresh()
        End If
        'Parameter should be user id
        setUserAddType(ViewState("Contact_id"))

    End Sub

    Protected Sub cmdSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' Stores the current ddType value for contactid in the Session("AddressType") hashtable,
    ''' updating a matching key or adding a new one. Keys are compared with VB "=" on Object values.
    ''' Exceptions are swallowed.
    ''' </summary>
    Public Function getUserAddType(ByVal contactid As String)
        Try
            Dim myTable As New Hashtable

            If Session("AddressType") Is Nothing Then
                Session("AddressType") = New Hashtable
            End If

            myTable = Session("AddressType")

            'Checking if the key user ID exist once again
            For Each i As Object In myTable.Keys
                If i = contactid Then
                    myTable.Item(i) = ddType.SelectedValue
                    Exit Function
                End If
            Next

            myTable.Add(contactid, ddType.SelectedValue)
            Session("AddressType") = myTable
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The reverse of getUserAddType. If contactid has a stored tab, it selects that tab and
    ''' reloads through ddType_SelectedIndexChanged, which also stores the tab again. With no entry
    ''' nothing changes. A stored value missing from the list makes the SelectedValue assignment
    ''' throw, and the exception is swallowed.
    ''' </summary>
    Public Function setUserAddType(ByVal contactid As String)
        Try
            Dim myTable As New Hashtable

            If Session("AddressType") Is Nothing Then
                Exit Function
            End If

            myTable = Session("AddressType")

            For Each value As Object In myTable.Keys
                If value = contactid Then
                    'Setting the dropdown with the value saved in the hashtable
                    ddType.SelectedIndex = -1
                    ddType.SelectedValue = myTable.Item(value)
                    ddType_SelectedIndexChanged(Nothing, Nothing)
                    Exit Function
                End If
            Next

        Catch ex As Exception

        End Try
    End Function


#End Region

    ''' <summary>
    ''' hdnUserDetailsOnline carries four "^"-separated fields, passed with the user id that
    ''' fp_gridRowSelect stored in Session. The returned message is shown in an alert and the grid
    ''' rebound.
    ''' </summary>
    Private Sub fp_MakeOnlineUser()
        Alert.Show(pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^"c)(0), hdnUserDetailsOnline.Value.Split("^"c)(1), hdnUserDetailsOnline.Value.Split("^"c)(2), hdnUserDetailsOnline.Value.Split("^"c)(3), Session("gridUser_SelectedUserID")))
        bindGridUser()
    End Sub

End Class

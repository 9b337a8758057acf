#Region "Imports"
Imports ArchiOffice.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Public Class UsersSecurity
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set by gridPrivilege_ItemDataBound when a bound privilege row differs from its group value.
    ''' Page_PreRender clears lblMsg while this is still False, so the custom-settings message only
    ''' survives requests in which such a row was bound.
    ''' </summary>
    Dim fb_ShowCustomSettingMsg As Boolean = False
    ''' <summary>
    ''' Holds the user_id returned by the OnlineActID query in bindGridUser. gridUser_ItemDataBound
    ''' compares each row's first cell against it, so it must be filled before the grid binds, which
    ''' bindGridUser does.
    ''' </summary>
    Dim sOwner As String


#Region "General Declarations"


#End Region


#Region "Page"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A request whose stored Session("ID") does not match the live session id is treated as
        ' expired. The timeout message is written and Response.End stops all further page
        ' processing.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' Kept in ViewState so postbacks can read it without another settings query. The "0"
            ' default converts to False when the setting is absent.
            ViewState("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))

            ' Each saved filter value is restored only when non-empty. Appending "" turns a
            ' missing session entry (Nothing) into an empty string, so one test covers both cases.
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
                ' The empty-Guid string is the value of the blank first item that
                ' fp_fillGroupDropDown inserts, so a saved blank group is not reapplied.
                If Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then
                    ddFGroup.SelectedValue = CStr(Session("gridUser_Filter_ddFGroup"))
                End If
            End If
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = CBool(Session("gridUser_Filter_chkFilter"))
            End If

            ' Both dropdowns must be filled before fp_Refresh. bindPrivilegeGrid reads
            ' ddType.SelectedItem, and gridUser_ItemDataBound binds each row's ddGroup from
            ' ViewState("GroupDataTable"), which fp_fillGroupDropDown sets.
            fp_fillDropDown()
            fp_fillGroupDropDown()
            ViewState("OrderBy") = "clc_user_name ASC"

            fp_Refresh()
            fp_CheckForDefaultGroup()
        Else
            ' On postbacks, the value posted under postEventSourceID names the client action, and
            ' each known value routes to its handler. Other values fall through to the normal
            ' control events.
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

        ' The IsOwner hidden field, the add-online-user button and the email section exist only in
        ' HOST mode, matching the HOST-only online controls filled in fp_Refresh and
        ' fp_gridRowSelect.
        If (Web.HttpContext.Current.Session("Mode")) = "HOST" Then
            JS.RegisterHiddenField("IsOwner", Web.HttpContext.Current.Session("IsOwner"))
            btnAddOnlineUser.Visible = True : divEmail.Visible = True
        End If

        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Security:UsersSecurity", "")
        End If

    End Sub

    ''' <summary>
    ''' Sets hdnSecChk to True when no security group has is_default set, meaning the count came
    ''' back empty or "0". Otherwise it sets False, for the page's client side to read.
    ''' </summary>
    Sub fp_CheckForDefaultGroup()

        Dim lsSql = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        lsSql = gf_ExecuteQueryScalar(lsSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If lsSql = "" Or lsSql = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If

    End Sub


#Region "Grid"

    Protected Sub bindGridUser()
        ' sOwner is refreshed on every bind so the owner-row check in gridUser_ItemDataBound uses
        ' current data.
        sOwner = gf_ExecuteQueryScalar("SELECT user_id FROM user_table WHERE OnlineActID IS NOT NULL", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString)
    End Sub

    ''' <summary>
    ''' Loads every security group into ViewState, so each grid row's ddGroup in
    ''' gridUser_ItemDataBound binds from the same table without re-querying. The table is also
    ''' still available on postbacks.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()

        Dim lsSql As String
        Dim liThis As ListItem

        lsSql = "SELECT [security_group_id], [name] FROM security_group;"

        ViewState("GroupDataTable") = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
        Dim ldtDataTable As DataTable = ViewState("GroupDataTable")

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"

        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()

        ' A blank item with the empty-Guid value is placed at index 0 to stand for no group
        ' filter.
        liThis = New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, liThis)

        liThis = Nothing

    End Sub

    ''' <summary>
    ''' Fills ddType with privilege categories sorted by name. In HOST mode the query excludes
    ''' Documents, and a Project Tasks row is removed afterwards using a case-insensitive match via
    ''' ToUpper.
    ''' </summary>
    Protected Sub fp_fillDropDown()

        Dim lsSql As String

        lsSql = "Select [security_privilege_category_id], [name] FROM [security_privilege_category] "
        If Session("Mode") = "HOST" Then
            lsSql &= " WHERE name <> 'Documents' "
        End If
        lsSql &= " ORDER BY name;"

        ddType.DataTextField = "name"
        ddType.DataValueField = "security_privilege_category_id"

        Dim secPrivileges As New DataTable

        secPrivileges = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

        ' Matching rows are collected first and removed in a second loop, because removing rows
        ' from the collection that For Each is walking would throw.
        Dim removelist As New List(Of DataRow)
        For Each dr As DataRow In secPrivileges.Rows
            If dr("name").ToString().ToUpper = "PROJECT TASKS" Then
                removelist.Add(dr)
            End If
        Next
        For Each dr As DataRow In removelist
            secPrivileges.Rows.Remove(dr)
            secPrivileges.AcceptChanges()
        Next

        ddType.DataSource = secPrivileges
        ddType.DataBind()

    End Sub

    ''' <summary>
    ''' Joins each user privilege to the group privilege for the same privilege id, so every row
    ''' carries both the user's is_allowed and the group's value. Rows are limited to the category
    ''' chosen in ddType. The labels below read gridUser.SelectedItem, so a row must be selected.
    ''' </summary>
    Protected Sub bindPrivilegeGrid(Optional ByVal pUserId As String = "", Optional ByVal pSecGroupId As String = "")

        Dim lsSql As String

        ' isnull maps a missing user is_allowed to 0, so the checkbox and the comparison in
        ' fp_Save_user_security_privilege never see NULL.
        lsSql = "SELECT USP.user_security_privilege_id, isnull( USP.is_allowed,0) as is_allowed, USP.is_custom, SP.name,  SGP.is_allowed AS group_is_allowed  FROM user_security_privilege USP INNER JOIN security_privilege SP "
        lsSql &= "ON USP.security_privilege_id = SP.security_privilege_id  INNER JOIN security_group_privilege SGP "
        lsSql &= "ON SP.security_privilege_id = SGP.security_privilege_id "
        ' Values are concatenated into quoted SQL literals, with each single quote doubled so it
        ' stays inside the literal.
        lsSql &= "WHERE SP.security_privilege_category_id = '" & Replace(ddType.SelectedItem.Value, "'", "''") & "' "

        ' The Access Support privilege is left out whenever the System category is shown.
        If (ddType.SelectedItem.Text = "System") Then
            lsSql &= " AND SP.Name != 'Access Support' "
        End If

        lsSql &= "AND USP.user_id = '" & Replace(pUserId, "'", "''") & "' AND SGP.security_group_id = '" & Replace(pSecGroupId, "'", "''") & "' ORDER BY SP.name ASC "

        gridPrivilege.DataSource = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
        gridPrivilege.DataBind()

        lblPrivileges.Text = "Privileges: " & gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & gridUser.SelectedItem.Cells(10).Text

        ' DataGrid renders an empty bound cell as "&nbsp;", so both blank and "&nbsp;" in cell 12
        ' count as not linked.
        If gridUser.SelectedItem.Cells(12).Text.Trim() <> "" And gridUser.SelectedItem.Cells(12).Text.Trim() <> "&nbsp;" Then
            hdnIsLinked.Value = True
        Else
            hdnIsLinked.Value = False
        End If

    End Sub

    ''' <summary>
    ''' Returns False for DBNull and for any value CBool cannot convert, which lands in the Catch.
    ''' Otherwise it returns CBool of the value: 1 gives True, 0 gives False, "abc" gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean

        Try
            If IsDBNull(objParam) Then ff_IsNull = False Else ff_IsNull = CBool(objParam)
        Catch ex As Exception
            ff_IsNull = False
        End Try

    End Function


    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is rebound only when the shared delete routine returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the user grid and, when it has rows, lets gp_gridUserRefresh handle the selection.
    ''' It then binds privileges for the selected row: cell 0 is the user id and cell 1 the security
    ''' group id, the same cell that ItemDataBound uses as ddGroup's value.
    ''' </summary>
    Private Sub fp_Refresh()
        bindGridUser()
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)
            bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If
        End If

    End Sub

    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        ' Header row: cell 3 only gets a tooltip.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(3).ToolTip = "License"
        End If

        If e.Item.ItemType = ListItemType.Item Or
         e.Item.ItemType = ListItemType.AlternatingItem Or
         e.Item.ItemType = ListItemType.SelectedItem Then
            ' Each data row's group dropdown is bound from the cached group table, and its
            ' selection is set from the row's group id in cell 1.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = CType(e.Item.Cells(1).Text, String)
            ' Clicking cell 4 or 5 calls fp_SelRow with the row's zero-based index. Cell 3 clicks
            ' and dropdown changes call fpSetRowChangedState instead.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")

            ' On the owner's row the group dropdown is disabled in the browser and given an
            ' explanatory title.
            If e.Item.Cells(0).Text = sOwner Then
                CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("disabled", "disabled")
                CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("title", "Option disabled for owner account.")
            End If
        End If


    End Sub

    Private Sub ddType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' Without a selected user there are no ids to bind privileges for, so the category change
        ' is ignored.
        If gridUser.SelectedIndex <> -1 Then
            bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        End If
    End Sub


    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Dim lsMsg As String
        lsMsg = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If lsMsg = "" Then
            ' hdnUserDetails holds caret-separated fields, and indexes 0 to 3 go to InsertUser in
            ' order, index 1 being the password. For example "a^b^c^d" passes a, b, c, d. Nothing
            ' is inserted when gf_ValidateUser returns a message.
            Dim ls_pwd = hdnUserDetails.Value.Split("^")(1)
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), ls_pwd, hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(lsMsg)
        End If
    End Sub

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect()
    End Sub

    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        ' "Row" comes from the SELECTROW postback. hdnSelRowId holds "userId^…^rowNumber" with a
        ' 1-based row number, hence the -1: "x^y^3" selects index 2. Both branches store the
        ' selection in session, where fp_MakeOnlineUser reads the user id.
        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                Dim Datas As String() = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = Datas(0)
                gridUser.SelectedIndex = Convert.ToInt32(Datas(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If
        bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub

#End Region

    Protected Sub fp_Save_user_security_privilege()
        ' Pending user-grid edits are saved first, then the flag is reset so the next save does
        ' not repeat them.
        If CBool(hdngridUserUpdated.Value) Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If

        Dim lobUprivilege As New user_security_privilege
        Dim lbIsAllowed As Boolean
        For i As Integer = 0 To gridPrivilege.Items.Count - 1
            lbIsAllowed = CType(gridPrivilege.Items(i).FindControl("chkAllowed"), CheckBox).Checked
            ' VB's CInt(True) is -1, so a checked box gives "-1" and an unchecked one "0". A row
            ' is written only when cell 4's text differs. If returns "" when the cell text is
            ' Nothing.
            If (If(gridPrivilege.Items(i).Cells(4).Text, "") <> CInt(lbIsAllowed).ToString) Then
                ' Negating maps checked to 1 and unchecked to 0. The row is marked custom when
                ' this new value's text differs from the group value in cell 5, e.g. new "1"
                ' against group "0" gives is_custom 1.
                lobUprivilege.is_allowed = CInt(lbIsAllowed) * (-1)
                If If(gridPrivilege.Items(i).Cells(5).Text, "") <> If(CStr(lobUprivilege.is_allowed), "") Then
                    lobUprivilege.is_custom = 1
                Else
                    lobUprivilege.is_custom = 0
                End If
                ' One object is reused for every row. Both fields are reassigned before each
                ' update, keyed by the privilege-row id in cell 0.
                lobUprivilege.Update_user_security_privilege(Guid.Parse(gridPrivilege.Items(i).Cells(0).Text))
            End If
        Next
        ' The grid is rebound so the checkboxes and custom highlighting reflect what was just
        ' written.
        bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        'If logged in user is editing same person then refresh privileges
        If gridUser.SelectedItem.Cells(0).Text.ToUpper = Session("gs_user_id").ToString.ToUpper Then
            Dim g_Security As New Security(Session("gs_user_id").ToString())
        End If
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        fp_Save_user_security_privilege()
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_Save_user_security_privilege()
        ' Same save as cmdSave, plus a client-side success message registered through the
        ' ScriptManager.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), _
                                                "Alert Message", _
                                                "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub btnRPOk_Click(sender As Object, e As EventArgs) Handles btnRPOk.Click
        If gridUser.SelectedIndex <> -1 Then
            ' Only user_password is assigned on a new users object before Update_users is called
            ' with the selected row's user id.
            Dim lobjusers As New users()
            lobjusers.user_password = txtRPassword.Text
            lobjusers.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
        End If
    End Sub

    Private Sub btnUNOk_Click(sender As Object, e As EventArgs) Handles btnUNOk.Click
        If gridUser.SelectedIndex <> -1 Then
            Dim lsSql As String
            lsSql = "SELECT COUNT(*) FROM [user_table] WHERE user_logon ='" & Replace(txtNewUsername.Text, "'", "''") & "';"
            lsSql = gf_ExecuteQueryScalar(lsSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' An empty or "0" count means the logon is free. Otherwise the change-username panel
            ' is forced visible so the user can retry, and the method exits before any update.
            If Not (lsSql = "" Or lsSql = "0") Then
                Alert.Show("Username already in use. Try different username")
                Me.pnlChangeUserName.Style.Add("display", "block")
                Exit Sub
            End If
            Dim lobjusers As New users()

            lobjusers.user_logon = txtNewUsername.Text
            lobjusers.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
        End If
    End Sub

    Private Sub gridPrivilege_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridPrivilege.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or
   e.Item.ItemType = ListItemType.AlternatingItem Or
   e.Item.ItemType = ListItemType.SelectedItem Then
            ' A row whose user value in cell 4 differs from the group value in cell 5 is
            ' highlighted. The message names the workgroup selected in that user's ddGroup.
            If If(e.Item.Cells(5).Text, "") <> If(e.Item.Cells(4).Text, "") Then
                lblMsg.Text = "Custom security settings based on Security Workgroup: " & CType(gridUser.SelectedItem.FindControl("ddGroup"), DropDownList).SelectedItem.Text
                fb_ShowCustomSettingMsg = True
                e.Item.Cells(2).BackColor = System.Drawing.Color.LightSeaGreen
            End If
        End If
    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers, so the flag reflects every privilege bind done in
    ''' this request.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If fb_ShowCustomSettingMsg = False Then
            lblMsg.Text = ""
        End If
        ' Cell 9 of the selected row is treated as a contact id. When no Contact row matches, the
        ' button shows an alert and cancels. Otherwise it navigates the parent window to the
        ' contact edit page.
        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0 Then
            Dim lsSql As String
            lsSql = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
            lsSql = gf_ExecuteQueryScalar(lsSql, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If lsSql = "" Or lsSql = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If
    End Sub

    Protected Sub chkFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub

    Private Sub fp_MakeOnlineUser()
        ' hdnUserDetailsOnline supplies four caret-separated fields, and the user id comes from
        ' the session value stored by fp_gridRowSelect. The returned text is shown as an alert,
        ' and only the user grid is rebound.
        Alert.Show(pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), CStr(Session("gridUser_SelectedUserID"))))
        bindGridUser()
    End Sub

    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim lsSQL As String
        Dim ldt As DataTable
        ' Finds the user's contact_id. When it is empty the name and email boxes are left
        ' unchanged.
        lsSQL = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"
        Dim lsContactID As String = ""
        lsContactID = gf_ExecuteQueryScalar(lsSQL, CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If lsContactID <> "" Then
            ' Reads names and the communication description for tab 1 of that contact, restricted
            ' to one fixed communication type id. Only the first returned row is used, and when no
            ' row matches the boxes keep their previous values.
            lsSQL = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A "
            lsSQL &= "ON C.contact_id = A.contact_id  INNER JOIN communications COM ON A.address_id = COM.address_id WHERE tab_number = 1 AND C.contact_id='" & Replace(lsContactID, "'", "''") & "' "
            lsSQL &= "AND communication_type_id = '00000002-0000-0000-0000-000000000000';"

            ldt = gf_GetDataTable2(CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSQL)
            If Not (ldt Is Nothing) Then
                If ldt.Rows.Count > 0 Then
                    txtFirstName.Text = ldt.Rows(0)("firstName").ToString()
                    txtLastName.Text = ldt.Rows(0)("lastName").ToString()
                    txtEmail.Text = ldt.Rows(0)("description").ToString()
                End If
            End If
        End If
    End Sub

#End Region
End Class

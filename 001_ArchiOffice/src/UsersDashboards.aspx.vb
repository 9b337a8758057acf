Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class UsersDashboards
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A new page instance is created for every request, so this flag is True throughout each
    ''' Page_Load, postbacks included, and False in control event handlers that run after Page_Load.
    ''' bindGridUser passes it on, so the same bind can behave differently depending on where it is
    ''' called from.
    ''' </summary>
    Dim bFirstLoad As Boolean = True

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the ID stored in the session does not match the current session's ID, a timeout
        ' message is written and Response.End aborts the request. No code below runs for such a
        ' request.
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False

            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' register hidden fields for window title
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' On the first request, filter values saved in the session are copied back into the filter
        ' controls. This happens before the grid is bound, so the initial bind already uses the
        ' saved filter.
        If Not IsPostBack Then
            ' Filter saved in the Session
            If Session.Item("gridUser_Filter_txtStartText") & "" <> "" Then txtStart.Text = Session.Item("gridUser_Filter_txtStartText")
            If Session.Item("gridUser_Filter_ddOrAnd") & "" <> "" Then ddOrAnd.SelectedValue = Session.Item("gridUser_Filter_ddOrAnd")
            If Session.Item("gridUser_Filter_txtContains") & "" <> "" Then txtContains.Text = Session.Item("gridUser_Filter_txtContains")
            If Session.Item("gridUser_Filter_chkActive") & "" <> "" Then chkActive.Checked = Session.Item("gridUser_Filter_chkActive")
            If Session.Item("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session.Item("gridUser_Filter_chkOnLeave")
            If Session.Item("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session.Item("gridUser_Filter_chkOnLeave")
            If Session.Item("gridUser_Filter_chkTerminated") & "" <> "" Then chkTerminated.Checked = Session.Item("gridUser_Filter_chkTerminated")
            ' An empty Guid is the value of the blank first entry that fp_fillGroupDropDown adds,
            ' so a saved empty-Guid group is not applied as a selection.
            If Session.Item("gridUser_Filter_ddFGroup") & "" <> "" Then If Session.Item("gridUser_Filter_ddFGroup") <> System.Guid.Empty.ToString Then ddFGroup.SelectedValue = Session.Item("gridUser_Filter_ddFGroup")
            If Session.Item("gridUser_Filter_chkFilter") & "" <> "" Then chkFilter.Checked = Session.Item("gridUser_Filter_chkFilter")

            ' The group table must be loaded into ViewState before fp_Refresh binds the grid.
            ' gridUser_ItemDataBound reads that table to fill each row's ddGroup list.
            Call fp_fillGroupDropDown()

            ' bindGridUser calls ToString on this entry, so it has to exist before the first bind.
            ' ViewState carries it across later postbacks.
            ViewState.Item("OrderBy") = "clc_user_name ASC"

            Call fp_Refresh()
            ' checking if atleast one group is set default
            Call fp_CheckForDefaultGroup()
            ' Users whose session says they lack preference access lose the contact button, the
            ' new-user button and the filter panel.
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divDashFilterUsers.Visible = False
            End If
        Else
            ' A postback whose event source form value is "ApplyFilter" runs the filter handler
            ' directly. It passes Nothing for sender and args, which the handler never reads.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If
        End If

        bFirstLoad = False
    End Sub

    ''' <summary>
    ''' Loads every security group, caches the table in ViewState and binds it to the filter
    ''' dropdown. A row with Guid.Empty and a blank name is inserted at position 0, so the list
    ''' starts with an empty choice.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim szSqlString As String = "SELECT [security_group_id], [name] FROM security_group;"
        ViewState.Item("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), szSqlString)

        Dim drID As DataRow
        ' dtID is the same DataTable object that was just stored in ViewState. The blank row
        ' inserted below therefore also appears in each grid row's ddGroup list bound from that
        ' cache.
        Dim dtID As DataTable = ViewState.Item("GroupDataTable")

        drID = dtID.NewRow
        drID(0) = System.Guid.Empty
        drID(1) = ""
        dtID.Rows.InsertAt(drID, 0)

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()
    End Sub

    'Checks whether default group is selected for the security group
    Public Sub fp_CheckForDefaultGroup()
        Dim CountDefaultGroup As String
        'check whether at least one security group is made default
        CountDefaultGroup = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        CountDefaultGroup = gf_ExecuteQueryScalar(CountDefaultGroup, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If CountDefaultGroup = "" Or CountDefaultGroup = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If
    End Sub

    ''' <summary>
    ''' Returns False for DBNull or for any value that cannot be converted to Boolean, since the
    ''' cast exception is caught. Otherwise it returns the converted value. For example, DBNull
    ''' gives False, "abc" throws and gives False, and 1 gives True.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                ff_IsNull = CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All filtering and sorting is delegated to the shared helper. The helper receives the filter
    ''' controls, the first-load flag and the sort expression kept in ViewState, which must already
    ''' be set.
    ''' </summary>
    Protected Sub bindGridUser()
        pref_User_functions.bindGridUser(gridUser,
                                        chkFilter,
                                        txtStart,
                                        txtContains,
                                        ddOrAnd,
                                        chkActive,
                                        chkOnLeave,
                                        chkTerminated,
                                        ddFGroup,
                                        bFirstLoad,
                                        ViewState.Item("OrderBy").ToString)
    End Sub

#Region "Grid gridUser"
    ''' <summary>
    ''' The helper performs the delete. The grid and profile are refreshed only when it returns 1;
    ''' any other return value leaves the page as it was.
    ''' </summary>
    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        Dim returnValue As Integer
        returnValue = pref_User_functions.gridUser_DeleteCommand(e)

        If returnValue = 1 Then
            Call fp_Refresh()
        End If
    End Sub

    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        '**********************************************************************
        ' VARIABLE DECLARATION
        '**********************************************************************
        Dim iLoopCounter As Integer
        Dim imgSort As System.Web.UI.WebControls.Image
        Dim szToolTip As String
        '**********************************************************************
        For iLoopCounter = 0 To gridUser.Columns.Count - 1
            szToolTip = "Sort by " & gridUser.Columns(iLoopCounter).HeaderText
            e.Item.Cells(iLoopCounter).ToolTip = szToolTip
        Next iLoopCounter

        If e.Item.ItemType = ListItemType.Item Or
         e.Item.ItemType = ListItemType.AlternatingItem Or
         e.Item.ItemType = ListItemType.SelectedItem Then

            ' Only data rows get a group dropdown. It is bound to the group table cached in
            ' ViewState, so that table must have been loaded earlier in the page's lifetime.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()

            ' Cells(1) holds the row's group ID. After DataBind, setting SelectedValue to an ID
            ' that is not in the cached list throws, so every user's group must be among the
            ' loaded groups or be the empty Guid.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

        End If
    End Sub

    ''' <summary>
    ''' Cells(0) of the selected row holds the user ID. It is kept in the session together with the
    ''' row index, stored in ViewState, and used to reload the profile section.
    ''' </summary>
    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        Session.Item("gridUser_SelectedIndex") = gridUser.SelectedIndex
        Session.Item("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text

        Call fp_FillControls(gridUser.SelectedItem.Cells(0).Text)
        ViewState.Item("user_id") = gridUser.SelectedItem.Cells(0).Text
    End Sub

#End Region

#Region "Insert New User"

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Dim sErrorMessage As String

        ' hdnUserDetails carries the new user's fields separated by "^". An empty string from the
        ' validator means the input passed.
        sErrorMessage = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)

        If sErrorMessage = "" Then
            ' The value must contain at least four "^"-separated parts, or the indexing throws.
            ' For example, "a^b^c^d" passes "a", "b", "c" and "d" in that order.
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            Call fp_Refresh()
        Else
            Call Alert.Show(sErrorMessage)
        End If
    End Sub

#End Region

#Region "Filter"

    Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        Call fp_Refresh()
    End Sub

    ''' <summary>
    ''' Rebinds the user grid and, only when it has rows, refreshes its selection state and reloads
    ''' the profile section. fp_FillControls reads gridUser.SelectedItem, so a row must be selected
    ''' once gp_gridUserRefresh has run. With an empty grid, the profile controls keep their
    ''' previous contents.
    ''' </summary>
    Protected Sub fp_Refresh()
        Call bindGridUser()
        If gridUser.Items.Count > 0 Then
            Call gp_gridUserRefresh(gridUser)
            Call fp_FillControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' PreRender runs after all event handlers, so the click script uses the final selection.
    ''' Cells(9) supplies the contact ID that is appended to the ContactEdit URL. The script
    ''' navigates the parent window and returns false so the button does not post back.
    ''' </summary>
    Private Sub UsersDashBoards_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If gridUser.SelectedIndex <> -1 Then
            If gridUser.Items.Count <> 0 Then
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If
    End Sub

#Region "Profile Info"

    ''' <summary>
    ''' Fills the default-home dropdown with the homes of user pID for the session's client, putting
    ''' "*" in front of system homes. Single quotes in pID are doubled before it is placed in the
    ''' SQL text. The label and both sub-grids read gridUser.SelectedItem, not pID, so callers pass
    ''' the selected row's ID.
    ''' </summary>
    Protected Sub fp_FillControls(ByVal pID As String)
        Dim mySQLString As String
        mySQLString = "SELECT DISTINCT(h.home_id) AS home_id, (CASE WHEN flag_system = 1 THEN '*' + h.home_name ELSE h.home_name END) AS home_name " &
                       "FROM home h WHERE h.ol_client_id = " & Session.Item("gs_ol_client") &
                       " AND h.user_id = '" & pID.Replace("'", "''") & "';"

        Dim dtHomeDefault As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), mySQLString)
        ddHomeDefault.DataTextField = "home_name"
        ddHomeDefault.DataValueField = "home_id"
        ddHomeDefault.DataSource = dtHomeDefault
        ddHomeDefault.DataBind()
        ' The saved home_screen_id is selected when one exists. The empty Catch swallows any
        ' failure, including an ID missing from the list, and the dropdown then keeps its default
        ' first item.
        Try
            mySQLString = "SELECT home_screen_id FROM user_table WHERE user_id ='" & pID.Replace("'", "''") & "';"
            mySQLString = gf_ExecuteQueryScalar(mySQLString, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If mySQLString <> "" Then
                ddHomeDefault.SelectedValue = mySQLString
            End If
        Catch ex As Exception

        End Try

        lblUserName.Text = gridUser.SelectedItem.Cells(4).Text
        btnGoToContact.ToolTip = "Go to the contact record of " & lblUserName.Text

        'Bind Chart category grid
        Call fp_bindChartCategoryGrid()
        'Bind Portal Homes grid
        Call fp_bindHomePortalsGrid()
    End Sub

    ''' <summary>
    ''' bind chart category grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_bindChartCategoryGrid()
        Dim szSqlstring As String

        szSqlstring = " Select [chart_categories].[chart_category_id]"
        ' System categories get a "*" prefix only when the name does not already start with one.
        ' For example, "Sales" becomes "*Sales", and "*Sales" stays "*Sales".
        szSqlstring += ",(CASE WHEN flag_system = 1 and LEFT(name,1) <> '*' THEN '*' + name ELSE name END) as name"
        szSqlstring += ",[sort_order]"
        szSqlstring += ",[shuffle]"
        szSqlstring += ",[chart_categories].[ol_client_id]"
        szSqlstring += ",[flag_system]"
        szSqlstring += ",(CASE WHEN user_id IS NULL THEN 0 ELSE 1 END) as flag_active"
        szSqlstring += " FROM [chart_categories] "
        szSqlstring += " LEFT JOIN (SELECT chart_category_id, user_id FROM [user_chart_categories] WHERE [user_id]='" & gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "') AS user_chart_categories " &
                        " ON [chart_categories].[chart_category_id] = [user_chart_categories].[chart_category_id]"
        szSqlstring += " WHERE [user_id]='" & gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "' or [user_id] IS NULL"

        Dim tmpDatatable As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), szSqlstring)
        gridChartCategory.DataSource = tmpDatatable
        gridChartCategory.DataBind()
    End Sub

    ''' <summary>
    ''' bind portal homes grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_bindHomePortalsGrid()
        Dim szSqlstring As String

        szSqlstring = " Select [home_master_items].[home_master_item_id]"
        szSqlstring += ",[sort_order]"
        szSqlstring += ",[shuffle]"
        szSqlstring += ",[item_type]"
        szSqlstring += ",[description]"
        szSqlstring += ",(CASE WHEN user_id IS NULL THEN 0 ELSE 1 END) as flag_active"
        szSqlstring += " FROM [home_master_items] "
        szSqlstring += " LEFT JOIN (SELECT home_master_item_id, user_id FROM [user_home_master_items] WHERE [user_id]='" & gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "') AS user_home_master_items " &
                        " ON [home_master_items].[home_master_item_id] = [user_home_master_items].[home_master_item_id]"
        szSqlstring += " WHERE [user_id]='" & gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "' or [user_id] IS NULL"

        Dim tmpDatatable As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), szSqlstring)
        gridHomePortals.DataSource = tmpDatatable
        gridHomePortals.DataBind()
    End Sub

    ''' <summary>
    ''' launches popup for default home screens for users
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdDefault_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDefault.Click
        ' Nothing happens without a selected user. Otherwise a popup window opens with the
        ' selected user's ID in the query string. The "MyWin" key means the block is registered
        ' once per render.
        If gridUser.SelectedIndex <> -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(UsersDashboards), "MyWin", "<script language=Javascript>var Nwnd=window.open('UsersDashBoardsDefault.aspx?UserID=" & gridUser.SelectedItem.Cells(0).Text & "','Setup_Selected_Users_Home_Screens','status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');Nwnd.focus();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Cells(0) holds the category ID, which is parsed as a Guid for the delete before the grid is
    ''' rebound.
    ''' </summary>
    Private Sub gridChartCategory_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridChartCategory.DeleteCommand
        Dim tmpChartCategories As New chart_categories
        tmpChartCategories.Delete_chart_categories(System.Guid.Parse(e.Item.Cells(0).Text))
        Call fp_bindChartCategoryGrid()
    End Sub

    ''' <summary>
    ''' The footer's Insert command creates a category with a new Guid, the footer text as its name,
    ''' sort_order 0 and the session's client ID. The grid is then rebound so the new row appears.
    ''' </summary>
    Private Sub gridChartCategory_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles gridChartCategory.ItemCommand
        If e.CommandName = "Insert" Then
            Dim tmpChartCategories As New chart_categories
            tmpChartCategories.chart_category_id = System.Guid.NewGuid
            tmpChartCategories.name = CType(e.Item.FindControl("txtFooterChartCategory"), TextBox).Text
            tmpChartCategories.sort_order = 0
            tmpChartCategories.ol_client_id = Session.Item("gs_ol_client")
            tmpChartCategories.Insert_chart_categories()
            Call fp_bindChartCategoryGrid()
        End If
    End Sub

    Private Sub gridChartCategory_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridChartCategory.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or
         e.Item.ItemType = ListItemType.AlternatingItem Or
         e.Item.ItemType = ListItemType.SelectedItem Then
            ' When Cells(1) shows "1", the row's name box becomes read-only and its delete button
            ' is hidden.
            If (e.Item.Cells(1).Text & "") = "1" Then
                CType(e.Item.Cells(2).FindControl("txtChartCategory"), TextBox).ReadOnly = True
                CType(e.Item.Cells(2).FindControl("lnkChartCategoryDelete"), ImageButton).Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the edited name first and then syncs the user link from the chkActive box. If checked,
    ''' a link row with a fresh Guid is inserted for the selected user. If unchecked, the link is
    ''' deleted by category ID and user ID. The grid is rebound afterwards.
    ''' </summary>
    Private Sub gridChartCategory_UpdateCommand(source As Object, e As DataGridCommandEventArgs) Handles gridChartCategory.UpdateCommand
        Dim tmpChartCategories As New chart_categories
        tmpChartCategories.name = CType(e.Item.FindControl("txtChartCategory"), TextBox).Text
        tmpChartCategories.Update_chart_categories(System.Guid.Parse(e.Item.Cells(0).Text))

        'Update useractive chart categories
        Dim tmpUserActiveChartCategory As New user_chart_categories
        If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = True Then
            'Add chart category to user Active chart categories
            tmpUserActiveChartCategory.user_chart_categorie_id = System.Guid.NewGuid
            tmpUserActiveChartCategory.ol_client_id = Session.Item("gs_ol_client")
            tmpUserActiveChartCategory.user_id = System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
            tmpUserActiveChartCategory.chart_category_id = System.Guid.Parse(e.Item.Cells(0).Text)
            tmpUserActiveChartCategory.Insert_user_chart_categories()
        Else
            'Remove from user active chart category
            tmpUserActiveChartCategory.Delete_user_chart_categories_by_chart_category_id(System.Guid.Parse(e.Item.Cells(0).Text), System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
        End If

        Call fp_bindChartCategoryGrid()
    End Sub

    ''' <summary>
    ''' Sets a default home screen for selected user
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub cmdSaveHomeDefault_Click1(sender As Object, e As EventArgs) Handles cmdSaveHomeDefault.Click
        ' With a blank selection, home_screen_id is left unset on the new users object before
        ' Update_users runs for the selected user. The client-side message is then shown.
        Dim myUser As New users
        If ddHomeDefault.SelectedValue <> "" Then
            myUser.home_screen_id = System.Guid.Parse(ddHomeDefault.SelectedValue)
        End If
        Call myUser.Update_users(System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    ''' <summary>
    ''' If chkActive is checked, a link between the selected user and this item is inserted with a
    ''' fresh Guid. If unchecked, the delete helper is called with the item ID from Cells(0). The
    ''' grid is rebound afterwards.
    ''' </summary>
    Private Sub gridHomePortals_UpdateCommand(source As Object, e As DataGridCommandEventArgs) Handles gridHomePortals.UpdateCommand
        'Update useractive home portals
        Dim tmpUserActiveHomePortals As New user_home_master_item
        If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = True Then
            'Add home portals to user Active home portals
            tmpUserActiveHomePortals.user_home_master_item_id = System.Guid.NewGuid
            tmpUserActiveHomePortals.ol_client_id = Session.Item("gs_ol_client")
            tmpUserActiveHomePortals.user_id = System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
            tmpUserActiveHomePortals.home_master_item_id = System.Guid.Parse(e.Item.Cells(0).Text)
            tmpUserActiveHomePortals.Insert_user_home_master_items()
        Else
            'Remove from user active home portals
            tmpUserActiveHomePortals.Delete_user_home_master_items_by_home_master_item_id(System.Guid.Parse(e.Item.Cells(0).Text))
        End If

        Call fp_bindHomePortalsGrid()
    End Sub

#End Region

End Class

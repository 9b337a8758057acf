' Lets a user pick a person from a filtered user grid and view or edit that person's per-report
' permissions within a chosen report category. On first load, Page_Load restores the saved filter
' settings from Session and fills both drop-downs. It caches the security groups in ViewState,
' sets the default sort and calls fp_Refresh, which binds the user grid and then the report grid
' for the selected row. Later postbacks are dispatched by the command name that client script
' posts as the event source. fb_ShowCustomSettingMsg is set while report rows bind and read in
' PreRender. The save path compares each report's checkbox with its stored and group values to
' decide is_custom.
#Region " Namespaces "
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security.Cryptography
Imports System.Web.Services

Imports System.Web.Script.Serialization
#End Region

Public Class UsersReports
    Inherits System.Web.UI.Page

#Region " Page Controls Declaration "

    ''' <summary>
    ''' Set by gridReport_ItemDataBound when any report row differs from its group setting, and read
    ''' in PreRender to keep lblMsg. A new page instance is created for each request, so it starts
    ''' False every time.
    ''' </summary>
    Private fb_ShowCustomSettingMsg As Boolean = False

#End Region

#Region " Events "

#Region " Event Page_Load "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A mismatch means the session stored under "ID" does not belong to the current session.
        ' Response.End stops the page, so nothing below runs on an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Put user code to initialize the page here

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then

            ' The setting is read as a string with default "0", so a missing setting gives False.
            ViewState("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))

            ' Concatenating with "" turns a missing Session key into an empty string, so only
            ' filters saved earlier are restored.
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
                ' The empty GUID is the value of the blank first entry added in
                ' fp_fillGroupDropDown, so it is not restored as a selection.
                If Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then
                    ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
                End If
            End If
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = Session("gridUser_Filter_chkFilter")
            End If

            fp_fillDropDown()


            fp_fillGroupDropDown()
            ' Must be set before fp_Refresh, because bindGridUser calls
            ' ViewState("OrderBy").ToString.
            ViewState("OrderBy") = "clc_user_name ASC"

            fp_Refresh()
            fp_CheckForDefaultGroup()



        Else
            ' Client script posts one of these command names as the event source. Each value runs
            ' exactly one handler.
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

        ' HOST mode shows the online-user controls. gridUser row selection also fills them only in
        ' this mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
            btnAddOnlineUser.Visible = True : divEmail.Visible = True
        End If

        'page-view log
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Reports:UsersReports", "")
        End If

    End Sub

#End Region


    Protected Sub fp_fillDropDown()
        Dim ls_sql As String
        ls_sql = "Select [report_category_id], [name] FROM [report_category];"
        ddType.DataTextField = "name"
        ddType.DataValueField = "report_category_id"
        ddType.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
        ddType.DataBind()
    End Sub

    Protected Sub fp_fillGroupDropDown()
        Dim ls_sql As String
        ls_sql = "SELECT [security_group_id], [name] FROM security_group;"
        ' Cached in ViewState so that gridUser_ItemDataBound can bind each row's ddGroup on later
        ' postbacks without querying again.
        ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
        Dim ld_GroupDataTable As DataTable
        ld_GroupDataTable = ViewState("GroupDataTable")
        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()

        ' The blank entry with the empty GUID value stands for "no group filter" and is skipped
        ' when the filter is restored.
        Dim ls_Item As New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, ls_Item)

    End Sub

    Protected Sub bindGridUser()
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString)
    End Sub

    ''' <summary>
    ''' Both parameters come from cells 0 and 1 of the selected user row. The method also reads
    ''' gridUser.SelectedItem directly, so it needs a selected row.
    ''' </summary>
    Protected Sub bindReportGrid(Optional ByVal pUserId As String = "", Optional ByVal pSecGroupId As String = "")

        Dim ls_sql As String
        Dim ls_sql_a As String

        ' HOST mode excludes three fixed report ids. Any other mode only excludes the empty GUID.
        If Session("Mode").ToString.ToUpper() = "HOST" Then
            ls_sql_a = "NOT IN ('00000081-0000-0000-0000-000000000000', '00000019-0000-0000-0000-000000000000', '0000000f-0000-0000-0000-000000000000')"
        Else
            ls_sql_a = " <> '00000000-0000-0000-0000-000000000000' "
        End If

        ls_sql = "SELECT  USR.users_security_report_id, USR.is_allowed, USR.is_custom, R.name,  SGP.is_allowed AS group_is_allowed  "

        ls_sql = ls_sql & "FROM user_security_report USR INNER JOIN report R ON USR.report_id  = R.report_id   "
        ls_sql = ls_sql & "INNER JOIN security_group_report SGP "
        ls_sql = ls_sql & "ON R.report_id  = SGP.report_id  WHERE "

        ls_sql = ls_sql & "R.Report_id <> '00000012-0000-0000-0000-000000000000' AND "

        ls_sql = ls_sql & "R.Report_id " & ls_sql_a & " And "
        ' Each value placed in the SQL text has its apostrophes doubled so that it stays inside
        ' its quoted literal.
        ls_sql = ls_sql & "R.report_category_id  = '" & Replace(ddType.SelectedValue, "'", "''") & "'"
        ls_sql = ls_sql & "AND USR.user_id = '" & Replace(pUserId, "'", "''") & "' "
        ls_sql = ls_sql & "AND SGP.security_group_id = '" & Replace(pSecGroupId, "'", "''") & "' ORDER BY R.name"

        Dim ld_table As DataTable
        ld_table = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

        ' In HOST mode, reports whose name (column 3) starts with "AVERY" in any case are dropped.
        ' For example, "Avery 5160" is removed.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            Dim dataRow As DataRow

            ' Select() returns a separate array of rows, so deleting rows during the loop does not
            ' disturb it. AcceptChanges then removes the deleted rows before binding.
            For Each dataRow In ld_table.Select
                If dataRow.Item(3).ToString.ToUpper.StartsWith("AVERY") Then
                    dataRow.Delete()
                End If
            Next
            ld_table.AcceptChanges()
        End If

        gridReport.DataSource = ld_table
        gridReport.DataBind()

        lblReports.Text = "Reports: " & gridUser.SelectedItem.Cells(10).Text

        btnGoToContact.ToolTip = "Go to the Contact Record of " & gridUser.SelectedItem.Cells(10).Text

        'IS CONTACT LINKED
        If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
            hdnIsLinked.Value = True
        Else
            hdnIsLinked.Value = False
        End If

    End Sub

    Public Sub fp_CheckForDefaultGroup()
        Dim ls_sql As String

        ' hdnSecChk ends up True when the count is empty or 0, that is, when no security group is
        ' marked as default.
        ls_sql = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"

        ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If ls_sql = "" Or ls_sql = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If

    End Sub

    ''' <summary>
    ''' Returns False for DBNull and for any value that CBool cannot convert, for example "abc".
    ''' Otherwise it returns the converted value.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CBool(objParam)
            End If
        Catch e As Exception
            Return False
        End Try
    End Function

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is rebound only when the shared helper returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If
    End Sub

    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridUser.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(3).ToolTip = "License"
        End If

        ' Each data row gets its own group drop-down, bound to the cached table and set to the
        ' group id held in cell 1.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then


            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()

            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

            ' Clicking cell 4 or 5 calls client-side fp_SelRow with the zero-based row index. That
            ' function can post back SELECTROW.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" + e.Item.ItemIndex.ToString() + ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" + e.Item.ItemIndex.ToString() + ")")
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")

            ' FindControl on a cell searches the row's naming container, so this finds the same
            ' ddGroup as above. Changing it marks the row as edited.
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")

        End If

    End Sub

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect()
    End Sub

    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")

        ' For "Row", hdnSelRowId holds caret-separated fields: field 0 is the user id and field 2
        ' is a one-based row number. For example, "abc^x^3" selects index 2.
        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                Dim la_RowDetail As String() = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = la_RowDetail(0)
                gridUser.SelectedIndex = Convert.ToInt32(la_RowDetail(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If


        ' Both paths leave a selected row, whose user and group ids drive the report grid.
        bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub

    Private Sub gridReport_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridReport.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            ' Cells 4 and 5 hold the user's value and the group's value for the report. When they
            ' differ, the row is tinted and the custom-settings message is kept.
            If (e.Item.Cells(5).Text & "") <> (e.Item.Cells(4).Text & "") Then
                lblMsg.Text = "Custom security settings based on Security Workgroup: " + CType(gridUser.SelectedItem.FindControl("ddGroup"), DropDownList).SelectedItem.Text
                fb_ShowCustomSettingMsg = True
                e.Item.Cells(2).BackColor = System.Drawing.Color.LightSeaGreen
            End If

        End If

    End Sub

    Private Sub UsersReports_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        If fb_ShowCustomSettingMsg = False Then
            lblMsg.Text = ""
        End If


        ' Sets the contact button to either navigate or alert, based on whether the id in cell 9
        ' exists in Contact.
        If gridUser.SelectedIndex <> -1 Then
            If gridUser.Items.Count > 0 Then

                Dim ls_sql As String

                ls_sql = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"

                ls_sql = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                If ls_sql = "" Or ls_sql = "0" Then
                    btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
                Else
                    btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
                End If
            End If
        End If

    End Sub

    Private Sub fp_Refresh()

        bindGridUser()


        If gridUser.Items.Count > 0 Then

            gp_gridUserRefresh(gridUser)

            ' bindReportGrid reads SelectedItem, so this relies on a row being selected after
            ' gp_gridUserRefresh.
            bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)

            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If

        End If

    End Sub

#Region " Event ChkFilter_CheckedChanged "

    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()

    End Sub

#End Region


    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click

        Dim ls_ErrorMessage As String

        ' hdnUserDetails holds four caret-separated fields. They are passed in order to InsertUser
        ' only when validation returns an empty message.
        ls_ErrorMessage = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)

        If ls_ErrorMessage = "" Then
            Call pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))

            fp_Refresh()

        Else
            Alert.Show(ls_ErrorMessage)
        End If

    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_Save_user_security_report()
        ' Same save as cmdSave, followed by a client-side success message.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        fp_Save_user_security_report()

    End Sub

    Protected Sub fp_Save_user_security_report()
        ' Pending user-grid edits, such as group or license changes, are saved first. The flag is
        ' then reset so that they are not written again.
        If hdngridUserUpdated.Value Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If

        Dim o_user_security_report As New user_security_report
        Dim li_Row As Integer
        For li_Row = 0 To gridReport.Items.Count - 1
            ' CInt turns Checked into -1 (checked) or 0 (unchecked), and this text is compared
            ' with the stored value in cell 4. Only rows whose text differs are written.
            If (gridReport.Items(li_Row).Cells(4).Text & "") <> CInt(CType(gridReport.Items(li_Row).FindControl("chkAllowed"), CheckBox).Checked).ToString Then

                ' Math.Abs maps -1 to 1, so is_allowed is stored as 0 or 1.
                o_user_security_report.is_allowed = Math.Abs(CInt(CType(gridReport.Items(li_Row).FindControl("chkAllowed"), CheckBox).Checked))

                ' A row is marked custom when the new value differs from the group's value in cell
                ' 5. For example, if the group allows (1) and the checkbox is cleared (0),
                ' is_custom becomes 1.
                If (gridReport.Items(li_Row).Cells(5).Text & "") <> o_user_security_report.is_allowed & "" Then
                    o_user_security_report.is_custom = 1
                Else
                    o_user_security_report.is_custom = 0
                End If

                o_user_security_report.Update(Guid.Parse(gridReport.Items(li_Row).Cells(0).Text))

            End If
        Next
        ' Rebinding shows the stored values and refreshes the cell-4 and cell-5 text that the next
        ' save compares against.
        bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
    End Sub

    Private Sub ddType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' Without a selected user there are no ids to query, so the category change is ignored.
        If gridUser.SelectedIndex <> -1 Then
            bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        End If
    End Sub

    Private Sub fp_MakeOnlineUser()
        Dim ls_Error As String
        ' Four caret-separated fields from hdnUserDetailsOnline, plus the user id saved in Session
        ' at row selection.
        ls_Error = pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), Session("gridUser_SelectedUserID"))

        ' The returned message is shown whether it reports success or an error.
        Alert.Show(ls_Error)

        bindGridUser()
        Return

    End Sub

    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim ls_sql As String
        Dim ls_result As String

        ' The user's linked contact id is looked up first. An empty result leaves the online
        ' textboxes unchanged.
        ls_sql = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"

        ls_result = ""

        ls_result = gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If ls_result <> "" Then
            ' Takes names and the communication description from tab 1 of the contact, limited to
            ' one communication type. Only the first matching row is used.
            ls_sql = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id  INNER JOIN communications COM ON A.address_id = COM.address_id WHERE tab_number = 1 AND C.contact_id='" & Replace(ls_result, "'", "''") & "' AND communication_type_id = '00000002-0000-0000-0000-000000000000';"

            Dim ltb_EmailAddress As DataTable

            ltb_EmailAddress = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

            If Not ltb_EmailAddress Is Nothing Then
                If ltb_EmailAddress.Rows.Count > 0 Then
                    txtFirstName.Text = ltb_EmailAddress.Rows(0).Item("firstName").ToString
                    txtLastName.Text = ltb_EmailAddress.Rows(0).Item("lastName").ToString
                    txtEmail.Text = ltb_EmailAddress.Rows(0).Item("description").ToString

                End If
            End If
        End If

    End Sub


#End Region

End Class

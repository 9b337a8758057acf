Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.Alert
Imports ArchiOffice.JS
Imports ArchiOffice.CLofts
Imports ArchiOffice.pref_User_functions

''' <summary>
''' Code-behind for the HR users page. The grid of users drives everything else on the page:
''' selecting a row fills the HR, logon and online-user panels, and the save and photo handlers
''' write back for whichever grid row is currently selected.
''' </summary>
Public Class UsersHR
    Inherits Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnCurrentDate As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnAddOnlineUser As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnGoToContact As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnNew As Global.System.Web.UI.WebControls.Image
    Protected WithEvents gridUser As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents divHRUsers As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chkFilter As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtStart As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtContains As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddFGroup As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOnLeave As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkTerminated As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddOrAnd As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgPicture As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblHRDetails As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAge As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblUserName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNumber As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSSN As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtBDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSSN As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBirthDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPhoto As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBio As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtComments As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBio As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblComments As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdAddPhoto As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdDeletePhoto As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdShowLogonPanel As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lbLogon As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the user_hr_id of the loaded HR record, or is empty when the selected user has none
    ''' yet. The save and photo handlers use it to decide between an insert and an update.
    ''' </summary>
    Protected WithEvents txtUserHRID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents divUserAdd As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlAddUser As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUserName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtInital As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLoginName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPassword As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDone As Global.System.Web.UI.WebControls.Button
    Protected WithEvents divEmail As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtFirstName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLastName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents rexpvEmail As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ddUserType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnEmailCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnEmailSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents divPnlLogon As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtUserNamePnl As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLogonPnl As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPasswordPnl As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtInitialsPnl As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddSecurityGroupPnl As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnOKPnl As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelPnl As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Set by fp_CheckForDefaultGroup: True when no security group is flagged as default, False
    ''' otherwise.
    ''' </summary>
    Protected WithEvents hdnSecChk As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds four "^"-separated fields for a new user. btnDone_Click validates them and passes them
    ''' in order to InsertUser.
    ''' </summary>
    Protected WithEvents hdnUserDetails As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds "^"-separated row data posted with the SELECTROW event. Part 0 is the user id and part
    ''' 2 is the 1-based row number.
    ''' </summary>
    Protected WithEvents hdnSelRowId As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds a boolean string. When it is True, cmdSave_Click first pushes the grid's group and
    ''' license edits through gridUserUpdate, then resets it to False.
    ''' </summary>
    Protected WithEvents hdngridUserUpdated As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnBufferState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsLinked As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds four "^"-separated fields that fp_MakeOnlineUser passes to gf_MakeOnlineUser.
    ''' </summary>
    Protected WithEvents hdnUserDetailsOnline As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPasswordStrengthResult As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPasswordStrengthResultPnl As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlAddPicture As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents fuPicture As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents cmdAddPicture As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancelPicture As Global.System.Web.UI.WebControls.Button

#Region "PageLoad, Public Function and Sub"
    ''' <summary>
    ''' Runs on every request. It stops with the expiry message when the stored session ID no longer
    ''' matches, handles custom postback events, and on the first load restores the saved filters,
    ''' binds the grid and applies the reduced view for users without preference access.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'V max 13.0.41.2
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'V.3.0.56.2
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)

        'V.3.0.56.0
        'Add mode to UserAdd page. This is for the Available licensed user counts in UsersHR.aspx
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'V.3.0.48.7 on 01-01-2013 for Date related BUG 
        hdnCurrentDate.Value = Format(Date.Now, "dd/MM/yyyy")

        ' The client posts "SELECTROW" as the event source after writing hdnSelRowId. The row is
        ' selected here, before the later load steps run.
        If Request.Form(postEventSourceID) = "SELECTROW" Then
            fp_gridRowSelect("Row")
        End If

        'V.3.0.43.2
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'V.3.0.57.1 :
        gp_AddGlobalClientVar(Me.Page)

        ' The first load restores the filter controls from Session keys. The grid is then bound
        ' with those filters, so the user sees the same list they left.
        If Not IsPostBack Then

            'V.3.0.46.1
            ViewState("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))

            'start V.3.0.51.2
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
            ' Guid.Empty is the value of the blank first item of ddFGroup, meaning no group
            ' filter. It is skipped here because the drop-down's items are only added further down
            ' by fp_fillGroupDropDown.
            If Session("gridUser_Filter_ddFGroup") & "" <> "" Then
                If Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then
                    ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
                End If
            End If
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = CBool(Session("gridUser_Filter_chkFilter"))
            End If
            'end V.3.0.51.2

            'V.3.0.46.1
            fp_fillGroupDropDown()
            ' Sets the default sort that bindGridUser passes on each time it rebinds.
            ViewState("OrderBy") = "clc_user_name ASC"

            'V.3.0.46.5
            fp_Refresh()

            fp_CheckForDefaultGroup()

            'V.3.0.47.6 on 16-08-2013
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                'start V.3.0.55.2
                divHRUsers.Visible = False
                cmdShowLogonPanel.Visible = False
                lbLogon.Visible = False
                'end V.3.0.55.2
                txtNumber.Enabled = False
                txtSSN.Enabled = False
                txtSDate.Enabled = False
                txtAge.Enabled = False
                ddStatus.Enabled = False
                'start V.3.0.51.4
                txtEDate.Style.Add("display", "none")
                lblEDate.Style.Add("display", "none")
                lblBio.Style.Add("display", "none")
                txtBio.Style.Add("display", "none")
                lblComments.Style.Add("display", "none")
                txtComments.Style.Add("display", "none")
                'end V.3.0.51.4

            End If

            ' Records the status shown after loading. cmdSave_Click compares it with the current
            ' value to detect a status change and update project memberships.
            ViewState("ddstatusValue") = ddStatus.Text

        Else

            ' The client can post "ApplyFilter" to rebuild the grid without the checkbox's own
            ' change event firing.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then chkFilter_CheckedChanged(Nothing, Nothing)

            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then
                fp_MakeOnlineUser()
            End If
        End If

        ' In HOST mode, the online-user button and the email panel are shown, and the owner flag
        ' is exposed to client script.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", System.Web.HttpContext.Current.Session("IsOwner"))
            btnAddOnlineUser.Visible = True : divEmail.Visible = True
        End If

        'V.3.0.55.1
        AOCulture.gf_AddDateFormatInfo(Me)

        'V.3.0.55.1
        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtSDate, txtEDate, txtBDate)

        'V.3.0.48.6
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "HR:UsersHR", "")
        End If

    End Sub

    ''' <summary>
    ''' Computes whole years by dividing elapsed days by 365.25 and rounding down. For example, 8764
    ''' days / 365.25 = 23.99, giving 23. A box that does not parse as a date clears the age
    ''' instead.
    ''' </summary>
    Public Sub fp_calculateAge()
        Dim objBirthDate As Date
        If IsDate(txtBDate.Text) Then
            objBirthDate = txtBDate.Text
        Else
            txtAge.Text = ""
            Exit Sub
        End If
        txtAge.Text = Math.Floor(Date.Today.Subtract(objBirthDate).TotalDays / 365.25).ToString()
    End Sub

    ''' <summary>
    ''' Loads all security groups once and keeps the table in ViewState. It then binds both the
    ''' filter drop-down and the logon panel's group list to it.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        'V.3.0.46.4
        Dim lstrSql As String
        Dim ldtGroup As DataTable
        lstrSql = "SELECT [security_group_id], [name] FROM security_group;"

        'V.3.0.46.4
        ViewState("GroupDataTable") = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), lstrSql)

        'V.3.0.46.4
        ldtGroup = ViewState("GroupDataTable")

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()
        ' Only the filter list gets this blank Guid.Empty entry at position 0, meaning "any
        ' group". The panel list has no blank choice.
        Dim objListItem As New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, objListItem)

        ddSecurityGroupPnl.DataTextField = "name"
        ddSecurityGroupPnl.DataValueField = "security_group_id"
        ddSecurityGroupPnl.DataSource = ViewState("GroupDataTable")
        ddSecurityGroupPnl.DataBind()


    End Sub

    ''' <summary>
    ''' Counts groups flagged as default. An empty or zero result sets hdnSecChk to True so client
    ''' script can react to the missing default.
    ''' </summary>
    Sub fp_CheckForDefaultGroup()

        Dim lstrSql As String
        lstrSql = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        lstrSql = gf_ExecuteQueryScalar(lstrSql, System.Web.HttpContext.Current.Session("cnGlobal"))
        If lstrSql = "" Or lstrSql = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If


    End Sub

    ''' <summary>
    ''' Converts a database value to Boolean. DBNull and any value CBool rejects, such as "abc",
    ''' both give False instead of throwing.
    ''' </summary>
    Function ff_IsNull(objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CBool(objParam)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the shared binder with every filter control and the current ViewState sort. The
    ''' False argument is passed as a fixed flag.
    ''' </summary>
    Protected Sub bindGridUser()
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString())
    End Sub


    Private Sub gridUser_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
    Handles gridUser.DeleteCommand

        ' The grid is rebound only when the shared delete handler returns 1. Any other result
        ' leaves the grid and panels as they were.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then fp_Refresh()

    End Sub

    ''' <summary>
    ''' Decorates each row as it binds. It fills the row's group list from the cached table and
    ''' selects the group id from cell 1, locks the row when preference access is off, and wires
    ''' client handlers for selection and change tracking.
    ''' </summary>
    Private Sub gridUser_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            ' The license column header gets a tooltip because cell 3 holds the per-row license
            ' checkbox.
            e.Item.Cells(3).ToolTip = "License"
        End If

        If (e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.SelectedItem) Then
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()
            ' Cell 1 carries the user's group id as text. If that id is not in the cached group
            ' table, setting SelectedValue raises an exception.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text
            If System.Web.HttpContext.Current.Session("AccessPreferences") = False Then
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If
            'end V.3.0.47.6 on 16-08-2013
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")

            ' Editing the license cell or the group list marks the row as changed on the client.
            ' This feeds hdngridUserUpdated, which cmdSave_Click checks.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If

    End Sub

    Private Sub gridUser_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect()
    End Sub


    ''' <summary>
    ''' Handles selection from either the grid's own event or the client SELECTROW post, records the
    ''' chosen row in Session, and refills the detail panels.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional flag As String = "N")

        If flag = "Row" Then
            If hdnSelRowId.Value IsNot Nothing Then
                ' Example: "abc^x^3" makes the user id "abc" and SelectedIndex 2, because part 2
                ' is 1-based. The value must have at least three parts, or the index read fails.
                Dim arrData As String() = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = arrData(0)
                gridUser.SelectedIndex = Convert.ToInt32(arrData(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            ' With the default flag, the grid has already changed its selection, so the index and
            ' user id are read back from it.
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = CType(gridUser.SelectedItem.Cells(0).Text, String)
        End If

        fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If

        ' Resets the status baseline so a later save only sees changes made after this selection.
        ViewState("ddstatusValue") = ddStatus.Text

    End Sub


    ''' <summary>
    ''' Loads the HR record and the logon details of the given user into the panels. Cells of the
    ''' selected grid row supply the display name, the status and the linked flag, so a row must be
    ''' selected.
    ''' </summary>
    Public Sub fp_fillControls(pUserID As String)
        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        txtUserNamePnl.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text

        Dim lstrsql As String
        Dim ldt As DataTable
        lstrsql = "SELECT user_hr_id, [employee_number], [start_date], [termination_date], [ssn], " & _
                    "[birth_date], [bio], [comments], picture_image FROM user_hr WHERE user_id = '" & pUserID & "';"

        ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), lstrsql)

        If ldt IsNot Nothing AndAlso ldt.Rows.Count > 0 Then
            txtUserHRID.Value = ldt.Rows(0)("user_hr_id").ToString
            txtNumber.Text = ldt.Rows(0)("employee_number") & ""
            txtSDate.Text = ldt.Rows(0)("start_date") & ""
            txtEDate.Text = ldt.Rows(0)("termination_date") & ""
            txtSSN.Text = ldt.Rows(0)("ssn") & ""
            ddStatus.SelectedValue = gridUser.SelectedItem.Cells(5).Text
            txtBDate.Text = ldt.Rows(0)("birth_date") & ""

            ' Age is the difference in calendar years. It is reduced by one when the birthday has
            ' not come yet this year. Example: birth month 10 in a month-4 year, 30 calendar years
            ' on, gives DateDiff against one year earlier, which is 29.
            If IsDate(ldt.Rows(0)("birth_date")) Then
                If (CDate(ldt.Rows(0)("birth_date")).Year < Now.Year AndAlso CDate(ldt.Rows(0)("birth_date")).Month > Now.Month) OrElse _
                (CDate(ldt.Rows(0)("birth_date")).Month = Now.Month And CDate(ldt.Rows(0)("birth_date")).Day > Now.Day) Then
                    txtAge.Text = DateDiff(DateInterval.Year, CDate(ldt.Rows(0)("birth_date")), DateAdd(DateInterval.Year, -1, Now))
                Else
                    txtAge.Text = DateDiff(DateInterval.Year, CDate(ldt.Rows(0)("birth_date")), Now)
                End If
            Else
                txtAge.Text = ""
            End If

            txtBio.Text = ldt.Rows(0)("bio") & ""
            txtComments.Text = ldt.Rows(0)("comments") & ""
            imgPicture.ImageUrl = ldt.Rows(0)("picture_image").ToString()
            ' An empty cell 12 renders as "&nbsp;", so that text also counts as not linked.
            If gridUser.SelectedItem.Cells(12).Text.Trim() <> "" And gridUser.SelectedItem.Cells(12).Text.Trim() <> "&nbsp;" Then
                hdnIsLinked.Value = True
            Else
                hdnIsLinked.Value = False
            End If

        Else
            txtUserHRID.Value = ""
            txtNumber.Text = ""
            txtSDate.Text = ""
            txtEDate.Text = ""
            txtSSN.Text = ""
            ' With no HR row, the status still comes from the grid, so the drop-down matches the
            ' list.
            ddStatus.Text = gridUser.SelectedItem.Cells(5).Text
            txtBDate.Text = ""
            txtAge.Text = ""
            txtBio.Text = ""
            txtComments.Text = ""
            imgPicture.ImageUrl = ""
        End If

        lstrsql = "SELECT user_logon, initials, user_password, security_group_id FROM user_table WHERE user_id = '" & pUserID & "';"

        ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), lstrsql)

        If ldt IsNot Nothing AndAlso ldt.Rows.Count > 0 Then
            txtLogonPnl.Text = ldt.Rows(0)("user_logon") & ""
            txtInitialsPnl.Text = ldt.Rows(0)("initials") & ""

            'V.3.0.63.2
            Dim lstrPWD As String = ""
            ' The stored password is never sent to the page. The box is filled with one
            ' placeholder character per stored character, so a 6-character password shows six
            ' placeholders. btnOKPnl_Click treats any text containing that character as unchanged.
            If ldt.Rows(0)("user_password") & "" <> "" Then
                For lintC As Integer = 0 To ldt.Rows(0)("user_password").ToString.Length - 1
                    lstrPWD = lstrPWD & Chr(254)
                Next
                txtPasswordPnl.Attributes.Add("value", lstrPWD)
                'End V.3.0.63.2
                'V.3.0.46.4
            Else
                txtPasswordPnl.Attributes.Add("value", Chr(254))
            End If

            Try
                'V.3.0.46.4
                If IsDBNull(ldt.Rows(0)("security_group_id")) Then
                    lstrsql = "SELECT security_group_id FROM security_group WHERE is_default<>0"
                    lstrsql = gf_ExecuteQueryScalar(lstrsql, System.Web.HttpContext.Current.Session("cnGlobal"))
                    If lstrsql <> "" Then
                        ddSecurityGroupPnl.SelectedValue = lstrsql
                    End If
                Else
                    ddSecurityGroupPnl.SelectedValue = ldt.Rows(0)("security_group_id").ToString
                End If
            Catch ex As Exception
                Alert.Show(ex.Message)
            End Try
            'end V.3.0.46.4

        Else
            txtLogonPnl.Text = ""
            txtInitialsPnl.Text = ""
            txtPasswordPnl.Text = ""
            ddSecurityGroupPnl.SelectedValue = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The hidden value is validated first. An empty result means valid, and then its four "^"
    ''' parts are inserted in order and the grid is rebuilt. Any other result is shown as the alert
    ''' text.
    ''' </summary>
    Private Sub btnDone_Click(sender As Object, e As System.EventArgs) Handles btnDone.Click
        Dim lstrRetVal As String
        lstrRetVal = gf_ValidateUser(hdnUserDetails.Value)

        If lstrRetVal = "" Then
            InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))

            fp_Refresh()

        Else
            Alert.Show(lstrRetVal)
        End If
    End Sub

    Private Sub chkFilter_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Rebinds the grid with the current filters and, when any rows remain, refills the panels from
    ''' the selected row. This relies on a row being selected after gp_gridUserRefresh, since
    ''' SelectedItem is read right after.
    ''' </summary>
    Protected Sub fp_Refresh()
        bindGridUser()
        If gridUser.Items.Count > 0 Then

            'V.3.0.55.2
            gp_gridUserRefresh(gridUser)

            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reapplies the date formatting removed during load. It then points the contact button at the
    ''' selected user's contact record, or at an alert when cell 9's contact id has no matching
    ''' record.
    ''' </summary>
    Private Sub UsersHR_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        'V.3.0.55.1
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txtSDate, txtEDate, txtBDate)

        If (gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0) Then

            Dim lstrSql As String
            lstrSql = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & gridUser.SelectedItem.Cells(9).Text & "';"
            lstrSql = gf_ExecuteQueryScalar(lstrSql, System.Web.HttpContext.Current.Session("cnGlobal"))

            If lstrSql = "" Or lstrSql = "0" Then
                'V.2.0.79.4
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
                ' Leaving early keeps the alert handler. The navigation handler below is never
                ' added for a missing contact.
                Exit Sub
            End If

            btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")


        End If
    End Sub

    ''' <summary>
    ''' Saves the selected user's HR fields, status and project membership flags. Grid edits are
    ''' pushed first when hdngridUserUpdated says a row changed, and the panels are refilled at the
    ''' end from the database.
    ''' </summary>
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        If gridUser.SelectedItem IsNot Nothing Then

            'V.3.0.47.0
            If CBool(hdngridUserUpdated.Value) = True Then
                gridUserUpdate(gridUser)
                hdngridUserUpdated.Value = False
            End If

            Dim objUserHR As New user_hr
            objUserHR.employee_number = txtNumber.Text
            ' Date fields are set only when the text parses. A blank or invalid date leaves that
            ' property unassigned on the new user_hr object.
            If IsDate(txtSDate.Text) Then objUserHR.start_date = CDate(txtSDate.Text)
            If IsDate(txtEDate.Text) Then objUserHR.termination_date = CDate(txtEDate.Text)
            objUserHR.ssn = txtSSN.Text
            If IsDate(txtBDate.Text) Then objUserHR.birth_date = CDate(txtBDate.Text)
            objUserHR.bio = txtBio.Text
            objUserHR.comments = txtComments.Text

            Dim lstrSql As String
            ' Looks up the id held in txtUserHRID. No match means no HR row exists yet, so a new
            ' one is inserted with a fresh id, the grid's user id and the session's client id.
            lstrSql = "SELECT user_hr_id FROM user_hr WHERE user_hr_id = '" & Replace(txtUserHRID.Value, "'", "''") & "';"
            lstrSql = gf_ExecuteQueryScalar(lstrSql, System.Web.HttpContext.Current.Session("cnGlobal"))
            If lstrSql = "" Then
                objUserHR.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                objUserHR.ol_client_id = Session("gs_ol_client")
                objUserHR.user_hr_id = Guid.NewGuid

                objUserHR.Insert_user_hr()
            Else
                objUserHR.Update_user_hr(Guid.Parse(lstrSql))
            End If

            If gridUser.SelectedItem.Cells(5).Text <> ddStatus.Text Then
                ' A status change is allowed when moving to Active, or when
                ' gf_IsLastAdministratorAccount returns 0. Otherwise the drop-down is forced back
                ' to Active and the user is warned.
                If ddStatus.Text = "Active" OrElse gf_IsLastAdministratorAccount(gridUser.SelectedItem.Cells(0).Text) = 0 Then
                    Dim objUsers As New users
                    objUsers.status = ddStatus.Text
                    objUsers.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
                    ' Updating cell 5 keeps the grid's status in step without a rebind. The next
                    ' save compares against this cell.
                    gridUser.SelectedItem.Cells(5).Text = ddStatus.Text
                Else
                    ddStatus.Text = "Active"
                    Alert.Show("This user account is the last Administrator account." & _
                               "\nStatus of this user cannot be changed." & _
                               "\nYou need at least one Administrator account.")
                End If

            End If
            ' Compares with the status recorded at load or selection. Terminated clears
            ' flag_active on the user's project memberships and Active sets it. Any other status
            ' leaves memberships unchanged but still moves the baseline.
            If ViewState("ddstatusValue") <> ddStatus.Text Then

                ViewState("ddstatusValue") = ddStatus.Text
                Dim pUserId = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)

                Dim objProjectMember As New Project_member
                objProjectMember.sort_order = 0
                'End V.3.0.73.3

                'V.3.0.48.1
                If ddStatus.Text = "Terminated" Then
                    objProjectMember.flag_active = 0
                    objProjectMember.Update_project_member_based_on_UserId(pUserId)
                ElseIf ddStatus.Text = "Active" Then
                    objProjectMember.flag_active = 1
                    objProjectMember.Update_project_member_based_on_UserId(pUserId)
                End If
            End If


            ' Reloads from the database so the panels show what was actually stored, including any
            ' forced status.
            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If

    End Sub
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub


    ''' <summary>
    ''' Writes the logon panel back to the selected user. The password is only written when the box
    ''' no longer contains the placeholder character set by fp_fillControls.
    ''' </summary>
    Private Sub btnOKPnl_Click(sender As Object, e As EventArgs) Handles btnOKPnl.Click
        Dim objUsers As New users

        objUsers.modify_date = Date.Now
        objUsers.user_logon = txtLogonPnl.Text
        objUsers.initials = txtInitialsPnl.Text
        If Not txtPasswordPnl.Text.Contains(Chr(254)) Then
            objUsers.user_password = txtPasswordPnl.Text
        End If
        'start V.3.0.51.7
        If gridUser.SelectedItem.Cells(1).Text <> "00000001-0000-0000-0000-000000000000" Or _
           ddSecurityGroupPnl.SelectedItem.Value = "00000001-0000-0000-0000-000000000000" OrElse _
           gf_IsLastAdministratorAccount(gridUser.SelectedItem.Cells(0).Text) = 0 Then
            'end V.3.0.51.7
            objUsers.security_group_id = Guid.Parse(ddSecurityGroupPnl.SelectedValue)
            ' Keeps the grid row's group list in step with the panel, so the grid shows the new
            ' group without rebinding.
            CType(gridUser.SelectedItem.FindControl("ddGroup"), DropDownList).SelectedValue = ddSecurityGroupPnl.SelectedItem.Value

            'start V.3.0.51.7
        Else
            Alert.Show("This user account is the last Administrator account." & _
                       "\nWorkgroup of this user cannot be changed." & _
                       "\nYou need at least one Administrator account.")
            'end V.3.0.51.7
        End If
        ' Runs whether or not the group was accepted, so logon, initials and password changes are
        ' still saved.
        objUsers.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
    End Sub

    ''' <summary>
    ''' Stores the uploaded file under the photos folder, named for the selected user, and shows the
    ''' returned path. It then writes that path to the user's HR row, inserting the row when none
    ''' exists, as cmdSave_Click does.
    ''' </summary>
    Private Sub cmdAddPicture_Click(sender As Object, e As EventArgs) Handles cmdAddPicture.Click
        ' V.1.0.87.0 : file size limit 1 MB = 1000 * 1024 = 1024000
        '=====================================================
        Document.gf_Create_Directory(Server.MapPath("~/AOPhotos\User_Photos"))
        Dim lstrFilename As String = gp_AddPicture(fuPicture, gridUser.SelectedItem.Cells(0).Text, "~/AOPhotos\User_Photos")
        imgPicture.ImageUrl = lstrFilename

        Dim objUserHR As New user_hr
        objUserHR.picture_image = lstrFilename

        Dim strSql As String
        strSql = "SELECT user_hr_id FROM user_hr WHERE user_hr_id = '" & Replace(txtUserHRID.Value, "'", "''") & "';"
        strSql = gf_ExecuteQueryScalar(strSql, System.Web.HttpContext.Current.Session("cnGlobal"))
        If strSql = "" Then
            objUserHR.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
            objUserHR.ol_client_id = Session("gs_ol_client")
            objUserHR.user_hr_id = Guid.NewGuid
            objUserHR.Insert_user_hr()
        Else
            objUserHR.Update_user_hr(Guid.Parse(strSql))
        End If

    End Sub

    ''' <summary>
    ''' Deletes the displayed picture and clears the stored path. An empty txtUserHRID makes
    ''' Guid.Parse throw, and that error is shown as an alert like any other failure.
    ''' </summary>
    Private Sub cmdDeletePhoto_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdDeletePhoto.Click
        Try

            gp_DeletePicture(imgPicture)

            Dim objUserHR As New user_hr
            objUserHR.picture_image = DBNull.Value.ToString
            objUserHR.Update_user_hr(Guid.Parse(txtUserHRID.Value))

        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the four "^" fields of hdnUserDetailsOnline and the selected user id from Session to
    ''' gf_MakeOnlineUser. It shows the returned message and rebinds the grid without refilling the
    ''' panels.
    ''' </summary>
    Private Sub fp_MakeOnlineUser()
        Alert.Show(gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), Session("gridUser_SelectedUserID")))
        bindGridUser()

    End Sub

    ''' <summary>
    ''' Fills the online-user fields from the contact linked to the user. It uses the first row
    ''' joining address and communications on tab 1 and one fixed communication type. When no
    ''' contact or row is found, the fields keep their earlier values.
    ''' </summary>
    Private Sub fp_fillOnlineControls(pUserID As String)

        Dim contact_id As String
        Dim lstrSql As String

        lstrSql = "SELECT contact_id FROM user_table WHERE user_id = '" & pUserID & "';"
        contact_id = ""

        contact_id = gf_ExecuteQueryScalar(lstrSql, System.Web.HttpContext.Current.Session("cnGlobal"))

        If contact_id <> "" Then
            lstrSql = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id  " & _
                      "INNER JOIN communications COM ON A.address_id = COM.address_id WHERE tab_number = 1 AND C.contact_id='" & contact_id & "' " & _
                      "AND communication_type_id = '00000002-0000-0000-0000-000000000000';"

            Dim ldt As DataTable
            ldt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), lstrSql)

            If ldt IsNot Nothing AndAlso ldt.Rows.Count > 0 Then
                txtFirstName.Text = ldt.Rows(0)("firstName").ToString
                txtLastName.Text = ldt.Rows(0)("lastName").ToString
                txtEmail.Text = ldt.Rows(0)("description").ToString
            End If
        End If

    End Sub
#End Region

End Class

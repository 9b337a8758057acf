Imports ArchiOffice
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Web.HttpContext


''' <summary>
''' Lists users in a filterable grid and edits the selected user's time and expense preferences. The
''' selected row's cells supply the user id (0), group id (1), contact id (9), display name (10) and
''' link value (12). Filter values live in Session, so they survive leaving the page and coming
''' back. The group table and sort order live in ViewState, so postbacks can use them.
''' </summary>
Public Class UsersTimeExpense
    Inherits System.Web.UI.Page

#Region "Page Load"

    ''' <summary>
    ''' Checks the session first, then restores saved filters and binds the grid on the first
    ''' request. On postbacks it runs the action named by the posted value of postEventSourceID.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the live SessionID means the session has expired.
        ' Response.End stops the request, so no filter, grid or save step below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)

        'Put user code to initialize the page here
        If Not IsPostBack Then
            ' Setting read with a default of "0", so a missing setting gives False. It is kept in
            ' ViewState so later postbacks can read it without another lookup.
            Me.ViewState("SetStrongPassword") = CBool(gf_GetSettings("", "GENERAL_STRONG_PWD", "0", "String"))
            'CF Bare in mind that this fix is to allow the filters to set when the user comes back from time expense tabs or Export to Report:
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then txtStart.Text = Session("gridUser_Filter_txtStartText")
            ' Appending "" turns a missing session value (Nothing) into an empty string, so a
            ' control keeps its default unless a filter was saved earlier.
            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")

            If Session("gridUser_Filter_txtContains") & "" <> "" Then txtContains.Text = Session("gridUser_Filter_txtContains")

            If Session("gridUser_Filter_chkActive") & "" <> "" Then chkActive.Checked = Session("gridUser_Filter_chkActive")

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")

            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")

            If Session("gridUser_Filter_ddFGroup") & "" <> "" Then
                ' The empty Guid is the value of the blank "no group" item, so a saved blank
                ' choice is not restored as a real group.
                If Session("gridUser_Filter_ddFGroup") <> (System.Guid.Empty).ToString() Then
                    ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
                End If
            End If

            If Session("gridUser_Filter_chkFilter") & "" <> "" Then chkFilter.Checked = Session("gridUser_Filter_chkFilter")

            'refresh_dropdowngroup
            fp_fillGroupDropDown()

            ' Must be set before fp_Refresh, because bindGridUser calls ToString on this ViewState
            ' entry and would fail on Nothing. Later sort changes replace it.
            Me.ViewState("OrderBy") = "clc_user_name ASC"

            ' fp_fillGroupDropDown has already cached the group table, which the grid's
            ' ItemDataBound needs to fill each row's group list during this bind.
            fp_Refresh()
            fp_CheckForDefaultGroup()

            ' Under VB late-bound comparison, a missing session value compares equal to False, so
            ' these editing controls are also hidden when AccessPreferences was never set.
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divTimeExpensesFilterUsers.Visible = False
                timeExpDetailsUser.Visible = False
            End If

        Else
            ' These string values are posted from client script rather than by a server control.
            ' ApplyFilter reuses the checkbox handler, which simply calls fp_Refresh.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If

            If Request.Form(postEventSourceID) = "SELECTROW" Then
                ' "Row" makes fp_gridRowSelect read the row position from hdnSelRowId instead of
                ' from the grid's own selection.
                fp_gridRowSelect("Row")
            End If
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then
                fp_MakeOnlineUser()
            End If

        End If
        ' Runs on every request, postbacks included, so the online-user controls stay visible in
        ' HOST mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
            btnAddOnlineUser.Visible = True : divEmail.Visible = True
        End If

        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Time:UsersTimeExpense", "")
        End If

    End Sub
    ''' <summary>
    ''' Loads every security group and caches the DataTable in ViewState. gridUser_ItemDataBound
    ''' binds each row's ddGroup from that cache, even on postbacks where this method does not run.
    ''' The blank empty-Guid item is inserted after DataBind because binding replaces the item list.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim strSqlGroup As String
        strSqlGroup = "SELECT [security_group_id], [name] FROM security_group;"

        Me.ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSqlGroup)
        Dim dtLocal As DataTable
        dtLocal = Me.ViewState("GroupDataTable")
        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = Me.ViewState("GroupDataTable")
        ddFGroup.DataBind()
        Dim liGroup As WebControls.ListItem = New WebControls.ListItem("", System.Guid.Empty.ToString())
        ddFGroup.Items.Insert(0, liGroup)

    End Sub
    ''' <summary>
    ''' Sets hdnSecChk to True when no group has is_default set. An empty scalar result counts the
    ''' same as 0. Any count above zero gives False.
    ''' </summary>
    Sub fp_CheckForDefaultGroup()
        Dim strSql As String
        strSql = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        strSql = gf_ExecuteQueryScalar(strSql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If strSql = "" Or strSql = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the value converted to Boolean. DBNull and any value that fails the conversion (e.g.
    ''' "abc") both give False, while 1 or "True" give True.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Grid"
    ''' <summary>
    ''' Passes every filter control and the ViewState sort string to the shared binder, so the grid
    ''' always reflects the current filter state.
    ''' </summary>
    Protected Sub bindGridUser()

        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, Me.ViewState("OrderBy").ToString())

    End Sub
    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' Rebinds only when the delete helper returns 1. Any other result leaves the grid as it
        ' was.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Sets up each data row as it binds. It fills the row's ddGroup from the cached group table,
    ''' selects the row's group id from cell 1, locks editing without AccessPreferences, and
    ''' attaches client-side click and change handlers.
    ''' </summary>
    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        Dim ddLocal As WebControls.DropDownList

        If e.Item.ItemType = WebControls.ListItemType.Header Then
            e.Item.Cells(3).ToolTip = "License"
        End If

        If e.Item.ItemType = WebControls.ListItemType.Item Or e.Item.ItemType = WebControls.ListItemType.AlternatingItem Or e.Item.ItemType = WebControls.ListItemType.SelectedItem Then
            ' A TableCell is not a naming container, so FindControl searches the whole row. That
            ' is why cell 6 at the end of this method finds the same ddGroup.
            ddLocal = e.Item.Cells(2).FindControl("ddGroup")
            ddLocal.DataTextField = "name"
            ddLocal.DataValueField = "security_group_id"
            ddLocal.DataSource = Me.ViewState("GroupDataTable")
            ddLocal.DataBind()
            ' The list is already bound, so a group id in cell 1 that is missing from the cached
            ' table makes this assignment throw.
            ddLocal.SelectedValue = e.Item.Cells(1).Text

            If HttpContext.Current.Session("AccessPreferences") = False Then
                ddLocal.Enabled = False
                Dim chkBoxLocal As CheckBox
                chkBoxLocal = e.Item.Cells(3).FindControl("chkLicensed")
                chkBoxLocal.Enabled = False

                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If

            ' Clicking cells 4 or 5 calls fp_SelRow with the zero-based ItemIndex. Changing the
            ' license box or the group list marks the row as changed on the client.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" + e.Item.ItemIndex.ToString + ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" + e.Item.ItemIndex.ToString + ")")
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")

            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")

        End If

    End Sub
    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged

        fp_gridRowSelect()


    End Sub
    ''' <summary>
    ''' With flag "Row", hdnSelRowId holds "userId^…^position", where position is one-based. For
    ''' example, "u1^x^3" selects index 2. Otherwise the grid's own SelectedIndex is used. Both
    ''' paths store the index and user id in Session, which fp_MakeOnlineUser later reads. Details
    ''' are always filled from cell 0 of the selected row.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        If flag = "Row" Then
            If Not ((hdnSelRowId.Value Is Nothing)) Then
                Dim sVals As String() = hdnSelRowId.Value.Split("^")
                'Row ID to Select from grid	
                Session("gridUser_SelectedUserID") = sVals(0)
                ' Convert.ToInt32 throws if the third part is missing or not numeric.
                gridUser.SelectedIndex = Convert.ToInt32(sVals(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            'Cf Selected Item is as in the selected INDEX, hence modification to the relective code
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If

        Call fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

        'If its HOST then we have to gird
        If Session("Mode") = "HOST" Then
            Call fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)

        End If

    End Sub
    ''' <summary>
    ''' hdnUserDetails carries four ^-separated values that are passed to InsertUser in order. The
    ''' insert happens only when validation returns an empty message; otherwise the message is shown
    ''' and nothing is saved.
    ''' </summary>
    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        'Valide before insert
        'If we don't error message show confirm before insert
        Dim str_ErrorMessage As String

        str_ErrorMessage = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)

        If str_ErrorMessage = "" Then
            'Insert User Details
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(str_ErrorMessage)
        End If
    End Sub
    Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub
    ''' <summary>
    ''' Rebinds, then fills the detail panels from the selected row. fp_fillControls reads
    ''' SelectedItem, so a row must be selected once gp_gridUserRefresh returns. The count check
    ''' skips all detail filling for an empty grid.
    ''' </summary>
    Protected Sub fp_Refresh()
        bindGridUser()
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)

            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

            'If its HOST then we have to gird
            If Session("Mode") = "HOST" Then
                Call fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If

        End If
    End Sub
#End Region

#Region "Pre Render"
    ''' <summary>
    ''' Applies currency formatting to the four money fields just before rendering; cmdSave_Click
    ''' removes it before parsing. It then points btnGoToContact either at an alert or at the
    ''' contact page, depending on whether the contact id in cell 9 exists.
    ''' </summary>
    Private Sub UsersTimeExpense_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, txtDSESalary, txtDPESalary, txtChargeRate, txtCostRate)

        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0 Then

            Dim strsql As String
            Dim returnSql As String
            ' Single quotes are doubled so the id can sit inside a SQL string literal.
            strsql = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(CStr(gridUser.SelectedItem.Cells(9).Text), "'", "''") & "';"

            returnSql = gf_ExecuteQueryScalar(strsql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If returnSql = "" Or returnSql = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact Record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If
    End Sub
#End Region

#Region "Fill up Controls"
    ''' <summary>
    ''' Fills the detail controls from the user's user_hr row, using only the first row of the
    ''' result. A null option column leaves its dropdown on whatever was selected before.
    ''' </summary>
    Sub fp_fillControls(ByVal pUserID As String)
        Dim sqlSelectString As String
        Dim dt_MainTable As DataTable

        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text

        'New Column is_te_prefilled added in user_hr table to check whether time should be prefilled 
        'for user or not in case of Time Expense Slip
        sqlSelectString = "SELECT user_hr.user_hr_id,[time_expense_slip_date_option], [time_expense_slip_proj_option], [time_expense_slip_emp_option], [time_expense_slip_type_option],[req_hours1], [req_hours2], [req_hours3], [req_hours4], [req_hours5], [req_hours6], [req_hours7]"
        sqlSelectString = sqlSelectString & ", [dse_salary], [dpe_salary], [bill_rate], [cost_rate], [is_hourly], [overhead_tag], [time_project_vl_format],user_hr.is_te_prefilled"
        sqlSelectString = sqlSelectString & " FROM [user_hr] LEFT JOIN [user_table] ON user_hr.user_id = user_table.user_id WHERE user_hr.user_id = '" & Replace(pUserID, "'", "''") & "';"

        dt_MainTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlSelectString)

        If Not (dt_MainTable Is Nothing) AndAlso dt_MainTable.Rows.Count > 0 Then

            txtUserHRID.Value = dt_MainTable.Rows(0).Item("user_hr_id").ToString

            If (dt_MainTable.Rows(0).Item("time_expense_slip_date_option") IsNot DBNull.Value) Then
                ddDate.SelectedValue = CStr(dt_MainTable.Rows(0).Item("time_expense_slip_date_option"))
            End If

            If (dt_MainTable.Rows(0).Item("time_expense_slip_proj_option") IsNot DBNull.Value) Then
                ddProject.SelectedValue = CStr(dt_MainTable.Rows(0).Item("time_expense_slip_proj_option"))
            End If

            If (dt_MainTable.Rows(0).Item("time_expense_slip_emp_option") IsNot DBNull.Value) Then
                ddEmployee.SelectedValue = CStr(dt_MainTable.Rows(0).Item("time_expense_slip_emp_option"))
            End If

            If (dt_MainTable.Rows(0).Item("time_expense_slip_type_option") IsNot DBNull.Value) Then
                ddType.SelectedValue = CStr(dt_MainTable.Rows(0).Item("time_expense_slip_type_option"))
            End If

            txtSunHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours1") & "")
            txtMonHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours2") & "")
            txtTueHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours3") & "")
            txtWedHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours4") & "")
            txtThuHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours5") & "")
            txtFriHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours6") & "")
            txtSatHours.Text = CStr(dt_MainTable.Rows(0).Item("req_hours7") & "")

            ' Blank boxes count as 0, and Val reads each leading number. For example, 8, 8, blank,
            ' 7.5, 8, 0 and blank give a total of 31.5.
            txtTotalHours.Text = Val(If(txtSunHours.Text.Trim = "", 0, txtSunHours.Text.Trim)) + _
                Val(If(txtMonHours.Text.Trim = "", 0, txtMonHours.Text.Trim)) + _
                Val(If(txtTueHours.Text.Trim = "", 0, txtTueHours.Text.Trim)) + _
                Val(If(txtWedHours.Text.Trim = "", 0, txtWedHours.Text.Trim)) + _
                Val(If(txtThuHours.Text.Trim = "", 0, txtThuHours.Text.Trim)) + _
                Val(If(txtFriHours.Text.Trim = "", 0, txtFriHours.Text.Trim)) + _
                Val(If(txtSatHours.Text.Trim = "", 0, txtSatHours.Text.Trim))

            txtDSESalary.Text = CStr(dt_MainTable.Rows(0).Item("dse_salary") & "")
            txtDPESalary.Text = CStr(dt_MainTable.Rows(0).Item("dpe_salary") & "")
            txtChargeRate.Text = CStr(dt_MainTable.Rows(0).Item("bill_rate") & "")
            txtCostRate.Text = CStr(dt_MainTable.Rows(0).Item("cost_rate") & "")

            If dt_MainTable.Rows(0).Item("is_hourly") IsNot DBNull.Value Then
                chkHourly.Checked = CBool(dt_MainTable.Rows(0).Item("is_hourly"))
            Else : chkHourly.Checked = False
            End If

            If dt_MainTable.Rows(0).Item("is_te_prefilled") IsNot DBNull.Value Then
                chkprefilledte.Checked = CBool(dt_MainTable.Rows(0).Item("is_te_prefilled"))
            Else : chkprefilledte.Checked = False
            End If
            If dt_MainTable.Rows(0).Item("overhead_tag") IsNot DBNull.Value Then
                chkOverhead.Checked = CBool(dt_MainTable.Rows(0).Item("overhead_tag"))
            Else : chkOverhead.Checked = False
            End If

            ' A null format or code 1 selects rdName, 2 selects rdNumber, 3 rdNumberName and 4
            ' rdNameNumber. Any other code leaves the radios unchanged. cmdSave_Click writes the
            ' same codes.
            If (dt_MainTable.Rows(0).Item("time_project_vl_format")) Is DBNull.Value Then
                Me.rdName.Checked = True
                Me.rdNameNumber.Checked = False
                Me.rdNumber.Checked = False
                Me.rdNumberName.Checked = False
            ElseIf dt_MainTable.Rows(0).Item("time_project_vl_format") = 1 Then
                Me.rdName.Checked = True
                Me.rdNumber.Checked = False
                Me.rdNumberName.Checked = False
                Me.rdNameNumber.Checked = False
            ElseIf dt_MainTable.Rows(0).Item("time_project_vl_format") = 2 Then
                Me.rdName.Checked = False
                Me.rdNumber.Checked = True
                Me.rdNumberName.Checked = False
                Me.rdNameNumber.Checked = False
            ElseIf dt_MainTable.Rows(0).Item("time_project_vl_format") = 3 Then
                Me.rdName.Checked = False
                Me.rdNumber.Checked = False
                Me.rdNumberName.Checked = True
                Me.rdNameNumber.Checked = False
            ElseIf dt_MainTable.Rows(0).Item("time_project_vl_format") = 4 Then
                Me.rdName.Checked = False
                Me.rdNumber.Checked = False
                Me.rdNumberName.Checked = False
                Me.rdNameNumber.Checked = True
            End If
            ' DataGrid renders an empty cell as "&nbsp;", so both that and blank text count as not
            ' linked.
            If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
                hdnIsLinked.Value = True
            Else
                hdnIsLinked.Value = False
            End If

        Else
            ' With no user_hr row, the hidden id is cleared and other controls keep their previous
            ' values. cmdSave_Click then finds no row and inserts a new one.
            Me.txtUserHRID.Value = ""

        End If

    End Sub
#End Region

#Region "Save"
    ''' <summary>
    ''' Saves the selected user's preferences. It does nothing without a selected row, because every
    ''' later step reads SelectedItem.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        If gridUser.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Session("UserTEPref") = Nothing

        ' Must run before the TryParse calls below so the money boxes hold plain numbers rather
        ' than formatted currency text.
        AOCulture.gf_RemoveFormat(AOCulture.Format.AOCurrency, txtDSESalary, txtDPESalary, txtChargeRate, txtCostRate)
        ' Pushes the grid row edits (group and license) first, only when the hidden flag says a
        ' row changed, and then resets the flag.
        If hdngridUserUpdated.Value Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If

        Dim objUserHR As user_hr
        objUserHR = New user_hr
        objUserHR.time_expense_slip_date_option = ddDate.SelectedValue
        objUserHR.time_expense_slip_proj_option = ddProject.SelectedValue
        objUserHR.time_expense_slip_emp_option = ddEmployee.SelectedValue
        objUserHR.time_expense_slip_type_option = ddType.SelectedValue
        ' Hours that are not numeric, blank included, are saved as 0.
        objUserHR.req_hours1 = If(IsNumeric(txtSunHours.Text.Trim) = False, 0, (CType(txtSunHours.Text.Trim, Double)))
        objUserHR.req_hours2 = If(IsNumeric(txtMonHours.Text.Trim) = False, 0, (CType(txtMonHours.Text.Trim, Double)))
        objUserHR.req_hours3 = If(IsNumeric(txtTueHours.Text.Trim) = False, 0, (CType(txtTueHours.Text.Trim, Double)))
        objUserHR.req_hours4 = If(IsNumeric(txtWedHours.Text.Trim) = False, 0, (CType(txtWedHours.Text.Trim, Double)))
        objUserHR.req_hours5 = If(IsNumeric(txtThuHours.Text.Trim) = False, 0, (CType(txtThuHours.Text.Trim, Double)))
        objUserHR.req_hours6 = If(IsNumeric(txtFriHours.Text.Trim) = False, 0, (CType(txtFriHours.Text.Trim, Double)))
        objUserHR.req_hours7 = If(IsNumeric(txtSatHours.Text.Trim) = False, 0, (CType(txtSatHours.Text.Trim, Double)))

        txtTotalHours.Text = Val(If(txtSunHours.Text.Trim = "", 0, txtSunHours.Text.Trim)) + _
            Val(If(txtMonHours.Text.Trim = "", 0, txtMonHours.Text.Trim)) + _
            Val(If(txtTueHours.Text.Trim = "", 0, txtTueHours.Text.Trim)) + _
            Val(If(txtWedHours.Text.Trim = "", 0, txtWedHours.Text.Trim)) + _
            Val(If(txtThuHours.Text.Trim = "", 0, txtThuHours.Text.Trim)) + _
            Val(If(txtFriHours.Text.Trim = "", 0, txtFriHours.Text.Trim)) + _
            Val(If(txtSatHours.Text.Trim = "", 0, txtSatHours.Text.Trim))

        objUserHR.dse_salary = 0D
        objUserHR.dpe_salary = 0D
        objUserHR.bill_rate = 0D
        objUserHR.cost_rate = 0D


        ' TryParse writes zero to its target when parsing fails, so unreadable money text is saved
        ' as 0.
        Decimal.TryParse(txtDSESalary.Text, objUserHR.dse_salary)
        Decimal.TryParse(txtDPESalary.Text, objUserHR.dpe_salary)

        If txtChargeRate.Text.Trim = String.Empty Then
            objUserHR.bill_rate = 0D
        Else
            Decimal.TryParse(txtChargeRate.Text, objUserHR.bill_rate)
        End If

        If txtCostRate.Text.Trim = String.Empty Then
            objUserHR.cost_rate = 0D
        Else
            Decimal.TryParse(txtCostRate.Text, objUserHR.cost_rate)
        End If

        ' CInt(True) is -1 in VB, so Abs turns a checked box into 1 and an unchecked one into 0.
        objUserHR.is_hourly = Abs(CInt(chkHourly.Checked))
        objUserHR.is_te_prefilled = Abs(CInt(chkprefilledte.Checked))
        ' The BASIC flavor always saves prefill as off, whatever the checkbox shows.
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
            objUserHR.is_te_prefilled = 0
        End If
        objUserHR.overhead_tag = Abs(CInt(chkOverhead.Checked))

        Dim strTempKey As String

        ' Looks up the existing row by the hidden id that fp_fillControls set. An empty result
        ' means no row exists, so a new user_hr row is inserted with a fresh Guid and tied to the
        ' selected user and the session's client. Otherwise the row is updated by the key that was
        ' found.
        strTempKey = "SELECT user_hr_id FROM user_hr WHERE user_hr_id = '" & Replace(txtUserHRID.Value, "'", "''") & "';"

        strTempKey = gf_ExecuteQueryScalar(strTempKey, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If strTempKey = "" Then
            objUserHR.user_id = System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
            objUserHR.ol_client_id = Session("gs_ol_client")
            objUserHR.user_hr_id = System.Guid.NewGuid
            objUserHR.Insert_user_hr()
        Else
            objUserHR.Update_user_hr((System.Guid.Parse(strTempKey)))
        End If

        'Call another object
        Dim USR As users
        USR = New users
        ' Maps the chosen radio to codes 1 to 4, which are stored on the user record, not on
        ' user_hr.
        If rdName.Checked = True Then
            USR.time_project_vl_format = 1
        ElseIf rdNumber.Checked = True Then
            USR.time_project_vl_format = 2
        ElseIf rdNumberName.Checked = True Then
            USR.time_project_vl_format = 3
        ElseIf rdNameNumber.Checked = True Then
            USR.time_project_vl_format = 4
        End If
        USR.Update_users((System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text)))

        ' Reloads from the database so the controls show what was stored, including a new
        ' user_hr_id after an insert.
        fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)

    End Sub
    ''' <summary>
    ''' Calls the image-button handler with no arguments. The message is registered only when a row
    ''' is selected, matching that handler's early exit.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
        If gridUser.SelectedItem IsNot Nothing Then
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub
#End Region

#Region "Online_User_Details"

    ''' <summary>
    ''' hdnUserDetailsOnline holds four ^-separated values. They are sent with the user id that
    ''' fp_gridRowSelect stored in Session. Whatever message comes back is shown. Only the grid is
    ''' rebound, so the detail panels are not refilled.
    ''' </summary>
    Private Sub fp_MakeOnlineUser()
        Dim str_ErrorMessage As String
        Dim sUserDetails As String() = Me.hdnUserDetailsOnline.Value.Split("^")

        str_ErrorMessage = pref_User_functions.gf_MakeOnlineUser(sUserDetails(0), sUserDetails(1), _
                                                                 sUserDetails(2), sUserDetails(3), Session("gridUser_SelectedUserID"))

        'Show Error message
        Alert.Show(str_ErrorMessage)
        bindGridUser()
    End Sub
    ''' <summary>
    ''' Two steps: the user's contact id comes from user_table, then first name, last name and
    ''' description come from that contact's address with tab_number 1, joined to communications of
    ''' one fixed communication type. If no contact or no row is found, the textboxes keep their
    ''' earlier values; otherwise the first row is used.
    ''' </summary>
    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim strSql As String
        Dim strContactId As String
        Dim DT_Address As DataTable

        strSql = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"
        strContactId = ""
        strContactId = gf_ExecuteQueryScalar(strSql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If strContactId <> "" Then
            strSql = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id " & _
                        " INNER JOIN communications COM ON A.address_id = COM.address_id WHERE tab_number = 1 " & _
                        "AND C.contact_id='" & Replace(strContactId, "'", "''") & "' AND communication_type_id = '00000002-0000-0000-0000-000000000000';"

            DT_Address = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
            If Not (DT_Address Is Nothing) AndAlso DT_Address.Rows.Count > 0 Then
                Me.txtFirstName.Text = DT_Address.Rows(0).Item("firstName").ToString
                Me.txtLastName.Text = DT_Address.Rows(0).Item("lastName").ToString
                Me.txtEmail.Text = DT_Address.Rows(0).Item("description").ToString
            End If
        End If

    End Sub

#End Region

End Class

' Loads the time-and-expense slip detail page and keeps the slip being edited in session.
' Page_Load first rejects requests whose stored session ID no longer matches the current one. On a
' first request it fills the dropdowns and grid, puts a fresh Time_Expense object in session and,
' when SlipID is a valid GUID, fills that object from the slip's row and marks it Old. On a
' postback it acts on the posted event source: save-and-new, row selection or mark-as-billed. The
' Finally block then writes the current slip ID and navigation list to session and hidden fields.
' lf_fillControl applies the user's preferred date, employee, project, rate, role and slip type,
' and fp_SetGridDate picks the grid date.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports ArchiOffice.AOCulture
Imports ArchiOffice.TimeAndExpense
Partial Public Class TEDetail
    Inherits System.Web.UI.Page

#Region "Controls"
#End Region

#Region "Declare Variable"
#End Region

#Region "Page Load Set Dropdown List"
    ''' <summary> 
    ''' This function loads the page and initialize 
    ''' the values.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs before the Try, so when Response.End stops the request with its abort exception,
        ' the Finally block below is not reached.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        hdnAOMode.Value = CStr(Session("Mode"))
        Try
            ' Refreshed on every request, postbacks included, so later code reads the current
            ' security setting.
            Session("TimeExpenseSec") = Security.gf_GetOneSecurity(Security.SecModules.TimeExpense,
                                                        "sd")
            pnlApprovedcontrols.Visible = False
            ' Cleared on every load, not only the first one.
            Session("TEselectedEmpID") = Nothing
            If Not Me.Page.IsPostBack Then
                lf_fillControl()
                lf_SetTimerSettngs()
                ' A new object replaces any earlier one from the session; it is read back below so
                ' a loaded slip fills this same session instance.
                Session("_timeExpObj") = New Time_Expense
                Hiddenstate.Value = "NEW"
                datastate.Value = "NEW"
                lf_SetTaxCustomLable()
                If Me.Page.Request.QueryString.Count > 0 Then
                    _slipID = Me.Page.Request.QueryString("SlipID")
                    ' A missing parameter becomes an empty string, which skips loading entirely;
                    ' quotes are removed before the value is parsed.
                    _slipID = If(Not String.IsNullOrEmpty(_slipID), _slipID.Replace("'", "").Trim(), "")

                    _timeexpenseObj = DirectCast(Session("_timeExpObj"), Time_Expense)
                    If Not String.IsNullOrEmpty(_slipID) Then
                        ' Only a well-formed GUID reaches the lookup; a value such as "abc" leaves
                        ' the page showing a new slip.
                        If Guid.TryParse(_slipID, Guid.Empty) Then
                            _slipDetail = Time_Expense.gf_GetTimeExpenseDetail(Guid.Parse(_slipID))
                            If _slipDetail Is Nothing OrElse _slipDetail.Rows.Count = 0 Then
                                ' Leaving here still runs the Finally block, so the hidden fields
                                ' are set for a blank slip.
                                Exit Sub
                            End If
                            _row = _slipDetail.Rows(0)
                            Me.HiddenProjectName.Value = Guid.Empty.ToString()
                            TypeHelper.gf_FillObjectProperties(_timeexpenseObj, _row)
                            _timeexpenseObj.clc_project_name = _row("Project_Name").ToString()
                            _timeexpenseObj.clc_project_number = _row("project_number").ToString()
                            Me.HiddenProjectName.Value = _timeexpenseObj.project_id.ToString()
                            ' An empty value or "0" means no approval is needed; any other value,
                            ' for example "1", sets the flag to 1.
                            If String.IsNullOrEmpty(_row("flag_slip_approval").ToString()) OrElse
                               _row("flag_slip_approval").ToString() = "0" Then
                                _timeexpenseObj.clc_project_requires_approval = 0
                            Else
                                _timeexpenseObj.clc_project_requires_approval = 1
                            End If
                            ' Old marks a slip that already exists, and the Finally block checks
                            ' this when it sets CslipID.
                            _timeexpenseObj.State = BoState.Old
                            fp_InitilizeControl()
                        End If
                    End If
                End If
            End If
            If Me.Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                ' The trimmed name of the posted event source picks which action to run; any other
                ' name does nothing here.
                If Request.Form(postEventSourceID).Trim() = "btnsaveNew" Then
                    'If slip is saved without closing Dialog then sending second argument as true,
                    'to prevent reset following controls on page: 
                    'ddEmployee - To take care last selected employee
                    'ddRole - To take care last selected Role
                    'rate - To take care last entered rate
                    Save_Click(Nothing, Nothing, True)
                    ' After the save both state fields return to NEW, so the next entry on the
                    ' open dialog is a new slip.
                    Hiddenstate.Value = "NEW"
                    datastate.Value = "NEW"
                ElseIf Request.Form(postEventSourceID).Trim() = "selctrowid" Then
                    Dim sRowID As String = rowid.Value
                    ' A non-numeric row ID falls back to row 0; a numeric value outside the Int16
                    ' range makes Convert.ToInt16 throw, and the exception is rethrown.
                    If Not IsNumeric(sRowID) Then
                        '"no row is selected"
                        sRowID = 0
                    End If
                    gridDetails.SelectRow(Convert.ToInt16(sRowID))
                ElseIf Request.Form(postEventSourceID).Trim() = "markasbilled" Then
                    MarkSlipasBilled()
                End If
            End If
            ' Reloads the object from the session, so postbacks that never set the field above
            ' still have the current slip.
            _timeexpenseObj = DirectCast(Session("_timeExpObj"), Time_Expense)
            Me.Page.MaintainScrollPositionOnPostBack = True
        Catch ex As Exception
            Throw
        Finally
            gf_AddDateFormatAndCurrencyInfo(Me)
            JS.RegisterHiddenField("hdnFlavour", gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)
            ' A row-selection postback leaves CslipID and the navigation list as they were.
            If IsNothing(Request.Form(postEventSourceID)) OrElse Request.Form(postEventSourceID).Trim() <> "selctrowid" Then

                If Not _timeexpenseObj Is Nothing Then
                    ' Both branches store the same quoted ID; only an existing slip or a TENew
                    ' request also clears the navigation list.
                    If _timeexpenseObj.State = BoState.Old OrElse Me.Page.Request.QueryString("TENew") IsNot Nothing Then
                        Session("CslipID") = "'" & _timeexpenseObj.time_expense_id.ToString & "'"
                        Session("slipsNavigationID") = Nothing
                    Else
                        Session("CslipID") = "'" & _timeexpenseObj.time_expense_id.ToString & "'"
                    End If
                Else
                    ' With no slip object, the empty GUID in quotes stands as the current ID.
                    Session("CslipID") = "'" & (Guid.Empty).ToString & "'"
                    Session("slipsNavigationID") = Nothing
                End If
            End If

            hdncurrentID.Value = CStr(Session("CslipID"))
            ' The navigation list is used when present; otherwise the current ID alone forms the
            ' list.
            If Session("slipsNavigationID") IsNot Nothing Then
                hdnIDcollection.Value = CStr(Session("slipsNavigationID"))
            Else
                hdnIDcollection.Value = CStr(Session("CslipID"))
            End If

            ' Appends ".|" and the slip total, so a list holding one quoted ID with 42 slips ends
            ' in ".|42".
            hdnIDcollection.Value = hdnIDcollection.Value & ".|" + Time_Expense.TotalSlips.ToString()

            If Not IsPostBack Then
                ' The page view is recorded only on first load, together with the slip's ID.
                gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "TEDetail", _timeexpenseObj.time_expense_id.ToString())
            End If
        End Try
    End Sub

#Region "Open & Fill Time Expense on Selection of employee and date."
    ''' <summary>
    ''' With isBtnSaveNewClicked True the dropdowns are not reloaded; only fp_ClearControls runs,
    ''' and then the preference defaults below are applied again.
    ''' </summary>
    Private Sub lf_fillControl(Optional ByVal isBtnSaveNewClicked As Boolean = False)
        Try
            If Not isBtnSaveNewClicked Then
                fp_FillEmployeeDD()
                ' Only the Enterprise flavor loads the grid date, projects and grid and preselects
                ' the user; other flavors leave the employee list empty.
                If gs_ProdFlavorFullName.ToUpper() = "ENTERPRISE" Then
                    fp_SetGridDate()
                    fp_FillProjectDD()
                    fp_FillTEGrid("ALL")

                    If Session("DVEMP") Is Nothing Then
                        ddEmployee.Items.FindByValue(Session("gs_user_id").ToString()).Selected = True
                    End If
                Else
                    ddEmployee.Items.Clear()
                End If
                fp_FillRateTypeDD()
                fp_FillChargeTypeDD()
                fp_FillRolesDD()
                fp_FillddExpenseTypeDD()
                ' Reuses a valid session grid date; otherwise it shows the current date and stores
                ' Today so later loads reuse it.
                If Session("gridDate") IsNot Nothing AndAlso IsDate(Session("gridDate")) Then
                    txtGridDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", CDate(Session("gridDate")))
                Else
                    txtGridDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", DateTime.Now())
                    Session("gridDate") = Today
                End If
            Else
                fp_ClearControls()
            End If

            'get default value
            'Me.Page.Request.QueryString("TENew") is "True" when we will come from Validation added page below the grid.
            If Me.Page.Request.QueryString("SlipID") Is Nothing OrElse Me.Page.Request.QueryString("SlipID") = "0" OrElse Me.Page.Request.QueryString("TENew") IsNot Nothing Then
                ' The preference call with True is made only when the default project is PREV and
                ' no project ID is held yet, or when TENew is present and the default is PREV.
                If gf_GetUserPrefSetting(Me, Nothing, False).defaultProject = "PREV" AndAlso gf_GetUserPrefSetting(Me, Nothing, False).hasProjectID = False Then
                    'Load default values once...only for new time entries.  After that,
                    'if the user chooses new values and forgets to press save button, 
                    'we dont want to again load values as defaults into page
                    gf_GetUserPrefSetting(Me, Nothing, True)
                ElseIf Me.Page.Request.QueryString("TENew") IsNot Nothing Then
                    'Incase when TENew is true, Load defult values once from web.config
                    If gf_GetUserPrefSetting(Me, Nothing, False).defaultProject = "PREV" Then
                        gf_GetUserPrefSetting(Me, Nothing, True)
                    End If
                End If
            End If
            ' The preferred slip date fills both the textbox and the object; without one the date
            ' box is blanked.
            If gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_date <> Nothing Then
                txtDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_date)
                If _timeexpenseObj IsNot Nothing Then
                    _timeexpenseObj.slip_date = gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_date
                End If
            Else
                txtDate.Text = String.Empty
            End If
            ' When the preference asks for the current date and a client date is known, that date
            ' replaces the one set just above.
            If gf_GetUserPrefSetting(Me, Nothing, False).flagIsCurrentDate AndAlso Session("ClientDate") IsNot Nothing Then
                txtDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", Session("ClientDate"))
                If _timeexpenseObj IsNot Nothing Then
                    _timeexpenseObj.slip_date = Session("ClientDate").Date
                End If
            End If

            Dim empIDStr As Guid = Guid.Empty
            If gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_emp <> Guid.Empty Then
                empIDStr = gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_emp
                ' Records whether the date was blank before the employee change handler runs, so a
                ' blank date can be restored afterwards.
                Dim tempstring As Boolean = If(String.IsNullOrEmpty(txtDate.Text), True, False)

                ddEmployee_SelectedIndexChanged(Nothing, Nothing)
                ddlteemployee.SelectedIndex = -1
                If ddlteemployee.Items.FindByValue(empIDStr.ToString()) IsNot Nothing Then
                    ddlteemployee.Items.FindByValue(empIDStr.ToString()).Selected = True
                    txtEmpName.Text = ddlteemployee.SelectedItem.Text
                    HiddenEmpName.Value = ddlteemployee.SelectedValue
                    ' Taken back from the hidden field so the ID matches the selected item's
                    ' value.
                    empIDStr = Guid.Parse(HiddenEmpName.Value.Trim())
                End If
                If tempstring Then
                    txtDate.Text = String.Empty
                End If
            End If
            If gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_proj_id <> Guid.Empty Then
                HiddenProjectName.Value = gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_proj_id.ToString

                ' Loads the project's use-tasks flag (null counts as 0), name and number; if
                ' several rows come back, the last one's values stay.
                Dim dtProj As DataTable = TypeHelper.gf_GetDataTable("select ISNULL(flag_use_tasks_for_time, 0) as futft,project_name,project_number from project where project_id='" & HiddenProjectName.Value & "'")
                For Each drProj In dtProj.Rows
                    Hiddenusertaskfortask.Value = If(drProj("futft").ToString = "1", "1", "0")
                    pname.Value = CStr(drProj("project_name"))
                    pnumber.Value = CStr(drProj("project_number"))
                Next
                Dim projectGuid As Guid
                ' Tax details and the member rate are fetched only when the hidden value parses as
                ' a GUID.
                If Guid.TryParse(HiddenProjectName.Value, projectGuid) Then
                    lf_setTaxRelatedDetail(projectGuid)
                    ' Column 0 holds the rate; the role is matched by the text in column 1, or by
                    ' the value in column 2 when column 1 is null.
                    Dim dtRate As DataTable = Project_member.gf_GetMemberDetail(empIDStr, projectGuid) 'given current employee projectID
                    If dtRate IsNot Nothing AndAlso dtRate.Rows.Count > 0 Then
                        txtRate.Text = gf_ApplyCurrencyFormat((dtRate)(0)(0), 3)
                        hdnempRate.Value = dtRate(0)(0)
                        If dtRate(0)(1) IsNot DBNull.Value Then
                            If ddRole.Items.FindByText((dtRate(0)(1)).ToString()) IsNot Nothing Then
                                ddRole.SelectedIndex = -1
                                ddRole.Items.FindByText((dtRate(0)(1)).ToString()).Selected = True
                            End If
                        ElseIf dtRate(0)(2) IsNot DBNull.Value Then
                            ddRole.SelectedIndex = -1
                            ddRole.Items.FindByValue((dtRate(0)(2)).ToString().ToString()).Selected = True

                        End If
                    End If

                End If
            End If
            ' The slip type is compared without case: EXPENSE selects the expense option and
            ' clears _istime, and every other value means a time slip.
            If gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_type.ToUpper() = "EXPENSE" Then
                optExpense.Checked = True
                _istime = False
            Else
                optExpense.Checked = False
                _istime = True
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' set the time slip grid date
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SetGridDate()
        ' The grid date comes from the session, then the TEDate query value, then the employee's
        ' latest slip date; any exception is caught and ignored.
        Try
            Dim maxdate As String
            'If Time entry page is loaded through validation added whether shown below
            'the grid or on slipdetail page, date shoud be empty and should not be taken from session.
            If Session("gridDate") IsNot Nothing AndAlso IsDate(Session("gridDate")) Then
                ' A session date is kept as it is; lf_fillControl formats it into the textbox
                ' afterwards.
                maxdate = CStr(Session("gridDate"))
            Else
                ' In VB a missing parameter (Nothing) equals "", so both a missing and an empty
                ' TEDate take this branch.
                If Request.QueryString("TEDate") = "" Then
                    ' If the employee has no slips, the result is not a date and the textbox is
                    ' left unchanged.
                    maxdate = gf_ExecuteQueryScalar("SELECT MAX(Slip_Date) FROM Time_Expense WHERE user_ID='" & ddEmployee.SelectedValue & "' ", CType(Session("cnGlobal"), SqlClient.SqlConnection))
                    If IsDate(maxdate) Then
                        ' Builds the text as a three-letter weekday, the day without a leading
                        ' zero, the abbreviated month and the four-digit year.
                        txtGridDate.Text = CDate(maxdate).DayOfWeek.ToString.Substring(0, 3) + ", " + CDate(maxdate).Day.ToString + " " + CDate(maxdate).ToString("MMM") + ", " + CDate(maxdate).Year.ToString
                    End If
                Else
                    'Else condition written only when Request.QueryString("TEDate") is not null
                    'This is called in date verification process after date is changed
                    maxdate = CStr(CDate(Request.QueryString("TEDate")))
                    ' Uses the same format as above, built from the TEDate value.
                    txtGridDate.Text = CDate(Request.QueryString("TEDate")).DayOfWeek.ToString.Substring(0, 3) + ", " + CStr(CDate(Request.QueryString("TEDate")).Day()) + " " + CDate(Request.QueryString("TEDate")).ToString("MMM") + ", " + CStr(CDate(Request.QueryString("TEDate")).year)
                End If
            End If
            ' Stores maxdate even when it is not a date; lf_fillControl checks IsDate before it
            ' uses the session value.
            Session("gridDate") = maxdate
        Catch ex As Exception
        End Try
    End Sub
#End Region
#End Region

End Class

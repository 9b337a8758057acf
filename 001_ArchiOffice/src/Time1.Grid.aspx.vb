' Builds the weekly time-entry grid for a timesheet page, fills the employee dropdown, reacts to a
' change of employee, sets role and bill rate on a time or expense object, and works out week
' start dates. On the first request, Load stores the start of week, fills the employee list, sets
' the time card week and initializes the controls. The grid query reads its week from
' ViewState("TEWeek"), which fp_GetWeekStartDate writes, so that value must be set before the grid
' is filled. Filling the grid also sets the total hours and the session list of slip ids used for
' navigation.
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports ArchiOffice.AOCulture

Partial Public Class Time1
    Inherits System.Web.UI.Page

#Region " Controls "
#End Region

#Region " Global Variables "
#End Region

#Region " Grid Procedures "

    ''' <summary>
    ''' When pDayContext keeps its midnight default, the query covers the seven days starting at the
    ''' week start; any other value limits it to that one calendar day. Errors in the body are
    ''' swallowed, but the Finally block still sets the total hours.
    ''' </summary>
    Private Sub fp_FillTE_grid(Optional ByRef pDayContext As DateTime = #12:00:00 AM#)

        Dim LdtGrid As DataTable
        Dim limContext As Date
        Dim LCmdGetGridValues As System.Data.SqlClient.SqlCommand
        Dim isNewRow As Boolean
        Dim _dtSource As DataTable
        Dim _drSource As DataRow
        Dim TE_Date As DateTime

        Try
            ls_SQL = "SELECT  "

            'Slip_Type_ID removed from the query
            'Time TE_Type Client Extension Pack
            ls_SQL += "time_expense.time_expense_id as time_expense_id,time_expense.modified_by_id,time_expense.phase_id,time_expense.project_id,time_expense.job_code_id,"

            ' Description puts the task name first, then " / " and the slip description when a
            ' task exists. For example, task "Design" with description "Review" gives "Design /
            ' Review", and task "Design" with a null description gives "Design". Charge is 0 when
            ' charge_status_id is null, -1 or 0, and 1 otherwise.
            ls_SQL += "CONVERT(VARCHAR(10),Slip_Date,101) AS Slip_Date,Initials AS EmpName,p.project_name AS clc_project_name,p.project_number as clc_project_number,pp.phase_name as clc_display_phasename " & _
                       " , pjc.job_code_name  as job_code_name " & _
                       " ,case when LEN( pt.task)>0 then " & _
                       " pt.task + case when description is null then '' else ' / ' end +ISNULL( Description ,'')" & _
                       " else Description " & _
                       " end as Description, Description as tedesc , task_id,pt.task as  clc_display_taskname, case when charge_status_id is  null or charge_status_id= -1 or charge_status_id= 0 then 0  else 1 end   AS Charge    ,Hours,"
            ls_SQL += "REPLACE(REPLACE (Completion_Image,'media:///','../AO_Images/'),'IMAGE_PATH',@imagePath) AS Completion_Image,Time_Expense.bill_rate,tax1,tax2  "

            ' The SQL ends on an open WHERE, so each condition added below must join with AND, and
            ' the next piece must start with its own condition.
            ls_SQL += " ,Time_Expense.user_id,User_Table.initials,ISNULL(flag_use_tasks_for_time, 0) As FUTFT " &
                      "FROM Time_Expense  left JOIN User_Table ON Time_Expense.user_id = User_Table.user_id  " &
                      " left join project_phase pp on time_expense.phase_id=pp.project_phase_id   " &
                      " left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id   " &
                      " left join project_task pt on time_expense.task_id=pt.project_task_id  " &
                      " left JOIN project p on p.project_id=time_expense.project_id" &
                      " WHERE"

            ' The empty Guid is the blank item that fp_FillEmployeeDD adds for users who hold both
            ' view rights; selecting it leaves out the employee filter.
            If ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                ls_SQL += "  Time_Expense.user_id=@userId  And "
            End If
            ' The range is half open: a week starting on Sunday runs up to, but not including, the
            ' next Sunday.
            DateTime.TryParse(ViewState("TEWeek"), TE_Date)
            LCmdGetGridValues = CType(Session("cnGlobal"), SqlConnection).CreateCommand
            LCmdGetGridValues.Parameters.Add(New SqlClient.SqlParameter("@sDate", SqlDbType.DateTime)).Value = TE_Date
            LCmdGetGridValues.Parameters.Add(New SqlClient.SqlParameter("@eDate", SqlDbType.DateTime)).Value = TE_Date.AddDays(7)
            LCmdGetGridValues.Parameters.Add(New SqlClient.SqlParameter("@imagePath", SqlDbType.NVarChar)).Value = Convert.ToString(Session("IMAGE_PATH"))
            LCmdGetGridValues.Parameters.Add(New SqlClient.SqlParameter("@userId", SqlDbType.NVarChar)).Value = ddEmployee.SelectedValue

            If pDayContext = #12:00:00 AM# Then

                ls_SQL += " Slip_Date  >= @sDate AND Slip_Date < @eDate "
            Else
                ' Style 107 turns slip_date into month-day-year text and back again, which drops
                ' the time of day so that only the calendar day is compared. The parameter is sent
                ' as text, and as an empty string when gf_GetMeDate returns Nothing.
                ls_SQL += " Convert(DateTime, Convert(varchar(50), slip_date, 107))= @dayContext "
                LCmdGetGridValues.Parameters.Add(New SqlClient.SqlParameter("@dayContext", SqlDbType.NVarChar)).Value = If(gf_GetMeDate(pDayContext), "")
            End If
            ' Only slips with type 1 are shown in this grid.
            ls_SQL += " and slip_type_id=1 "
            ' Without view_all, the grid is limited to the logged-in user whatever the dropdown
            ' shows.
            If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_all") Then
                ls_SQL += " AND Time_Expense.user_id =@currentUserId "
                LCmdGetGridValues.Parameters.Add(New SqlClient.SqlParameter("@currentUserId", SqlDbType.NVarChar)).Value = Session("gs_user_id").ToString
            End If

            ls_SQL += "ORDER BY Slip_Date,Time_Expense.create_date DESC;"

            LCmdGetGridValues.CommandText = ls_SQL

            Dim LdaGrid As New SqlDataAdapter(LCmdGetGridValues)
            LdtGrid = New DataTable
            LdaGrid.Fill(LdtGrid)

            ' With no rows, a placeholder row is inserted so the grid still renders, and it is
            ' hidden after binding. Charge is set so the bound column has a value.
            If LdtGrid IsNot Nothing AndAlso LdtGrid.Rows.Count = 0 Then
                _drSource = LdtGrid.NewRow
                _drSource("Charge") = 0
                LdtGrid.Rows.InsertAt(_drSource, 0)
                isNewRow = True

            End If

            gridTE.DataSource = LdtGrid
            gridTE.DataBind()

            If isNewRow = True Then
                gridTE.Rows(0).Visible = False
            End If

            Try
                lbl_EmpNameAndWeekDay.Text = ddEmployee.SelectedItem.Text
            Catch ex As Exception

            End Try

            ' The header date falls back to the client's date unless the hidden field holds a
            ' "Div" marker. In that case the text before the first "*" is used.
            If (HiddenContextDayDate.Value = "" OrElse HiddenContextDayDate.Value.Contains("#12:00:00 AM#") OrElse Not HiddenContextDayDate.Value.Contains("Div")) Then
                txtSlipDateheader.Text = gf_ApplyDateFormat(Session("ClientDate").Date.ToString)
            Else
                txtSlipDateheader.Text = gf_ApplyDateFormat(Split(HiddenContextDayDate.Value, "*", -1, CompareMethod.Binary)(0))
            End If

            ' With no real rows, the slip id list becomes the quoted placeholder '1'. Otherwise it
            ' is built from time_expense_id, and a non-empty slipsNavigationID takes precedence.
            If LdtGrid Is Nothing OrElse LdtGrid.Rows.Count = 0 OrElse isNewRow Then
                Session("slipsid") = "'1'"
            ElseIf LdtGrid.Rows.Count > 0 Then
                Time_Expense.gf_SetSessionSlipsID(Me, LdtGrid, "time_expense_id", False, Nothing, Nothing)
                If Not String.IsNullOrEmpty(Session("slipsNavigationID").ToString) Then Session("slipsid") = Session("slipsNavigationID")
            End If


        Catch ex As Exception
        Finally
            If Not LdtGrid Is Nothing Then
                ' The total is the sum of Hours, and the placeholder row counts as 0.00.
                txttotaltime.Text = If(isNewRow, "0.00", LdtGrid.Compute("sum(Hours)", String.Empty).ToString)
                LdtGrid.Dispose()
            Else
                txttotaltime.Text = "0.00"
            End If
        End Try

    End Sub

    Private Sub Time1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' 10/04/2004  If Session becomes Invalid then direct the browser to Error Page.
            If Session("ID") <> Session.SessionID Then
                ' A session id that doesn't match the stored one writes the expiry message, and
                ' Response.End stops the rest of the request.
                MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            ' First request only: the start of week, the employee list, the week and then the
            ' controls are set up in that order. The hidden user id mirrors the chosen employee
            ' for the client side.
            If Not IsPostBack Then

                ViewState("StartOfWeek") = fp_getStartOfWeek()

                fp_FillEmployeeDD()

                fp_SetTimeCardWeek(False, True, False)
                gridTE_HiddenuserID.Value = ddEmployee.SelectedValue

                lf_InitializeControls(True)
            End If


            ' to allow postback triggered from javascript for displayReport
            If Request.Form(postEventSourceID) IsNot Nothing AndAlso
                Request.Form(postEventSourceID).ToUpper = "RUNREPORT" Then
                ' Script can raise a postback whose event source is "RUNREPORT", in any case, to
                ' run the report.
                RunReport()
            End If

            gf_AddDateFormatAndCurrencyInfo(Me)
            If IsPostBack = False Then
                ' The page view is recorded only on the first request.
                gf_SaveUserPageView(Me, SecModules.TimeExpense, "Time", "")
            End If
        Catch ex As Exception
            Throw
        Finally
            ' The hidden fields are registered in Finally, so they are emitted even when the block
            ' above throws.
            JS.RegisterHiddenField("hdnFlavour", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        End Try
        ' This runs after the Try block on every request, postbacks included.
        Call fp_EditAllUserTimeExpenseSecurity()

    End Sub

    Private Sub fp_FillEmployeeDD()
        Try
            Dim l_dt_EmployeeDD As Data.DataTable = New DataTable

            l_dt_EmployeeDD = TEDetail.gf_GetTEEmployees(Session("gs_user_id").ToString)

            ddEmployee.DataSource = l_dt_EmployeeDD
            ddEmployee.DataTextField = "User_Logon"
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()

            ' Users lacking either right get the first item.
            If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_all") _
               OrElse Not gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") Then
                ' Setting -1 and then 0 selects the first employee. Users lacking either right get
                ' no blank "all" item.
                ddEmployee.SelectedIndex = -1
                ddEmployee.SelectedIndex = 0
            Else

                ddEmployee.SelectedIndex = -1
                ' Users with both rights get a blank first item whose value is the empty Guid,
                ' which the grid query treats as all employees.
                ddEmployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
            End If


            Dim blnuserselected As Boolean = False

            ' The flag tells cmdMe_Click whether an employee was chosen earlier, which
            ' ddEmployee_SelectedIndexChanged records in session.
            If Session("TEselectedEmpID") IsNot Nothing Then
                blnuserselected = True
            End If

            cmdMe_Click(Nothing, Nothing, blnuserselected)

        Catch ex As Exception
        End Try

    End Sub

#End Region

    Private Sub ddEmployee_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddEmployee.SelectedIndexChanged
        ' Clears the buffer state and rebuilds the week for the new employee. The choice is saved
        ' in session so that a later fill of the list knows a selection exists.
        hdnBufferState.Value = 0
        fp_SetTimeCardWeek(False, True, True)

        gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
        Session("TEselectedEmpID") = ddEmployee.SelectedValue
        lf_InitializeControls(True)
    End Sub

    ''' <summary>
    ''' Sets role and bill rate on obj and adds the names of the fields it set to ParamFieldList.
    ''' The rate is tried in this order: job code rate, project member rate, HR cost rate, default
    ''' cost rate.
    ''' </summary>
    Public Shared Sub gf_SetJobCodeRate(ByRef obj As Time_Expense, ByRef ParamFieldList As System.Collections.ArrayList, Optional ByVal isprojectchanged As Boolean = True, _
                                        Optional ByVal isexpense As Boolean = False, Optional ByVal isjobcodechanged As Boolean = False)
        Dim Ldt_Memberdt As DataTable
        Dim lDecJobCodeRate As Decimal
        Dim tmpdecimal As Decimal
        Ldt_Memberdt = Project_member.gf_GetMemberDetail(obj.user_id, obj.project_id)

        ' Role is copied only when the project changed or the slip is an expense and a membership
        ' row exists. Guid.TryParse leaves role_id as Guid.Empty when the text doesn't parse.
        If (isprojectchanged = True Or isexpense = True) AndAlso Ldt_Memberdt IsNot Nothing AndAlso Ldt_Memberdt.Rows.Count > 0 Then
            Dim trolestr = Ldt_Memberdt(0)("role_id").ToString()
            Guid.TryParse(trolestr, obj.role_id)
            ParamFieldList.Add("role_id")
            obj.employee_role = Ldt_Memberdt(0)("member_role").ToString()
            ParamFieldList.Add("employee_role")
        End If

        ' Type 2 slips keep their bill rate, and the field is only flagged.
        If obj.slip_type_id = 2 Then
            ParamFieldList.Add("bill_rate")
            Exit Sub
        End If

        ' Without a job code, the rate is left as it is, but the field is still flagged below.
        If obj.job_code_id <> Guid.Empty Then

            lDecJobCodeRate = project_job_code.gf_GetBillRate(obj.job_code_id)

            ' An existing non-zero rate is kept unless the job code changed.
            If obj.bill_rate = 0# OrElse isjobcodechanged Then

                ' A job code rate of -1 or 0 means none, so the member rate is used. For example,
                ' job code rate 0 with member rate 120 gives 120. With no membership row, the rate
                ' is left as it was.
                If lDecJobCodeRate = -1 OrElse lDecJobCodeRate = 0 Then


                    If Ldt_Memberdt IsNot Nothing AndAlso Ldt_Memberdt.Rows.Count > 0 Then
                        If Decimal.TryParse(Ldt_Memberdt(0)("bill_rate").ToString(), tmpdecimal) Then
                            obj.bill_rate = tmpdecimal
                        Else
                            obj.bill_rate = 0
                        End If
                    End If

                Else

                    obj.bill_rate = lDecJobCodeRate
                End If

                ' If Project Member BR and Job Code BR is not availbale then need to get Cost Rate from User HR
                If obj.bill_rate = 0 Then
                    Dim strsql As String

                    strsql = " SELECT user_hr.cost_rate, preferences_user_defaults.cost_rate as default_cost_rate  " &
                             " FROM user_table as usertable, user_hr, preferences_user_defaults  " &
                             " WHERE usertable.user_id = '" & obj.user_id.ToString & "'  " &
                             " AND user_hr.user_hr_id = usertable.user_hr_id   " &
                             " AND preferences_user_defaults.ol_client_id = 1"

                    Ldt_Memberdt = TypeHelper.gf_GetDataTable(strsql)

                    If Ldt_Memberdt IsNot Nothing AndAlso Ldt_Memberdt.Rows.Count > 0 Then
                        If Decimal.TryParse(Ldt_Memberdt(0)("cost_rate").ToString(), tmpdecimal) Then
                            obj.bill_rate = tmpdecimal
                        Else
                            If Decimal.TryParse(Ldt_Memberdt(0)("default_cost_rate").ToString(), tmpdecimal) Then
                                obj.bill_rate = tmpdecimal
                            Else
                                obj.bill_rate = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The field is flagged on every path, because the type 2 path flags it before exiting.
        ParamFieldList.Add("bill_rate")

    End Sub


    ''' <summary>
    ''' DatePart("w") gives the 1-based position of pDate in a week that starts on pStartOfWeek. Day
    ''' minus that position plus 1 is the first day of the week. A Wednesday in a week starting
    ''' Sunday gives 4, so the result is 3 days earlier. DateSerial rolls a day of 0 or less back
    ''' into the previous month: a Tuesday on the 2nd gives 0, which is the last day of the previous
    ''' month, a Sunday.
    ''' </summary>
    Private Function fp_GetWeekStartDate(ByVal pDate As Date, Optional ByVal pStartOfWeek As Microsoft.VisualBasic.FirstDayOfWeek = Microsoft.VisualBasic.FirstDayOfWeek.Sunday) As Date
        Dim ldt_weekstart As Date
        ldt_weekstart = DateAndTime.DateSerial(DateAndTime.Year(pDate),
                                               DateAndTime.Month(pDate),
                                               (Day(pDate) - DateAndTime.DatePart("w", pDate, pStartOfWeek,
                                               Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1))
        ' The grid query reads this value as the start of its seven-day range.
        ViewState("TEWeek") = ldt_weekstart

        ' The same calculation on the client's date stores the start of the current week.
        ViewState("StartOfWeekToday") = DateAndTime.DateSerial(DateAndTime.Year(Session("ClientDate")),
                                               DateAndTime.Month(Session("ClientDate")),
                                               (Day(Session("ClientDate")) - DateAndTime.DatePart("w", Session("ClientDate"), pStartOfWeek,
                                               Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1))

        Return ldt_weekstart
    End Function

End Class

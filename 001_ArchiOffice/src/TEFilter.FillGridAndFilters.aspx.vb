Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class TEFilter
    Inherits System.Web.UI.Page



    Private Sub fp_FillGrid(Optional ByVal pPageIndex As Integer = 0)
        Dim str As String
        Try
            ' Condition gathers the same filter clauses as str, but without the SELECT and FROM
            ' parts. It feeds both total queries below and is saved in Session("TeFilerBY").
            Dim Condition = " WHERE "
            Dim dt As New DataTable

            ' Adding "" turns a missing ViewState entry into an empty string, so the first load
            ' sorts by slip_date.
            If ViewState("OrderBy") & "" = "" Then
                ViewState("OrderBy") = "slip_date"
            End If

            str += "SELECT " & _
    " document_id AS HasAttachment," & _
    "time_expense_id AS TEID," & _
    "invoice_id," & _
    "invoiced_amount," & _
    "total_with_tax," & _
    "Slip_Date ," & _
    "user_table.user_id,user_table.initials AS clc_user_name," & _
    " p.Project_Number + ' : ' + p.Project_Name AS project_name," & _
    " pp.phase_name as phase_name," & _
    "pjc.job_code_name AS job_code_name," & _
    "pt.task AS Task," & _
    " CASE when pt.task  is null then '' else pt.task +'/' end +isnull(time_expense.description,'') as taskDescription," & _
    "Hours,total ,slip_type_id, " & _
    " REPLACE(REPLACE (Completion_Image,'media:///','../AO_Images/'),'IMAGE_PATH','../AO_Images/') AS Completion_Image," & _
    "Time_Expense.charge_status_id,Time_Expense.phase_id,p.project_id,Time_Expense.job_code_id,description " & _
    " FROM Time_Expense "

            ' Left joins keep slips that have no user, phase, job code, task or project. The
            ' trailing WHERE is always added and is dropped at the cleanup below when no filter
            ' follows it.
            str += " left JOIN User_Table ON Time_Expense.user_id = User_Table.user_id  " & _
   " left join project_phase pp on time_expense.phase_id=pp.project_phase_id   " & _
   " left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id   " & _
   " left join project_task pt on time_expense.task_id=pt.project_task_id  " & _
    " left JOIN project p on p.project_id=time_expense.project_id" & _
    " WHERE "

            ' Each active filter appends its clause ending in "And", and the cleanup trims the
            ' last one. The chosen value is kept in Session, and an empty string is stored when
            ' the filter is cleared.
            If ddProject.SelectedValue <> "" Then
                str += " Time_Expense.project_id='" & ddProject.SelectedValue.Replace("'", "''") & "' And "
                Condition += " Time_Expense.project_id='" & ddProject.SelectedValue.Replace("'", "''") & "' And "
                Session("TEFilter_ddlProjectNo") = ddProject.SelectedValue.ToString
            Else
                Session("TEFilter_ddlProjectNo") = ""
            End If
            If ddStatus.SelectedValue <> "" Then
                ' The status value is wrapped in % so it matches anywhere in the image text. For
                ' example, "slip_hold" matches any Completion_Image that contains that text.
                str += " Completion_Image  like '%" & ddStatus.SelectedValue.Replace("'", "''") & "%' And "
                Condition += " Completion_Image  like '%" & ddStatus.SelectedValue.Replace("'", "''") & "%' And "
                Session("TEFilter_ddlStatus") = ddStatus.SelectedValue.ToString
            Else
                Session("TEFilter_ddlStatus") = ""
            End If
            If ddProjectPhase.SelectedValue <> "" Then
                ' The value has no % added, so LIKE matches the slip's stored display phase name
                ' exactly, unless the name itself holds wildcard characters.
                str += " time_expense.clc_display_phasename LIKE '" & ddProjectPhase.SelectedValue.Replace("'", "''") & "' And "
                Condition += " time_expense.clc_display_phasename LIKE '" & ddProjectPhase.SelectedValue.Replace("'", "''") & "' And "
                Session("TEFilter_ddlProjectPhase") = ddProjectPhase.SelectedValue.ToString
            Else
                Session("TEFilter_ddlProjectPhase") = ""
            End If
            If ddProjectJobcode.SelectedValue <> "" Then
                str += " time_expense.clc_display_jobcodename LIKE '" & ddProjectJobcode.SelectedValue.Replace("'", "''") & "' And "
                Condition += " time_expense.clc_display_jobcodename LIKE '" & ddProjectJobcode.SelectedValue.Replace("'", "''") & "' And "
                Session("TEFilter_ddlProjectJobcode") = ddProjectJobcode.SelectedValue.ToString
            Else
                Session("TEFilter_ddlProjectJobcode") = ""
            End If
            If (ddType.SelectedValue <> "") Then
                ' The value is parsed as an integer under the invariant culture. A non-numeric
                ' value throws, and the outer catch then shows the load error alert.
                Dim slipTypeId As Integer = Integer.Parse(ddType.SelectedValue, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
                str += " slip_type_id=" & slipTypeId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " And "
                Condition += " slip_type_id=" & slipTypeId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " And "
                ' Type 2 shows only the expense total, and type 1 shows hours and time total. With
                ' no type chosen, all three totals are shown.
                If ddType.SelectedValue = "2" Then
                    txtexpense.Visible = True
                    lblExpense.Visible = True
                    txthours.Visible = False
                    lblhours.Visible = False
                    txttime.Visible = False
                    lblTime.Visible = False
                Else
                    txtexpense.Visible = False
                    lblExpense.Visible = False
                    txthours.Visible = True
                    lblhours.Visible = True
                    txttime.Visible = True
                    lblTime.Visible = True
                End If

                Session("TEFilter_ddlType") = ddType.SelectedValue.ToString
            Else
                txtexpense.Visible = True
                lblExpense.Visible = True
                txthours.Visible = True
                lblhours.Visible = True
                txttime.Visible = True
                lblTime.Visible = True
                Session("TEFilter_ddlType") = ""
            End If
            If (ddEmployee.SelectedValue <> "") Then
                str += " Time_Expense.user_id='" & ddEmployee.SelectedValue.Replace("'", "''") & "' And  "
                Condition += " Time_Expense.user_id='" & ddEmployee.SelectedValue.Replace("'", "''") & "' And  "
                Session("TEFilter_ddEmployee") = ddEmployee.SelectedValue.ToString
            Else
                Session("TEFilter_ddEmployee") = ""
            End If

            Dim sFromDate, sToDate As String
            ' Both bounds are rebuilt with CDate and written as yyyyMMdd HH:mm:ss under the
            ' invariant culture, so the SQL literal does not depend on the user's date format. If
            ' only one end is given, only that bound is applied.
            If drSlipsDate.FromDate IsNot Nothing AndAlso drSlipsDate.ToDate IsNot Nothing Then
                sFromDate = CStr(drSlipsDate.FromDate.Value)
                sToDate = CStr(drSlipsDate.ToDate.Value)
                str += " slip_date>='" & CDate(sFromDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' AND slip_date <='" & CDate(sToDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' And "
                Condition += " slip_date>='" & CDate(sFromDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' AND slip_date <='" & CDate(sToDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' And "
                Session("TEFilter_txtFromDate") = CDate(sFromDate)
                Session("TEFilter_txtdateto") = CDate(sToDate)

            ElseIf drSlipsDate.FromDate IsNot Nothing Then
                sFromDate = CStr(drSlipsDate.FromDate.Value)
                str += " slip_date>='" & CDate(sFromDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' And  "
                Condition += " slip_date>='" & CDate(sFromDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' And  "
                Session("TEFilter_txtFromDate") = CDate(sFromDate)

            ElseIf drSlipsDate.ToDate IsNot Nothing Then
                sToDate = CStr(drSlipsDate.ToDate.Value)
                str += " slip_date <='" & CDate(sToDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' And "
                Condition += " slip_date <='" & CDate(sToDate).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' And "
                Session("TEFilter_txtdateto") = CDate(sToDate)
            End If
            ' Users without view_all only see their own slips, taken from Session("gs_user_id").
            If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_all") Then
                str += "  Time_Expense.user_id ='" & Session("gs_user_id").ToString().Replace("'", "''") & "' And "
                Condition += "  Time_Expense.user_id ='" & Session("gs_user_id").ToString().Replace("'", "''") & "' And "
            End If

            ' When no filter was added, the text ends in WHERE. That one " WHERE " is replaced by
            ' a space, leaving a plain FROM with joins.
            str = If(Trim(str).EndsWith("WHERE"), Replace(str, " WHERE ", " "), str)
            ' This cuts the final "And" after trimming. For example, "... project_id='x' And  "
            ' becomes "... project_id='x'". The check is case-sensitive, and every clause above
            ' ends in "And".
            str = If(Trim(str).EndsWith("And"), Trim(str).Substring(0, Trim(str).Length - 3), str)
            Condition = If(Trim(Condition).EndsWith("WHERE"), Replace(Condition, " WHERE ", " "), Condition)
            Condition = If(Trim(Condition).EndsWith("And"), Trim(Condition).Substring(0, Trim(Condition).Length - 3), Condition)

            ' The count query is stored URL-encoded and without ORDER BY.
            hdnShowTotalRecordsSQL.Value = str
            hdnShowTotalRecordsSQL.Value = HttpUtility.UrlEncode(hdnShowTotalRecordsSQL.Value)
            If Not Me.ViewState("OrderBy") Is Nothing Then
                str += " ORDER BY  " & Me.ViewState("OrderBy") & ""
            End If
            ' The saved grid SQL includes the ORDER BY, unlike the hidden count query.
            Me.ViewState("gridSQL") = str


            Dim dataView As DataView = dt.DefaultView
            If Me.ViewState("SortExpression") IsNot Nothing Then
                dataView.Sort = String.Format("{0} {1}", Me.ViewState("SortExpression").ToString(), Me.ViewState("SortOrder").ToString())
            End If
            ' The SQL is passed upper-cased, with the page size from hdnPageSize. The start index
            ' comes from ViewState and defaults to 1.
            OptimizedGridLoading(gridTimeExpense, CInt(hdnPageSize.Value), str.ToUpper, If(Not Me.ViewState("startIndex") = Nothing, Me.ViewState("startIndex"), 1), hdnSelectedPage, hdnTotalRecords, CStr(Me.ViewState("CreateOrLoadPage")), 10)
            ' TryCast gives Nothing when the grid's source is not a DataTable, and that Nothing is
            ' what gf_SetSessionSlipsID then receives.
            dt = TryCast(gridTimeExpense.DataSource, DataTable)

            ' This is the time aggregate: hours and total summed over the same joins and filters
            ' as the grid.
            Dim str_agg = "SELECT isnull(Sum(isnull(Hours,0)),0) as time_agg_time_hours,Sum(isnull(total,0)) as time_agg_time_total " &
            " FROM Time_Expense" &
            " LEFT JOIN User_Table ON Time_Expense.user_id = User_Table.user_id" &
            " LEFT JOIN project_phase pp ON time_expense.phase_id = pp.project_phase_id" &
            " LEFT JOIN project_job_code pjc ON time_expense.job_code_id = pjc.project_job_code_id" &
            " LEFT JOIN project_task pt ON time_expense.task_id = pt.project_task_id" &
            " LEFT JOIN project p ON p.project_id = time_expense.project_id "

            If Not String.IsNullOrEmpty(Condition) Then
                ' With no type filter, the query is limited to slip_type_id 1. If Condition
                ' reduced to blank, its own WHERE is written first. For example, " " becomes "
                ' WHERE SLIP_TYPE_ID = 1  AND SLIP_TYPE_ID = 1". With a type filter, Condition
                ' already fixes the type and is used as is.
                If Condition.ToUpper.IndexOf("SLIP_TYPE_ID") = -1 Then
                    str_agg += (If(String.IsNullOrWhiteSpace(Condition) OrElse String.IsNullOrEmpty(Condition), " WHERE SLIP_TYPE_ID = 1 ", Condition) & " AND SLIP_TYPE_ID = 1")
                Else
                    str_agg += Condition
                End If
            End If

            Dim dt_agg As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), str_agg)

            ' The expense total uses the same joins and Condition, forced to slip_type_id 2 when
            ' no type filter is set.
            str_agg = "SELECT isnull(Sum(isnull(total,0)),0) as time_agg_exp_total " &
            " FROM Time_Expense" &
            " LEFT JOIN User_Table ON Time_Expense.user_id = User_Table.user_id" &
            " LEFT JOIN project_phase pp ON time_expense.phase_id = pp.project_phase_id" &
            " LEFT JOIN project_job_code pjc ON time_expense.job_code_id = pjc.project_job_code_id" &
            " LEFT JOIN project_task pt ON time_expense.task_id = pt.project_task_id" &
            " LEFT JOIN project p ON p.project_id = time_expense.project_id "

            If Not String.IsNullOrEmpty(Condition) Then
                If Condition.ToUpper.IndexOf("SLIP_TYPE_ID") = -1 Then
                    str_agg += (If(String.IsNullOrWhiteSpace(Condition) OrElse String.IsNullOrEmpty(Condition), " WHERE SLIP_TYPE_ID = 2 ", Condition) & " AND SLIP_TYPE_ID = 2")
                Else
                    str_agg += Condition
                End If
            End If

            time_agg_exp_total = CDec(gf_ExecuteQueryScalar(str_agg, CType(Session("cnGlobal"), SqlConnection)))
            ' Rounds to three places, with halves going away from zero. For example, 12.3455
            ' becomes 12.346.
            time_agg_exp_total = Math.Round(Convert.ToDecimal(time_agg_exp_total), 3, MidpointRounding.AwayFromZero)
            Dim ex As Exception
            ' Hours are assigned before the total. If the total's SUM comes back as DBNull,
            ' Convert.ToDecimal throws and the catch leaves time_agg_time_total at its previous
            ' value.
            If (Not dt_agg Is Nothing) AndAlso dt_agg.Rows.Count > 0 Then
                Try
                    time_agg_time_hours = Math.Round(Convert.ToDecimal(dt_agg.Rows(0).Item("time_agg_time_hours")), 3, MidpointRounding.AwayFromZero)
                    time_agg_time_total = Math.Round(Convert.ToDecimal(dt_agg.Rows(0).Item("time_agg_time_total")), 3, MidpointRounding.AwayFromZero)

                Catch ex
                End Try
            End If
            ' The saved filter keeps its leading WHERE when any filter is active.
            Session("TeFilerBY") = Condition
            Dim ProjectID = New List(Of String)()
            Dim PhaseID = New List(Of String)()
            ' ProjectID and PhaseID are passed in empty and read afterwards to find which projects
            ' and phases the loaded slips span.
            Time_Expense.gf_SetSessionSlipsID(Me, dt, "TEID", True, ProjectID, PhaseID)

            ' The navigation id list is copied to SLISPIDLIST, and the single slip id is cleared.
            Session("SLISPIDLIST") = Session("slipsNavigationID")
            Session("slipsid") = Nothing
            'region set project ids and phase ids
            If Not ProjectID Is Nothing Then
                If ProjectID.Count > 1 Then
                    ' The "MoreThanOne" marker is not a GUID, so lnkBill_Click's Guid.Parse throws
                    ' on it. It also never equals a project id in btnUpdateProject_Click's
                    ' comparison.
                    hdnProjectID.Value = "MoreThanOne"

                ElseIf ProjectID.Count = 1 Then
                    hdnProjectID.Value = ProjectID(0).ToString
                Else
                    hdnProjectID.Value = ""
                End If
            Else
                hdnProjectID.Value = ""
            End If

            If Not PhaseID Is Nothing Then
                If PhaseID.Count > 1 Then
                    hdnPhaseID.Value = "MoreThanOne"

                ElseIf PhaseID.Count = 1 Then
                    hdnPhaseID.Value = PhaseID(0).ToString
                    ' newPhaseID is only set when exactly one phase is present.
                    ' btnUpdatePhJb_Click parses it for phase changes.
                    newPhaseID.Value = hdnPhaseID.Value
                Else
                    hdnPhaseID.Value = ""
                End If
            Else
                hdnPhaseID.Value = ""
            End If
            'endregion
        Catch ex As Exception
            ' Any failure while building or loading shows one generic alert. The grid and totals
            ' keep whatever was already assigned.
            ClientScript.RegisterStartupScript(Me.GetType(), "TEFilterGridError", "alert('Time and expense slips could not be loaded.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' The source is reset to Nothing before the new table is set. DataBind is skipped when the
    ''' table is Nothing.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As GridView, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable
        ' With at most one page, a selected row past the first is moved up by one.
        If grid.PageCount <= 1 Then
            If Not grid.PageCount > grid.PageCount Then
                If grid.SelectedIndex > 0 Then
                    grid.SelectedIndex = grid.SelectedIndex - 1
                End If
            End If
        End If
        If pTable IsNot Nothing Then
            grid.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Lists the employees returned for the current user, showing the logon name with the user id
    ''' as the value.
    ''' </summary>
    Private Sub fp_FillEmployeeDD()
        Try
            Dim dt As New DataTable
            dt = TEDetail.gf_GetTEEmployees(Session("gs_user_id").ToString)
            ddEmployee.DataSource = dt
            ddEmployee.DataTextField = "User_Logon"
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()


            ' Lacking either view right, no blank entry is added and the first employee is
            ' preselected. fp_FillGrid then filters by that user. With both rights, a blank first
            ' entry stands for every employee.
            If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_all") OrElse Not gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") Then
                ' The index is cleared before 0 is set, so the first item is selected even if
                ' another one already was.
                ddEmployee.SelectedIndex = -1
                ddEmployee.SelectedIndex = 0

            Else

                Dim li As New ListItem("", "")
                ddEmployee.Items.Insert(0, li)
            End If
        Catch exc As Exception
        End Try
    End Sub
    ''' <summary>
    ''' One query feeds both project lists, and both use project_id as the value so the change
    ''' handlers can mirror selections. UPPER makes the TEMPLATE exclusion ignore case.
    ''' </summary>
    Private Sub fp_FillProjectDD()
        Try
            Dim dt As New DataTable
            dt = TypeHelper.gf_GetDataTable("SELECT DISTINCT project_name, project_number, project.project_id " & _
                                   " FROM project WHERE UPPER(status) <> 'TEMPLATE' ORDER BY project_name, project_number")
            ddProjectName.DataSource = dt
            ddProjectName.DataTextField = "project_name"
            ddProjectName.DataValueField = "project_id"
            ddProjectName.DataBind()
            Dim lst As New ListItem("", "")
            ddProjectName.Items.Insert(0, lst)
            Dim dv As DataView = dt.DefaultView
            ' ToTable copies the view in project-number order for the number list. The name list
            ' keeps the query's name order.
            dv.Sort = "project_number asc"
            dt = dv.ToTable()
            ddProject.DataSource = dt.DefaultView
            ddProject.DataTextField = "project_number"
            ddProject.DataValueField = "project_id"
            ddProject.DataBind()
            Dim li As New ListItem("", "")
            ddProject.Items.Insert(0, li)
        Catch exc As Exception
            ClientScript.RegisterStartupScript(Me.GetType(), "TEFilterProjectError", "alert('Projects could not be loaded.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike fp_FillProjectDD, this list includes template projects and has no ORDER BY.
    ''' </summary>
    Private Sub fp_FillProjectnameDD()
        Try
            Dim dt As New DataTable
            Dim str = "SELECT project_name,Project.Project_ID From Project;"

            dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), str)
            ddProjectName.DataSource = dt
            ddProjectName.DataTextField = "project_name"
            ddProjectName.DataValueField = "Project_ID"
            ddProjectName.DataBind()
            Dim li As New ListItem("", "")
            ddProjectName.Items.Insert(0, li)
        Catch exc As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each ID is a fragment that fp_FillGrid matches with LIKE '%ID%' against Completion_Image.
    ''' The blank first entry means no status filter.
    ''' </summary>
    Private Sub fp_FillProjectStatus()
        Try
            Dim dt = New DataTable
            dt.Columns.Add("ID")
            dt.Columns.Add("Status")
            Dim dr = dt.NewRow
            dr.Item(0) = "slip_Approved"
            dr.Item(1) = "Approved"
            dt.Rows.Add(dr)


            dr = dt.NewRow
            dr.Item(0) = "slip_incomplete"
            dr.Item(1) = "Incomplete"
            dt.Rows.Add(dr)

            dr = dt.NewRow
            dr.Item(0) = "slip_complete"
            dr.Item(1) = "Complete"
            dt.Rows.Add(dr)

            dr = dt.NewRow
            dr.Item(0) = "slip_draft"
            dr.Item(1) = "Draft"
            dt.Rows.Add(dr)

            dr = dt.NewRow
            dr.Item(0) = "slip_billed"
            dr.Item(1) = "Billed"
            dt.Rows.Add(dr)

            dr = dt.NewRow
            dr.Item(0) = "slip_hold"
            dr.Item(1) = "Hold"
            dt.Rows.Add(dr)

            ddStatus.DataSource = dt
            ddStatus.DataTextField = "Status"
            ddStatus.DataValueField = "ID"
            ddStatus.DataBind()
            Dim li As New ListItem("", "")
            ddStatus.Items.Insert(0, li)
        Catch exc As Exception

        End Try

    End Sub
    ''' <summary>
    ''' IDs 1 and 2 match the slip_type_id values that fp_FillGrid parses and that the total queries
    ''' use for time and expense.
    ''' </summary>
    Private Sub fp_FillType()
        Try
            Dim dt = New DataTable()
            Dim dr As DataRow
            dt.Columns.Add("ID")
            dt.Columns.Add("Type")
            dr = dt.NewRow
            dr.Item(0) = 1
            dr.Item(1) = "Time"
            dt.Rows.Add(dr)

            dr = dt.NewRow
            dr.Item(0) = 2
            dr.Item(1) = "Expense"
            dt.Rows.Add(dr)
            ddType.DataSource = dt
            ddType.DataTextField = "Type"
            ddType.DataValueField = "ID"
            ddType.DataBind()
            Dim li As New ListItem("", "")
            ddType.Items.Insert(0, li)
        Catch exc As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Setting SelectedValue to a value missing from the name list throws. The catch then skips the
    ''' phase reload and the grid refill.
    ''' </summary>
    Private Sub ddProject_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddProject.SelectedIndexChanged
        Try
            ResetOptimizedGridLoading()
            ' Mirrors the selection into the name list, which shares the same project_id values.
            ddProjectName.SelectedValue = ddProject.SelectedValue
            If ddProject.SelectedValue IsNot Nothing Then
                fp_FillProjectPhase(ddProject.SelectedValue)
            Else
                fp_FillProjectPhase("")
            End If
            fp_FillProjectPhase(ddProject.SelectedValue)
            fp_FillGrid(0)
        Catch exc As Exception
        End Try

    End Sub
    ''' <summary>
    ''' This is the same flow as ddProject_SelectedIndexChanged, with the roles of the two lists
    ''' swapped.
    ''' </summary>
    Private Sub ddProjectName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddProjectName.SelectedIndexChanged
        Try
            ResetOptimizedGridLoading()
            ddProject.SelectedValue = ddProjectName.SelectedValue
            If ddProjectName.SelectedValue IsNot Nothing Then
                fp_FillProjectPhase(ddProjectName.SelectedValue)
            Else
                fp_FillProjectPhase("")
            End If
            fp_FillProjectPhase(ddProjectName.SelectedValue)
            fp_FillGrid(0)
        Catch exc As Exception
        End Try

    End Sub
    ''' <summary>
    ''' One handler serves five filter lists. Each change resets the optimized loading and refills
    ''' the grid.
    ''' </summary>
    Private Sub ddEmployee_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddProjectPhase.SelectedIndexChanged, ddProjectJobcode.SelectedIndexChanged, ddStatus.SelectedIndexChanged, ddType.SelectedIndexChanged, ddEmployee.SelectedIndexChanged
        Try
            ResetOptimizedGridLoading()
            fp_FillGrid(0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers, so the totals shown are the ones from the last
    ''' fp_FillGrid. Values that are not set show as 0.00.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Try
            If time_agg_time_hours.HasValue Then
                txthours.Text = CStr(time_agg_time_hours.Value)
            Else
                txthours.Text = "0.00"
            End If
            If time_agg_time_total.HasValue Then
                txttime.Text = CStr(time_agg_time_total.Value)
            Else
                txttime.Text = "0.00"
            End If
            If time_agg_exp_total.HasValue Then
                txtexpense.Text = CStr(time_agg_exp_total.Value)
            Else
                txtexpense.Text = "0.00"
            End If

            ' Without view_values, the money fields are hidden with CSS but still rendered. The
            ' hours total stays visible.
            If Not gf_GetOneSecurity(SecModules.TimeExpense, "view_values") Then
                lblTime.Style.Add("display", "none")
                lblExpense.Style.Add("display", "none")
                txttime.Style.Add("display", "none")
                txtexpense.Style.Add("display", "none")

            End If

            ' Only the two money boxes get the currency format, and hours are shown as stored.
            AOCulture.gf_ApplyFormat(AOCulture.Format.AOCurrency, txttime, txtexpense)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The new index is kept in ViewState and on the grid before the refill.
    ''' </summary>
    Private Sub gridTimeExpense_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridTimeExpense.PageIndexChanging
        Try
            ViewState("GridCurrentPageIndex") = e.NewPageIndex
            gridTimeExpense.PageIndex = e.NewPageIndex
            fp_FillGrid()
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every header cell gets a "Sort by" tooltip, including columns that cannot be sorted.
    ''' </summary>
    Private Sub gridTimeExpense_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTimeExpense.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To gridTimeExpense.Columns.Count - 1
                Dim sTooltip As String = "Sort by " & gridTimeExpense.Columns(i).HeaderText
                e.Row.Cells(i).ToolTip = sTooltip
            Next
        End If
        Try

            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim ImgAttach As Image = DirectCast(e.Row.FindControl("ImgAttach"), Image)
                ' GridView renders an empty bound cell as "&nbsp;", so any other text in cell 0,
                ' the document id, means the slip has an attachment.
                If e.Row.Cells(0).Text <> "&nbsp;" Then
                    ImgAttach.ImageUrl = "../AO_Images/attach16_d.gif"
                Else
                    ImgAttach.Visible = False
                End If
            End If

        Catch exc As Exception
        End Try
    End Sub

    Private Sub gridTimeExpense_SelectedIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles gridTimeExpense.SelectedIndexChanging

    End Sub


End Class

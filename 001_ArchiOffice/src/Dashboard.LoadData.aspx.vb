Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Configuration
Partial Public Class Dashboard
    Inherits System.Web.UI.Page

#Region "Load Data Methods"
    ' ************************************************************************************************
    ' fp_BuildDashboard
    '
    ' Description: fills data for information grids
    '
    ' Parameters: none
    '
    ' Returns: None
    ' ************************************************************************************************
    Private Sub fp_BuildDashboard()

        'Fill News widget
        fp_ReadNews()
        'Fill Time and Expense slips grid
        fp_GetTimeExpenseSlips(False, lf_GetSortOrder("grid_TimeAndExpense_Dashboard", "time_expense_id ASC"))

        'Fill Appointments and Milestones grid
        fp_GetAppointmentsAndMilestones(False, lf_GetSortOrder("grid_Appointments_Dashboard", "E.start_datetime ASC"))

        'Fill To Do Lists
        fp_GetToDoLists(False, lf_GetSortOrder("grid_ToDo_Dashboard", "E.event_id ASC"))

        'Fill Contact grid
        fp_GetContacts(lf_GetSortOrder("grid_Contacts", "contact_name ASC"))

        'Fill Project grid
        fp_GetProjects(lf_GetSortOrder("grid_Projects", "P.project_number ASC"))

        fp_fillChartFilters()

        'get Project performance
        fp_GetProjectsPerformance(lf_GetSortOrder("grid_project_performance", "iProfitCash"))
        'get Project performance Accured
        fp_GetProjectsPerformanceAccured(lf_GetSortOrder("gridProjectPerformanceAccured", "iProfitCash"))
        'Fill Connected Users grid
        fp_GetConnectedUsers(lf_GetSortOrder("grdConnectedUSers", "clc_user_name"))
        If Session("SecDashBoard")(1) IsNot Nothing Then
            If (Session("SecDashBoard")(1) <> "0") Then
            End If
        End If

    End Sub
    ' ************************************************************************************************
    ' fp_fillChartFilters
    '
    ' Description: fills filter controls for charts
    '
    ' Parameters: None
    '
    ' Returns: None
    ' ************************************************************************************************
    Protected Sub fp_fillChartFilters()
        Dim strSql As String
        Try
            strSql = ""

            ' LEN(department)>0 drops departments stored as empty strings, and NULL departments
            ' drop out as well because LEN(NULL) is NULL and the comparison is not true. DISTINCT
            ' leaves one check box per department name.
            strSql = "SELECT DISTINCT Department From Project where LEN(department)>0 ;"

            chkDepartment.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSql, 0, 4, Session("MaximumRecords"), True)
            chkDepartment.DataTextField = "Department"
            chkDepartment.DataValueField = "Department"
            chkDepartment.DataBind()

            ' Each check box item gets an ID attribute equal to its value, so every rendered item
            ' carries the department name, user id or leader id it stands for. The same loop
            ' follows each of the four bindings in this method.
            For Each chk As ListItem In chkDepartment.Items
                chk.Attributes.Add("ID", chk.Value)
            Next


            ' Lists every active user who is not deleted. A NULL is_deleted counts as not deleted.
            strSql = "SELECT clc_user_name ,user_id From user_table where  is_active='1' and (is_deleted is null or is_deleted=0) ORDER BY clc_user_name;"

            chkPrincipal.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSql, 0, 4, Session("MaximumRecords"), True)
            chkPrincipal.DataTextField = "clc_user_name"
            chkPrincipal.DataValueField = "user_id"
            chkPrincipal.DataBind()
            For Each chk As ListItem In chkPrincipal.Items
                chk.Attributes.Add("ID", chk.Value)
            Next

            ' Same query as the list above with one extra condition, principal_flag=1, so
            ' chkPrincipalPP holds only the principals among those users.
            strSql = "SELECT clc_user_name ,user_id From user_table where  is_active='1' and (is_deleted is null or is_deleted=0) and principal_flag=1 ORDER BY clc_user_name;"

            chkPrincipalPP.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSql, 0, 4, Session("MaximumRecords"), True)
            chkPrincipalPP.DataTextField = "clc_user_name"
            chkPrincipalPP.DataValueField = "user_id"
            chkPrincipalPP.DataBind()
            For Each chk As ListItem In chkPrincipalPP.Items
                chk.Attributes.Add("ID", chk.Value)
            Next

            ' The inner join keeps only users who lead at least one project. DISTINCT gives a
            ' leader one entry however many projects they lead.
            strSql = "SELECT DISTINCT project_leader_id, clc_user_name FROM project P INNER JOIN user_table UT ON " & _
                     "P.project_leader_id = UT.user_id ORDER BY clc_user_name ;"

            chkLeader.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), strSql, 0, 4, Session("MaximumRecords"), True)
            chkLeader.DataTextField = "clc_user_name"
            chkLeader.DataValueField = "project_leader_id"
            chkLeader.DataBind()
            For Each chk As ListItem In chkLeader.Items
                chk.Attributes.Add("ID", chk.Value)
            Next

        Catch ex As Exception

        End Try

    End Sub

    ' ************************************************************************************************
    ' fp_CompleteTask
    '
    ' Description: update event when it is done from home screen
    '
    ' Parameters: comma separated event ID, project number, project name and project ID
    '
    ' Returns: None
    ' ************************************************************************************************
    <WebMethod()> _
    Public Shared Sub fp_CompleteTask(ByVal args As String)
        ' args must hold at least four comma separated parts, in the order event id, project
        ' number, project name, project id. A comma inside the project name moves the project id
        ' into a later slot. Too few parts makes the indexing below throw, and a bad GUID in the
        ' fourth part makes Guid.Parse throw.
        Dim objEvents As New clsEvents

        Dim id As String() = args.Split(",")
        ' Setting flag_progress_done to 1 takes the event out of the To Do grid, because
        ' fp_GetToDoLists keeps only events whose flag is 0 or NULL.
        objEvents.flag_progress_done = 1
        objEvents.clc_eventstatus = "Done"
        objEvents.ProjectNumber = id(1)
        objEvents.ProjectName = id(2)
        objEvents.ProjectID = Guid.Parse(id(3))
        ' This is the same fixed event type id that fp_GetToDoLists filters on, so the saved event
        ' keeps that type.
        objEvents.Event_Type_ID = Guid.Parse("00000002-0000-0000-0000-000000000000")
        ' Only the event id is trimmed before the save. The other parts are used exactly as they
        ' were split.
        objEvents.SaveRecord(id(0).Trim(), "")


    End Sub
    ' ************************************************************************************************
    ' ApplyChartStyle -  This method sets a uniform look and feel for the various charts ion the applications
    '
    ' Parameters: sender - Required. Chart control applicable to apply the style on.
    '
    ' Returns: None
    ' Notes: 
    ' ************************************************************************************************
    Public Sub ApplyChartStyle(ByRef sender As Chart)
        ' The method needs the chart to have at least one chart area. If ChartAreas(0) fails, the
        ' catch stops the method, leaving the chart-level settings above applied and the area
        ' unstyled.
        Dim objChartArea As ChartArea

        Try
            sender.Palette = ChartColorPalette.BrightPastel
            sender.BackSecondaryColor = Color.White
            sender.BackGradientStyle = GradientStyle.TopBottom
            sender.BorderlineWidth = 2
            sender.BorderlineColor = Color.FromArgb(26, 59, 105)
            objChartArea = sender.ChartAreas(0)
            ' With the four-argument FromArgb the first value is alpha, so 64 draws these colors
            ' at about a quarter opacity. The three-argument call above gives an opaque color.
            objChartArea.BackColor = Color.FromArgb(64, 165, 191, 228)
            objChartArea.BorderColor = Color.FromArgb(64, 64, 64, 64)
            objChartArea.BorderDashStyle = ChartDashStyle.Solid
            objChartArea.BackSecondaryColor = Color.White
            objChartArea.ShadowColor = Color.Transparent
            objChartArea.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom

            objChartArea.Area3DStyle.Rotation = 10
            objChartArea.Area3DStyle.Perspective = 10
            objChartArea.Area3DStyle.Inclination = 15
            objChartArea.Area3DStyle.IsRightAngleAxes = False
            objChartArea.Area3DStyle.WallWidth = 0
            objChartArea.Area3DStyle.IsClustered = False
            objChartArea.Area3DStyle.Enable3D = True

            objChartArea.AxisY.LineColor = Color.FromArgb(64, 64, 64, 64)
            ' A transparent X major grid hides the vertical grid lines. Only the dashed horizontal
            ' lines of the Y axis grid stay visible.
            objChartArea.AxisX.MajorGrid.LineColor = Color.Transparent

            objChartArea.AxisY.MajorGrid.LineColor = Color.FromArgb(64, 64, 64, 255)
            objChartArea.AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash

        Catch ex As Exception
        End Try
    End Sub

    ' ************************************************************************************************
    ' fp_GetTimeExpenseSlips
    '
    ' Description: get time and expense slips for the specified date
    '
    ' Parameters: whether the date was changed by the user, sort order
    '
    ' Returns: None
    ' ************************************************************************************************
    Private Function fp_GetTimeExpenseSlips(Optional ByVal isTextChange As Boolean = False, Optional ByVal orderBy As String = "time_expense_id ASC")
        Dim objDT As New Data.DataTable
        Dim ReportDate As Date

        ' On a normal load a date saved under DASH_TEDate wins over the client date. When
        ' isTextChange is True the date is read from the text box instead.
        Dim tmpString As String = gf_GetSettings(Session("gs_user_id"), "DASH_TEDate", "", "String")

        If Not isTextChange Then
            If tmpString = "" Then
                ' The date is put into the text box as text, and the line below sets ReportDate
                ' from the same date. FormatDateTime gives a short-date string, which becomes a
                ' Date again with no time part.
                txt_TEDate.Text = Session("ClientDate").Date
                'Set Set Slip Date to session client date
                ReportDate = FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate)
            Else
                txt_TEDate.Text = tmpString
                ReportDate = FormatDateTime(CDate(tmpString), DateFormat.ShortDate)
            End If
        Else
            ' If the text box does not hold a valid date, ReportDate keeps the default Date value
            ' and the query below filters on that.
            If IsDate(txt_TEDate.Text.Trim) Then ReportDate = FormatDateTime(CDate(txt_TEDate.Text), DateFormat.ShortDate)
        End If


        ' The text box is rewritten for display: weekday and month abbreviations with day and
        ' year, in an order that follows AODateFormat. A later text-change call must therefore be
        ' able to parse this form with CDate.
        If IsDate(txt_TEDate.Text.Trim) Then
            If AODateFormat.Value = "MM/DD/YYYY" Then
                txt_TEDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", CDate(txt_TEDate.Text))
            Else
                txt_TEDate.Text = String.Format("{0:ddd, dd MMM,yyyy}", CDate(txt_TEDate.Text))
            End If
        End If

        Try
            ' Slip type 2 has its hours shown as NULL and slip type 1 has its total shown as NULL.
            ' Each slip therefore adds to only one of the two totals below. ReportDate is put into
            ' the SQL as text in the current culture's format.
            Dim strSQL As String = "SELECT TE.time_expense_id, P.project_number,P.project_name,(CASE WHEN TE.slip_type_id=2 THEN  NULL ELSE  TE.hours END) as hours,(CASE WHEN TE.slip_type_id=1 THEN  NULL ELSE  TE.total END) AS total_with_tax FROM time_expense TE " & _
                                   "INNER JOIN Project P ON P.project_id=TE.project_id WHERE TE.ol_client_id =" & _
                                   HttpContext.Current.Session("gs_ol_client") & " AND TE.user_id= '" & HttpContext.Current.Session("gs_user_id").ToString & "' AND TE.slip_date='" & ReportDate & "' "
            ' The session copy is saved before ORDER BY is added, and it names the id column ID.
            ' Anyone reading that session key gets the unsorted query.
            Session("grid_TimeAndExpense_Dashboard_SQL") = strSQL.Replace("SELECT TE.time_expense_id", "SELECT TE.time_expense_id as ID")
            strSQL = strSQL & " ORDER BY " & orderBy

            'Bind Data grid
            objDT = TypeHelper.gf_GetDataTable(strSQL)
            grid_TimeAndExpense_Dashboard.DataSource = Nothing
            If objDT IsNot Nothing Then
                grid_TimeAndExpense_Dashboard.DataSource = objDT
                grid_TimeAndExpense_Dashboard.DataBind()
                If objDT.Rows.Count > 0 Then
                    ' SUM skips NULL hours. If every value is NULL, Compute returns DBNull, which
                    ' & "" turns into "", and Val gives 0, so the label shows 0.00. Example: hours
                    ' 1.5 and 2.25 give 3.75.
                    lblTotalHrs.Text = FormatNumber(Val(objDT.Compute("SUM(hours)", "") & ""), 2)
                    lblTotalExp.Text = AOCulture.gf_ApplyCurrencyFormat(objDT.Compute("SUM(total_with_tax)", ""), 2)
                    ' divInfoTE is hidden when slips exist and shown when there are none. If objDT
                    ' is Nothing, neither branch runs.
                    divInfoTE.Style.Add("display", "none")
                Else
                    divInfoTE.Style.Add("display", "block")
                End If
            End If

            ' Each grid call adds ",gridName:order" to the hidden field, so it builds up one entry
            ' per call. Repeat calls add repeat entries.
            hndGrdSortExp.Value += ",grid_TimeAndExpense_Dashboard:" & orderBy
        Catch ex As Exception
        End Try
    End Function

    ' ************************************************************************************************
    ' fp_GetToDoLists
    '
    ' Description: get to do lists for the specified date
    '
    ' Parameters: whether the date was changed by the user, sort order
    '
    ' Returns: None
    ' ************************************************************************************************
    Private Function fp_GetToDoLists(Optional ByVal isTextChange As Boolean = False, Optional ByVal orderBy As String = "E.event_id ASC")
        Dim objDT As New Data.DataTable
        If Not isTextChange Then
            ' The text box is filled with the client date only when it was not changed by the
            ' user. The saved dashboard date setting is not used here.
            txt_TodoDate.Text = FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate)
        End If

        Try
            Dim todoLookAHead As String = gf_ExecuteQueryScalar("SELECT todo_look_ahead From [user_table] " & _
                                          "WHERE user_id='" & Session("gs_user_id").ToString & "'", Session("cnGlobal"))
            ' When the query gives Nothing, the VB string comparison also treats it as "", so
            ' users with no look-ahead value get 7 days.
            If todoLookAHead = "" Then
                todoLookAHead = 7
            End If

            ' This is the upper bound for the list. Example: a text box date plus 7 days lets
            ' through every open item dated on or before that later day, overdue ones included.
            Dim endate As Date = CDate(txt_TodoDate.Text).AddDays(todoLookAHead)

            'Adding Code for saving the Active Projects only checkbox
            Dim currentPageName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "_" & grid_ToDo_Dashboard.ID & "_" & Session("gs_user_Id") & "_" & "ActiveProjectsOnly_ToDoList"

            ' When nothing has been saved the default "true" is used, so the active-projects
            ' filter is on unless the user turned it off.
            Dim setVal As String = gf_GetSettings("", currentPageName, "true", "String")
            If setVal = "true" Then
                ' strWhereClause and f_sql are shared with fp_GetAppointmentsAndMilestones, which
                ' also sets them. Each method builds its whole query before the other one runs.
                strWhereClause = " And p.status = 'Active' "
                chkbxActiveProjectsOnly_ToDoList.Checked = True
            Else
                strWhereClause = ""
            End If

            ' The SQL sets no date limit; the look-ahead bound is applied in memory later.
            ' DISTINCT removes the repeated rows that come from events with several attendee rows.
            f_sql = "SELECT DISTINCT(E.event_id),E.event_date, p.project_number, p.project_name, E.name,E.project_id FROM event E INNER JOIN " & _
                    "event_attendee EA ON E.event_id = EA.event_id LEFT OUTER JOIN project p ON E.project_id = p.project_id WHERE E.ol_client_id = " & _
                    Session("gs_ol_client") & " " & _
                  " AND EA.user_id = '" & Session("gs_user_id").ToString & "' AND E.event_type_id = '00000002-0000-0000-0000-000000000000' AND   " & _
                  " (E.flag_progress_done = 0 OR (E.flag_progress_done IS NULL OR E.flag_progress_done = 0)) "

            'Add the Active/Inactive filter to the f_sql
            f_sql += strWhereClause

            ' "ELECT DISTINCT(E.event_id)" is found inside the "SELECT DISTINCT(E.event_id)" of
            ' the query, so the saved copy gets its id column named ID, with no ORDER BY.
            Session("grid_ToDo_Dashboard_SQL") = f_sql.Replace("ELECT DISTINCT(E.event_id)", "ELECT DISTINCT(E.event_id) as ID")
            f_sql += "  ORDER BY  " & orderBy

            'Bind Data
            grid_ToDo_Dashboard.DataSource = Nothing
            objDT = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), f_sql, grid_ToDo_Dashboard.PageIndex, 4, Session("MaximumRecords"), True)
            ' When a time zone id is set, each event_date is moved from UTC into
            ' Session("TimeZone") and cut to a short date. The column then holds local midnight
            ' values for the date comparison below.
            If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
                For i = 0 To objDT.Rows.Count - 1
                    If Not IsDBNull(objDT.Rows(i)("event_date")) Then objDT.Rows(i)("event_date") = TimeZoneInfo.ConvertTimeFromUtc(objDT.Rows(i)("event_date"), Session("TimeZone")).ToShortDateString
                Next
            End If
            ' DataTable.Select needs date literals between # signs in MM/dd/yyyy form. The
            ' invariant culture keeps the filter the same whatever the user's culture is.
            Dim rows() As DataRow = objDT.Select("event_date <= #" & endate.Date.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#")
            ' Clone copies only the columns. ImportRow then copies each matching row into the new
            ' table, which becomes the grid's source.
            Dim todoList As Data.DataTable = objDT.Clone

            For Each dr As DataRow In rows
                todoList.ImportRow(dr)
            Next

            grid_ToDo_Dashboard.DataSource = todoList
            grid_ToDo_Dashboard.DataBind()

            lblTotalsToDoDisplay.Text = grid_ToDo_Dashboard.Rows.Count & " To Do(s)"

            If todoList.Rows.Count > 0 Then
                divInfoToDo.Style.Add("display", "none")
            Else
                divInfoToDo.Style.Add("display", "block")
            End If

            hndGrdSortExp.Value += ",grid_ToDo_Dashboard:" & orderBy

        Catch ex As Exception
        Finally
            objDT = Nothing
        End Try
    End Function
    ' ************************************************************************************************
    ' fp_GetAppointmentsAndMilestones
    '
    ' Description: get Appointments and milestones for the specified date
    '
    ' Parameters: whether the date was changed by the user, sort order
    '
    ' Returns: None
    ' ************************************************************************************************
    Private Function fp_GetAppointmentsAndMilestones(Optional ByVal isTextChange As Boolean = False, Optional ByVal orderBy As String = "E.start_datetime ASC")
        Dim objDT As New Data.DataTable
        Dim objNewDT As Data.DataTable
        Dim ReportDate As Date

        ' On a normal load the date saved under DASH_MilestoneDate wins over the client date. This
        ' is the same rule fp_GetTimeExpenseSlips uses with its own setting.
        Dim tmpString As String = gf_GetSettings(Session("gs_user_id"), "DASH_MilestoneDate", "", "String")

        If Not isTextChange Then
            If tmpString = "" Then
                txt_AandM.Text = Session("ClientDate").Date
                'Set Set Slip Date to session client date
                ReportDate = FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate)
            Else
                txt_AandM.Text = tmpString
                ReportDate = FormatDateTime(CDate(tmpString), DateFormat.ShortDate)
            End If
        Else
            If IsDate(txt_AandM.Text.Trim) Then ReportDate = FormatDateTime(CDate(txt_AandM.Text), DateFormat.ShortDate)
        End If


        If IsDate(txt_AandM.Text.Trim) Then
            If AODateFormat.Value = "MM/DD/YYYY" Then
                txt_AandM.Text = String.Format("{0:ddd, MMM dd,yyyy}", CDate(txt_AandM.Text))
            Else
                txt_AandM.Text = String.Format("{0:ddd, dd MMM,yyyy}", CDate(txt_AandM.Text))
            End If
        End If

        'Adding Code for saving the Active Projects only checkbox by user
        Dim currentPageName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "_" & grid_Appointments_Dashboard.ID & "_" & Session("gs_user_Id") & "_" & "ActiveProjectsOnly"

        Dim setVal As String = gf_GetSettings("", currentPageName, "true", "String")
        If setVal = "true" Then
            strWhereClause = " And p.status = 'Active' "
            chkbxActiveProjectsOnly.Checked = True
        Else
            strWhereClause = ""
        End If


        Try
            ' If the user has no contact row, the contact id becomes "". The query still builds,
            ' and the user_id branch of the OR still finds the user's events.
            Dim strContactID As String = gf_ExecuteQueryScalar("SELECT Contact_ID FROM Contact WHERE User_id='" & Session("gs_user_id").ToString & "'", Session("cnGlobal"))
            If strContactID Is Nothing Then strContactID = ""

            f_sql = "SELECT DISTINCT(E.event_id), E.start_datetime,E.start_datetime as SDateTime, p.project_number, p.project_name, E.name FROM [event] E INNER JOIN event_attendee EA  " & _
                    "ON E.event_id = EA.event_id"
            f_sql += " LEFT OUTER JOIN project p ON E.project_id = p.project_id WHERE "
            ' An event is included when the user attends it either as a contact or as a user.
            f_sql += " E.ol_client_id = " & Session("gs_ol_client") & " AND (EA.Contact_ID='" & strContactID & "' OR EA.user_id  = '" & Session("gs_user_id").ToString & "')"

            ' The event is kept only if its type is one of these two fixed type ids. Neither is
            ' the type used for To Do items.
            f_sql += " AND ((E.event_type_id = '00000003-0000-0000-0000-000000000000' OR E.event_type_id = '00000001-0000-0000-0000-000000000000')) "

            'Add the Active/Inactive filter to the f_sql
            f_sql += strWhereClause
            Session("grid_Appointments_Dashboard_SQL") = f_sql.Replace("SELECT DISTINCT(E.event_id)", "SELECT DISTINCT(E.event_id) as ID")

            f_sql += " ORDER BY " & orderBy

            'Bind Data
            grid_Appointments_Dashboard.DataSource = Nothing

            ' gf_GetDataTable2 gets only the connection and the SQL, with no page index. All
            ' matching events are loaded and then filtered by day in memory.
            objDT = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), f_sql)

            ' start_datetime is changed to local time with its time of day kept, for display. The
            ' SDateTime copy is changed the same way and then cut to a date, so it can be compared
            ' with ReportDate.
            If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
                For i = 0 To objDT.Rows.Count - 1
                    If Not IsDBNull(objDT.Rows(i)("start_datetime")) Then objDT.Rows(i)("start_datetime") = TimeZoneInfo.ConvertTimeFromUtc(objDT.Rows(i)("start_datetime"), Session("TimeZone"))
                    If Not IsDBNull(objDT.Rows(i)("SDateTime")) Then objDT.Rows(i)("SDateTime") = TimeZoneInfo.ConvertTimeFromUtc(objDT.Rows(i)("SDateTime"), Session("TimeZone")).ToShortDateString
                Next
            Else
                ' With no time zone set, SDateTime is only cut to its date part, so times stored
                ' in the database are compared as they are.
                For i = 0 To objDT.Rows.Count - 1
                    If Not IsDBNull(objDT.Rows(i)("SDateTime")) Then objDT.Rows(i)("SDateTime") = CDate(objDT.Rows(i)("SDateTime")).Date
                Next
            End If

            ' Unlike the To Do list's "<=" bound, this is an exact match, so only events starting
            ' on ReportDate's day are shown.
            Dim rows() As DataRow = objDT.Select("SDateTime = #" & ReportDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#")
            objNewDT = objDT.Clone

            For Each dr As DataRow In rows
                objNewDT.ImportRow(dr)
            Next

            grid_Appointments_Dashboard.DataSource = objNewDT
            grid_Appointments_Dashboard.DataBind()

            ' As with the To Do list, the count comes from the rows rendered in the grid.
            lblTotalEventsDisplay.Text = grid_Appointments_Dashboard.Rows.Count & " Events"

            If objNewDT.Rows.Count > 0 Then
                divInfoAppointments.Style.Add("display", "none")
            Else
                divInfoAppointments.Style.Add("display", "block")
            End If

            hndGrdSortExp.Value += ",grid_Appointments_Dashboard:" & orderBy

        Catch ex As Exception
        Finally
            ' The Finally clears the local reference whether or not binding worked. The filtered
            ' table stays as the grid's data source.
            objDT = Nothing
        End Try
    End Function
#End Region

End Class

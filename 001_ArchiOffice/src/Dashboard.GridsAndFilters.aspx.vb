' Backs the dashboard page's grids and filter panels. It loads the connected-users grid and
' dresses each data row of the dashboard grids with click-through links, tooltips and truncated or
' formatted text. It also stores the user's date, filter and sort choices; date boxes and save
' buttons write a setting and then reload the matching grid. The shared sortGrid method serves
' sort requests through an HttpContext: it reads a base query a loader left in session under
' "<gridID>_SQL", appends an ORDER BY, and writes the rows back as JSON. Row handlers treat cell 0
' as the record id.
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Dashboard
    Inherits System.Web.UI.Page

#Region " ConnectedUsers "

    ''' <summary>
    ''' Loads the users in aousers joined to user_table into grdConnectedUsers, ordered by orderBy,
    ''' which is concatenated straight into the SQL. The default is clc_user_name.
    ''' </summary>
    Private Sub fp_GetConnectedUsers(Optional ByVal orderBy As String = "clc_user_name")
        Dim v_d_dt_ConnUsr As New DataTable
        Try
            f_sql = "SELECT aouser_id, misc1, misc2, logintime, clc_user_name FROM aousers AOU INNER JOIN user_table UT ON AOU.user_id = UT.user_id "
            f_sql &= "order By " & orderBy
            grdConnectedUsers.DataSource = Nothing
            ' The current PageIndex of the grid is passed along, so rebinding after a page change
            ' fetches that page's rows.
            v_d_dt_ConnUsr = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.SqlClient.SqlConnection), f_sql,
                                             grdConnectedUsers.PageIndex, 4, Session("MaximumRecords"), True)
            grdConnectedUsers.DataSource = v_d_dt_ConnUsr
            grdConnectedUsers.DataBind()

            ' Appends rather than replaces, so the hidden field builds up a comma-separated list
            ' of "grid:column" pairs across calls.
            hndGrdSortExp.Value &= ",grdConnectedUsers:" & orderBy
            ' Stored without ORDER BY on purpose: sortGrid looks up "<grid ID>_SQL" and appends
            ' its own ORDER BY clause.
            Session("grdConnectedUsers_SQL") = "Select  aouser_id as ID FROM aousers AOU INNER JOIN user_table UT ON AOU.user_id = UT.user_id"

        Catch ex As Exception

        Finally
            v_d_dt_ConnUsr = Nothing
        End Try

    End Sub

#End Region

#Region "Grids FillGrid(jely)"

    ''' <summary>
    ''' Cell 0 holds the slip id used in the edit link. Each tooltip is taken from the full text
    ''' before truncation, so hovering shows the untruncated value.
    ''' </summary>
    Private Sub grid_TimeAndExpense_Dashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_TimeAndExpense_Dashboard.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TeDetail&id=" & e.Row.Cells(0).Text & "' ")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Edit Time/Expense Details"
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 26, True)
            ' Cell 3 is only reformatted when numeric. For example "12.5" becomes "12.50", with
            ' separators following the current culture, and other text is left as is.
            If IsNumeric(e.Row.Cells(3).Text) Then
                e.Row.Cells(3).Text = FormatNumber(e.Row.Cells(3).Text, 2)
            End If
            ' A GridView renders an empty bound field as "&nbsp;". Stripping it lets an empty
            ' amount skip currency formatting instead of failing on FormatNumber.
            Dim tmp As String = e.Row.Cells(4).Text.Replace("&nbsp;", "")
            If tmp <> "" Then
                e.Row.Cells(4).Text = AOCulture.gf_ApplyCurrencyFormat(FormatNumber(tmp, 2), 2)
            End If
        End If
    End Sub

    Private Sub grid_ToDo_Dashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_ToDo_Dashboard.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' The checkbox handler captures cells 0, 1, 2 and 4 before cell 2 is truncated below,
            ' so CompleteToDo receives the full text.
            CType(e.Row.FindControl("chk_Status"), CheckBox).Attributes.Add("onclick", "javascript: return CompleteToDo(this,'" & e.Row.Cells(0).Text & "','" & e.Row.Cells(1).Text & "','" & e.Row.Cells(2).Text & "','" & e.Row.Cells(4).Text & "');")
            e.Row.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & e.Row.Cells(0).Text & "&page=Calendar' ")
            e.Row.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(2).ToolTip = "Edit To Do's"
            ' Cell 2 gets a fixed tooltip instead of its own text, so after truncation the full
            ' title is only visible on the detail page.
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 25, True)

            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 30, True)
        End If

    End Sub

    Private Sub grid_Appointments_Dashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Appointments_Dashboard.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Cell 0 supplies pEventID for the calendar detail link. The tooltips on cells 3 and 4
            ' are copied before each is cut to its own width.
            e.Row.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & e.Row.Cells(0).Text & "&page=Calendar '")
            e.Row.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(2).ToolTip = "Edit Appointments / Milestones "
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 22, True)
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 20, True)
            e.Row.Cells(4).ToolTip = e.Row.Cells(4).Text
            e.Row.Cells(4).Text = TypeHelper.TruncateString(e.Row.Cells(4).Text, 21, True)
        End If
    End Sub

    Private Sub grid_Contacts_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Contacts.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Cell 0 supplies ContactId, and the clickable name in cell 1 is truncated only after
            ' the link is built.
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Row.Cells(0).Text & "' ")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Edit Contact"
            e.Row.Cells(1).Text = TypeHelper.TruncateString(e.Row.Cells(1).Text, 27, True)
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 34, True)

        End If
    End Sub

    Private Sub grid_Projects_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Projects.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Both links are built from cells 1 and 2 before either is truncated, so pnum and
            ' pname carry the full values. Moving a truncation above these lines would put the
            ' shortened text into the URL.
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../Project/ProjectDetailView.aspx?pid=" & e.Row.Cells(0).Text & "&pnum= " & e.Row.Cells(1).Text & "&pname= " & e.Row.Cells(2).Text & "&page=Project'")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Edit Project"
            e.Row.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='../Project/ProjectDetailView.aspx?pid=" & e.Row.Cells(0).Text & "&pnum= " & e.Row.Cells(1).Text & "&pname= " & e.Row.Cells(2).Text & "&page=Project'")
            e.Row.Cells(1).Text = TypeHelper.TruncateString(e.Row.Cells(1).Text, 15, True)
            e.Row.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 28, True)
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 12, True)
        End If

    End Sub

    ''' <summary>
    ''' The hours and expense totals are reset to 0 before the reload, so the labels don't keep
    ''' values from the previous date.
    ''' </summary>
    Private Sub txt_TEDate_TextChanged(sender As Object, e As EventArgs) Handles txt_TEDate.TextChanged
        Try
            lblTotalExp.Text = 0
            lblTotalHrs.Text = 0
            ' A value that isn't a date is replaced by the client date from session, which also
            ' rewrites the textbox. This keeps CDate on the next line from failing.
            If Not IsDate(txt_TEDate.Text) Then txt_TEDate.Text = Session("ClientDate").Date.ToString
            ' The date is saved in short-date form under DASH_TEDate, keyed by the user id.
            gf_WriteSettings(Session("gs_user_id").ToString, "DASH_TEDate", FormatDateTime(CDate(txt_TEDate.Text), DateFormat.ShortDate))

            fp_GetTimeExpenseSlips(True, "time_expense_id ASC")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only reloads the list; unlike the other date boxes, the chosen date is not written to
    ''' settings here.
    ''' </summary>
    Private Sub txt_TodoDate_TextChanged(sender As Object, e As EventArgs) Handles txt_TodoDate.TextChanged
        fp_GetToDoLists(True, "E.event_id ASC")
    End Sub

    Private Sub txt_AandM_TextChanged(sender As Object, e As EventArgs) Handles txt_AandM.TextChanged
        Try
            ' The same fallback as the time/expense date: an invalid entry becomes the session
            ' client date before it is saved under DASH_MilestoneDate.
            If Not IsDate(txt_AandM.Text) Then txt_AandM.Text = Session("ClientDate").Date.ToString
            gf_WriteSettings(Session("gs_user_id").ToString, "DASH_MilestoneDate", FormatDateTime(CDate(txt_AandM.Text), DateFormat.ShortDate))
            fp_GetAppointmentsAndMilestones(True, "E.start_datetime ASC")
        Catch ex As Exception

        End Try
    End Sub

#Region "Save Dashboard Charts Filters"
    ''' <summary>
    ''' Builds a ChartFilters record from every control in the chart filter panel and saves it for
    ''' the chart id held in hdn_charId. Any exception skips the save, for example when a radio list
    ''' has no selected item and SelectedItem is Nothing. The panel is still refilled afterwards
    ''' because that call sits outside the Try.
    ''' </summary>
    Private Sub btnSaveFilters_Click(sender As Object, e As EventArgs) Handles btnSaveFilters.Click
        Try
            Dim dashFilters As New ChartFilters
            dashFilters.chart_filter_id = System.Guid.NewGuid
            dashFilters.user_id = System.Guid.Parse(Session("gs_user_id").ToString)
            dashFilters.chart_id = System.Guid.Parse(hdn_charId.Value.ToString)
            ' A date is kept only when its text is non-empty and the range dropdown isn't
            ' "-None-"; in every other case it is set to Nothing.
            If ChartsDateRange.FromDate.ToString() <> "" Then
                If (ChartsDateRange.ddRange <> "-None-") Then
                    dashFilters.datefrom = AOCulture.gf_ConvertToSystemDate(CStr(ChartsDateRange.FromDate.Value))
                Else
                    dashFilters.datefrom = Nothing
                End If

            Else
                dashFilters.datefrom = Nothing
            End If
            If ChartsDateRange.ToDate.ToString() <> "" Then
                If (ChartsDateRange.ddRange <> "-None-") Then
                    dashFilters.dateto = AOCulture.gf_ConvertToSystemDate(CStr(ChartsDateRange.ToDate.Value))
                Else
                    dashFilters.dateto = Nothing
                End If
            Else
                dashFilters.dateto = Nothing
            End If
            dashFilters.filterRange = ChartsDateRange.ddRange

            Dim empfilter As String = ""
            ' For these four fixed chart ids the employee list comes from chkPrincipalPP; every
            ' other chart reads chkPrincipal.
            If (dashFilters.chart_id.ToString().ToUpper = "00000000-0000-0000-0000-000000000000" Or dashFilters.chart_id.ToString().ToUpper = "DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D" Or dashFilters.chart_id.ToString().ToUpper = "969EA518-5D3C-4FC1-AAF7-629D435A1206" Or dashFilters.chart_id.ToString().ToUpper = "3B3B98B5-875A-40C0-8699-CFB5E29BA0A7") Then
                ' Selected values are joined with commas in list order. For example, with items A,
                ' B and C where A and C are ticked, the result is "A,C".
                For i As Integer = 0 To Me.chkPrincipalPP.Items.Count - 1
                    If (Me.chkPrincipalPP.Items(i).Selected) Then
                        If (empfilter = "") Then
                            empfilter = chkPrincipalPP.Items(i).Value.ToString()
                        Else
                            empfilter &= "," & chkPrincipalPP.Items(i).Value.ToString()
                        End If
                    End If

                Next
            Else
                For i As Integer = 0 To Me.chkPrincipal.Items.Count - 1
                    If (Me.chkPrincipal.Items(i).Selected) Then
                        If (empfilter = "") Then
                            empfilter = chkPrincipal.Items(i).Value.ToString()
                        Else
                            empfilter &= "," & chkPrincipal.Items(i).Value.ToString()
                        End If
                    End If

                Next
            End If

            ' An empty selection is stored as an empty string.
            If empfilter <> "" Then
                dashFilters.employee = empfilter
            Else
                dashFilters.employee = ""
            End If
            dashFilters.formName = "Dashboard"

            Dim depfilter As String = ""
            For i As Integer = 0 To Me.chkDepartment.Items.Count - 1
                If (Me.chkDepartment.Items(i).Selected) Then
                    If (depfilter = "") Then
                        depfilter = chkDepartment.Items(i).Value.ToString()
                    Else
                        depfilter &= "," & chkDepartment.Items(i).Value.ToString()
                    End If
                End If

            Next
            If depfilter <> "" Then
                dashFilters.departments = depfilter
            Else
                dashFilters.departments = ""
            End If
            ' The checkbox flags are stored as integers, 1 for checked and 0 for unchecked.
            If chkExcludeCM.Checked Then
                dashFilters.flagExcludeCurMonth = 1
            Else
                dashFilters.flagExcludeCurMonth = 0
            End If
            If chkActiveProjects.Checked = True Then
                dashFilters.flagActiveProjects = 1
            Else
                dashFilters.flagActiveProjects = 0
            End If
            ' Integer.Parse throws if a selected radio value isn't numeric, which ends the save
            ' through the Catch.
            dashFilters.reimbStatus = Integer.Parse(rdlReimbursable.SelectedItem.Value.ToString())
            dashFilters.chargeStatus = Integer.Parse(rdlCharge.SelectedItem.Value.ToString())
            dashFilters.ol_client_id = Session("gs_ol_client")
            Dim filter As String = ""
            For i As Integer = 0 To Me.chkLeader.Items.Count - 1
                If (Me.chkLeader.Items(i).Selected) Then
                    If (filter = "") Then
                        filter = chkLeader.Items(i).Value.ToString()
                    Else
                        filter &= "," & chkLeader.Items(i).Value.ToString()
                    End If
                End If

            Next
            If filter <> "" Then
                dashFilters.leaderFilter = filter
            Else
                dashFilters.leaderFilter = ""
            End If

            dashFilters.saveChartFilters(Session("gs_user_id").ToString, hdn_charId.Value.ToString)
        Catch ex As Exception

        End Try
        fp_fillChartFilters()
    End Sub


    ''' <summary>
    ''' The setting key carries the user id itself, for example
    ''' "Dashboard_grid_Appointments_Dashboard_&lt;user id&gt;_ActiveProjectsOnly". That is why an
    ''' empty user argument is passed to gf_WriteSettings.
    ''' </summary>
    Private Sub btnSaveFiltersAppointments_Click(sender As Object, e As EventArgs)
        Dim v_user_setting As String = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "_" & grid_Appointments_Dashboard.ID & "_" & Session("gs_user_Id") & "_" & "ActiveProjectsOnly"
        If Me.chkbxActiveProjectsOnly.Checked Then
            ' The flag is stored as the text "true" or "false", not as a Boolean.
            gf_WriteSettings("", v_user_setting, "true")
        Else
            gf_WriteSettings("", v_user_setting, "false")
        End If

        fp_GetAppointmentsAndMilestones(True, "E.start_datetime ASC")
    End Sub
    Private Sub btnSaveFiltersToDoList_Click(sender As Object, e As EventArgs)
        ' The key is the same shape as the appointments one but uses the To Do grid's ID and its
        ' own suffix, so the two checkboxes are stored separately.
        Dim v_user_setting As String = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "_" & grid_ToDo_Dashboard.ID & "_" & Session("gs_user_Id") & "_" & "ActiveProjectsOnly_ToDoList"
        If Me.chkbxActiveProjectsOnly_ToDoList.Checked Then
            gf_WriteSettings("", v_user_setting, "true")
        Else
            gf_WriteSettings("", v_user_setting, "false")
        End If
        fp_GetToDoLists(True, "E.event_id ASC")
    End Sub

    ''' <summary>
    ''' Copies the user's saved "DashboardState" setting, trimmed, into the given hidden field.
    ''' </summary>
    Private Function fp_GetDashboardState(ByRef hdnState As HiddenField) As String

        Dim dt As New DataTable
        Try

            hdnState.Value = gf_GetSettings(Session("gs_user_id"), "DashboardState", "", "String").Trim

        Catch ex As Exception

        Finally

        End Try

    End Function
#End Region
#End Region

    Private Sub lnk_ListTE_Click(sender As Object, e As EventArgs) Handles lnk_ListTE.Click
        Try


            ' Only the rows the grid currently holds are collected. Each id from cell 0 is
            ' single-quoted and joined with commas, so ids 5 and 9 give "'5','9'" for the list
            ' page to read from session.
            Session("slipsid") = String.Join(",", (From teg In grid_TimeAndExpense_Dashboard.Rows
                                                   Select "'" & teg.cells(0).text & "'").ToArray)
            Response.Redirect("../TimeExpense/TEList.aspx?page=Time")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handles a sort request for the grid named in the ID query value. The session list
    ''' "GridCollecton" holds one "ID:column:direction" entry per grid that has been sorted, which
    ''' is how repeated clicks alternate direction.
    ''' </summary>
    Public Shared Sub sortGrid(context As HttpContext)
        Try
            If context.Session("GridCollecton") Is Nothing Then
                context.Session("GridCollecton") = New List(Of String)
            End If
            Dim gridColl As List(Of String) = context.Session("GridCollecton")
            Dim direction As String = "ASC"
            Dim exists As Boolean = False
            Dim ID As String = context.Request.QueryString("ID")
            Dim SortExpression As String = context.Request.QueryString("SortExpression")
            Dim sql As String = context.Session(ID & "_SQL")
            ' There is nothing to do unless a loader has first stored this grid's base query in
            ' session.
            If (String.IsNullOrEmpty(sql)) Then
                Return
            End If
            ' The column must be letters, digits, underscores, dots or brackets only.
            ' "E.start_datetime" or "[name]" pass, but "name DESC" is rejected.
            If String.IsNullOrEmpty(SortExpression) OrElse Not Regex.IsMatch(SortExpression, "^[A-Za-z0-9_\.\[\]]+$") Then
                Return
            End If

            For Each grdSortexp As String In gridColl
                If (ID = grdSortexp.Split(":"c)(0)) Then
                    ' Clicking the same column flips the stored direction. For example, with
                    ' "grdX:name:ASC" stored, a request for name gives DESC, while a request for
                    ' date resets to ASC.
                    direction = If(grdSortexp.Split(":"c)(2) = "ASC", "DESC", "ASC")
                    If (SortExpression <> grdSortexp.Split(":"c)(1)) Then
                        direction = "ASC"
                    End If

                    ' The existing entry is overwritten in place, before the query runs, so each
                    ' grid keeps a single entry.
                    gridColl(gridColl.IndexOf(grdSortexp)) = ID & ":" & SortExpression & ":" & direction
                    exists = True
                    Exit For
                End If

            Next

            ' This runs through TypeHelper's own gf_GetDataTable with no connection argument, not
            ' the session-connection overload used by the page loader.
            Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql & " ORDER BY " & SortExpression & " " & direction)

            If (dt Is Nothing) Then
                Exit Sub
            End If


            ' A grid seen for the first time is recorded as ascending, and only once the query has
            ' returned a table.
            If (exists = False) Then
                gridColl.Add(ID & ":" & SortExpression & ":" & "ASC")
            End If


            dt.TableName = "AO"
            context.Response.ContentType = "application/json"
            Dim js As New JavaScriptSerializer()
            Dim dict As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dt)
            ' The response is cleared first so only the JSON reaches the client. Each dictionary
            ' entry is serialized and written one after another, not as a single object.
            HttpContext.Current.Response.Clear()
            For Each item As KeyValuePair(Of String, Object) In dict
                context.Response.Write(js.Serialize(item))
            Next
            ' The sort is also saved per user and grid as "<column> <direction>", for example
            ' "name DESC".
            gf_WriteSettings("", HttpContext.Current.Session("gs_user_ID").ToString & "_" & ID, SortExpression & " " & direction)

        Catch ex As Exception

        End Try

    End Sub

#Region "Project Performance Grid - add input data into shadow box "
    ''' <summary>
    ''' Shared by the billed and accrued performance grids, so both must keep the same column
    ''' layout. Cell 0 supplies both projid and pid in the link.
    ''' </summary>
    Private Sub grid_project_performance_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_project_performance.RowDataBound, gridProjectPerformanceAccured.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../Project/ProjectDetailView.aspx?projid=" & e.Row.Cells(0).Text & "&pid=" & e.Row.Cells(0).Text & "&page=Project&_setTab=ProjectBilling&PanelToShow=ProjectBilling.aspx&InnerLink=performance'")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Show Project Performance Detail"
            e.Row.Cells(1).Text = TypeHelper.TruncateString(e.Row.Cells(1).Text, 16, True)

            ' Amounts are currency-formatted with 0 decimals first, then copied to the tooltip and
            ' cut to 10 characters. The tooltip therefore shows the full formatted amount.
            e.Row.Cells(2).Text = AOCulture.gf_ApplyCurrencyFormat(e.Row.Cells(2).Text, 0)
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 10, False)
            e.Row.Cells(3).Text = AOCulture.gf_ApplyCurrencyFormat(e.Row.Cells(3).Text, 0)
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 10, False)
            e.Row.Cells(4).Text = AOCulture.gf_ApplyCurrencyFormat(e.Row.Cells(4).Text, 0)
            e.Row.Cells(4).ToolTip = e.Row.Cells(4).Text
            e.Row.Cells(4).Text = TypeHelper.TruncateString(e.Row.Cells(4).Text, 10, True)

            ' Cell 5 only gets a tooltip of its own text; it is neither formatted nor truncated.
            e.Row.Cells(5).ToolTip = e.Row.Cells(5).Text
        End If

    End Sub

#End Region


End Class

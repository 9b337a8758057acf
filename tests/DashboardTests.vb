Imports System.Globalization
Imports System.Net

''' <summary>
''' 001's home page (Main/Dashboard.aspx) and its chart pages (Main/Invoicing.aspx and the others
''' the dashboard's frames open): the slips, events, to-dos and projects of the user, completing a
''' to-do, saving chart filters, grid sorting, and each chart drawn by the shipped chart_series queries.
''' </summary>
Public Class DashboardTests

    ''' <summary>
    ''' This id is the user_id that the helpers give members, events and slips, and the one under
    ''' which chart filters are read and cleared.
    ''' </summary>
    Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"
    Const ToDoType As String = "00000002-0000-0000-0000-000000000000"
    Const AppointmentType As String = "00000001-0000-0000-0000-000000000000"

    ' ---- test data, put in through the SQL Server stand-in ----

    ''' <summary>An active project with Admin as an active member; returns its id.</summary>
    Private Shared Function NewProject(number As String, Optional status As String = "Active") As Guid
        Dim id = Guid.NewGuid()
        ' project_name is "Name " plus the number, which is the text the tests look for on the
        ' dashboard.
        Exec("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id, flag_billable) VALUES (@p0, @p1, @p2, @p3, 1, 1)",
             id, number, "Name " & number, status)
        ' The project_member row makes Admin an active member of the project.
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, ol_client_id, flag_active) VALUES (@p0, @p1, @p2, 1, 1)",
             Guid.NewGuid(), id, New Guid(AdminId))
        Return id
    End Function

    ''' <summary>An event of the given type for Admin on the given day; returns its event_id.</summary>
    Private Shared Function NewEvent(name As String, type As String, day As Date, project As Guid) As Integer
        ' @p2 fills both start_datetime and event_date. SELECT @@IDENTITY returns the event_id the
        ' insert generated, which becomes the return value.
        Dim id = CInt(Exec("INSERT INTO event (name, event_type_id, start_datetime, event_date, project_id, ol_client_id, flag_progress_done, created_by_id) VALUES (@p0, @p1, @p2, @p2, @p3, 1, 0, @p4); SELECT @@IDENTITY",
                           name, New Guid(type), day, project, New Guid(AdminId)))
        ' Admin is also made the event's attendee.
        Exec("INSERT INTO event_attendee (event_attendee_id, event_id, user_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, New Guid(AdminId))
        Return id
    End Function

    Private Shared Function ShortDate(d As Date) As String
        ' The format is month first and culture invariant, so the string the date boxes get is the
        ' same on any machine.
        Return d.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The dashboard's date boxes as a user sets them to a day.</summary>
    Private Shared Function DateFields(day As Date) As Dictionary(Of String, String)
        ' The slips, appointments and to-dos date boxes all get the same day.
        Return New Dictionary(Of String, String) From {
            {"txt_TEDate", ShortDate(day)}, {"txt_AandM", ShortDate(day)}, {"txt_TodoDate", ShortDate(day)}}
    End Function

    ' ---- the jobs ----

    <Fact>
    Public Sub DashboardShowsTheUsersSlipsEventsToDosProjectsAndContacts()
        ' "N" gives 32 hex digits without dashes. The first 8 make a tag like dash-1a2b3c4d that
        ' keeps this run's rows apart.
        Dim tag = "dash-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim today = Date.Today
        Dim project = NewProject(tag)
        ' The slip is 7.5 hours, which the grid shows as 7.50.
        Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, ol_client_id, slip_date, slip_type_id, hours, total) VALUES (@p0, @p1, @p2, 1, @p3, 1, 7.5, 0)",
             Guid.NewGuid(), project, New Guid(AdminId), today)
        NewEvent("Meeting " & tag, AppointmentType, today, project)
        NewEvent("Todo " & tag, ToDoType, today, project)
        Dim contact = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, @p1, @p2)", contact, "Contact " & tag, "Firm " & tag)
        ' The user_contact row ties the contact to Admin.
        Exec("INSERT INTO user_contact (user_contact_id, contact_id, user_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), contact, New Guid(AdminId))

        Dim user As New WebUser()
        user.LogIn()
        ' LogIn ends on the dashboard, whose first page already lists projects and contacts
        ' without any date set.
        Assert.Equal("/Main/Dashboard.aspx", user.Url.AbsolutePath)
        Assert.Contains("Name " & tag, user.Html)           ' projects grid
        Assert.Contains("Contact " & tag, user.Html)        ' contacts grid

        ' the user picks today in the date boxes: the slip, the appointment and the to-do of the day
        user.Post(DateFields(today))
        ' The lazy match runs from the grid's id to the first </table>, so the checks see that
        ' grid and no other text on the page.
        Dim teGrid = Regex.Match(user.Html, "id=""grid_TimeAndExpense_Dashboard"".*?</table>", RegexOptions.Singleline).Value
        Assert.Contains(tag, teGrid)
        Assert.Contains("7.50", teGrid)
        Assert.Contains("Meeting " & tag, user.Html)
        Assert.Contains("Todo " & tag, Regex.Match(user.Html, "id=""grid_ToDo_Dashboard"".*?</table>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub TheDashboardOpensWhenTheOfficeHasNoLocaleSettings()
        ' the office's locale rows are set aside; a new session reads the locale when the dashboard first formats
        Exec("UPDATE preferences_locale SET ol_client_id = -1 WHERE ol_client_id = 1")
        Try
            Dim user As New WebUser()
            ' The login goes through the form and its ibOk image button.
            user.Get("/Default.aspx")
            user.Post(Fields("txtUserName", "Admin", "txtPassword", "Admin"), imageButton:="ibOk")
            Assert.Equal("/Main/Dashboard.aspx", user.Url.AbsolutePath)
            Assert.Contains("txt_TodoDate", user.Html)
        Finally
            Exec("UPDATE preferences_locale SET ol_client_id = 1 WHERE ol_client_id = -1")
        End Try
    End Sub

    <Fact>
    Public Sub ProjectPerformanceShowsItsTotalsToAUserWhoSavedNoFilters()
        ' a project without payments; no saved filter row for the performance chart (id 0)
        NewProject("dash-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        ' Guid.Empty is the performance chart's id. Deleting Admin's row leaves the page with no
        ' saved filters.
        Exec("DELETE FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), Guid.Empty)
        Dim user As New WebUser()
        user.LogIn()
        ' The profit label must hold some text ending in " %".
        Assert.Matches("id=""lblProfitPercnt"">[^<]+ %<", user.Html)
    End Sub

    <Fact>
    Public Sub CompletingAToDoMarksItDoneAndTakesItOffTheList()
        Dim tag = "dash-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim project = NewProject(tag)
        Dim todo = NewEvent("Todo " & tag, ToDoType, Date.Today, project)
        Dim user As New WebUser()
        user.LogIn()
        user.Post(DateFields(Date.Today))
        ' the row's check box calls CompleteToDo with the event id, project number, name and id
        Dim row = WebUtility.HtmlDecode(Regex.Match(user.Html, "<tr>\s*<td>" & todo & "</td>.*?</tr>", RegexOptions.Singleline).Value)
        Assert.Contains("CompleteToDo(this,'" & todo & "','" & tag & "','Name " & tag & "','" & project.ToString() & "')", row)

        ' The page method takes one string: the four values joined by commas, in the order the
        ' row's check box passes them.
        Dim response = PageMethod(user, "/Main/Dashboard.aspx/fp_CompleteTask", "{""args"":""" & todo & "," & tag & ",Name " & tag & "," & project.ToString() & """}")

        Assert.Equal(HttpStatusCode.OK, response)
        ' flag_progress_done goes from 0, as NewEvent set it, to 1.
        Assert.Equal(1, CInt(Exec("SELECT flag_progress_done FROM event WHERE event_id = @p0", todo)))
        Assert.Equal("Done", CStr(Exec("SELECT clc_eventstatus FROM event WHERE event_id = @p0", todo)))
        user.Get("/Main/Dashboard.aspx")
        ' After a fresh load and the same date post, the done to-do must be gone from the page.
        user.Post(DateFields(Date.Today))
        Assert.DoesNotContain("Todo " & tag, user.Html)
    End Sub

    Private Shared Function PageMethod(user As WebUser, path As String, json As String) As HttpStatusCode
        ' the browser's call of a page method: JSON posted with the session cookie
        Dim content As New Net.Http.StringContent(json, Text.Encoding.UTF8, "application/json")
        ' Only the status is returned, and .Result blocks until the response arrives.
        Return user.Client.PostAsync(Stack.WebBase & path, content).Result.StatusCode
    End Function

    <Fact>
    Public Sub SavingChartFiltersKeepsThemForTheUserAndChart()
        ' the project-performance filter (chart id 0): principals from chkPrincipalPP
        Dim chart = Guid.Empty
        Dim user As New WebUser()
        user.LogIn()
        Try
            ' A ticked check box posts "on". rdlCharge and rdlReimbursable post the radio values
            ' checked next.
            user.Post(New Dictionary(Of String, String) From {
                {"hdn_charId", chart.ToString()}, {"chkExcludeCM", "on"}, {"chkActiveProjects", "on"},
                {"rdlCharge", "1"}, {"rdlReimbursable", "2"}}, button:="btnSaveFilters")

            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1 AND form_name = 'Dashboard'", New Guid(AdminId), chart)))
            ' chkExcludeCM is stored as flagExcludeCurMonth, rdlCharge as chargeStatus and
            ' rdlReimbursable as reimbStatus.
            Assert.Equal(1, CInt(Exec("SELECT flagExcludeCurMonth FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), chart)))
            Assert.Equal(1, CInt(Exec("SELECT chargeStatus FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), chart)))
            Assert.Equal(2, CInt(Exec("SELECT reimbStatus FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), chart)))

            ' saving again overwrites the same row instead of adding one
            user.Post(New Dictionary(Of String, String) From {{"hdn_charId", chart.ToString()}, {"rdlCharge", "0"}, {"rdlReimbursable", "0"}}, button:="btnSaveFilters")
            Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), chart)))
            Assert.Equal(0, CInt(Exec("SELECT flagExcludeCurMonth FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), chart)))
        Finally
            ' Finally removes the row so later tests start without saved filters for this chart.
            Exec("DELETE FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), chart)
        End Try
    End Sub

    <Fact>
    Public Sub SavingFiltersWithoutAChartSavesNothing()
        ' The count covers all of Admin's charts, so a row saved under any chart id would show.
        Dim before = CInt(Exec("SELECT COUNT(*) FROM chartfilters WHERE user_id = @p0", New Guid(AdminId)))
        Dim user As New WebUser()
        user.LogIn()

        ' An empty hdn_charId names no chart.
        user.Post(New Dictionary(Of String, String) From {{"hdn_charId", ""}, {"chkExcludeCM", "on"}}, button:="btnSaveFilters")

        Assert.Equal("/Main/Dashboard.aspx", user.Url.AbsolutePath)
        Assert.Equal(before, CInt(Exec("SELECT COUNT(*) FROM chartfilters WHERE user_id = @p0", New Guid(AdminId))))
    End Sub

    <Fact>
    Public Sub SortingAGridSavesTheOrderAndASecondClickReversesIt()
        ' Both numbers start with dash-, and the a and z after it make a project_number sort put a
        ' first when ascending.
        Dim a = "dash-a" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim z = "dash-z" & Guid.NewGuid().ToString("N").Substring(0, 6)
        NewProject(a)
        NewProject(z)
        Dim key = AdminId & "_grid_Projects"
        Dim user As New WebUser()
        user.LogIn()
        Try
            Dim sort = New Dictionary(Of String, String) From {{"__EVENTTARGET", "grid_Projects"}, {"__EVENTARGUMENT", "Sort$project_number"}}
            user.Post(sort)
            Assert.True(user.Html.IndexOf(a) < user.Html.IndexOf(z))
            user.Post(sort)
            Assert.True(user.Html.IndexOf(z) < user.Html.IndexOf(a))

            ' the order stays for the next visit
            user.Get("/Main/Dashboard.aspx")
            Assert.True(user.Html.IndexOf(z) < user.Html.IndexOf(a))
        Finally
            ' One more click in Finally flips the saved order back for later runs.
            user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "grid_Projects"}, {"__EVENTARGUMENT", "Sort$project_number"}})
        End Try
    End Sub

    <Fact>
    Public Sub ToDosOfInactiveProjectsAndBeyondTheLookAheadAreNotListed()
        Dim tag = "dash-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim active = NewProject(tag)
        ' The second project has the same tag with an i suffix and status Inactive.
        Dim inactive = NewProject(tag & "i", "Inactive")
        NewEvent("Near " & tag, ToDoType, Date.Today, active)
        ' A to-do 60 days ahead must stay off the grid, like the to-do of the inactive project.
        NewEvent("Far " & tag, ToDoType, Date.Today.AddDays(60), active)
        NewEvent("Idle " & tag, ToDoType, Date.Today, inactive)
        Dim user As New WebUser()
        user.LogIn()

        user.Post(DateFields(Date.Today))

        Dim grid = Regex.Match(user.Html, "id=""grid_ToDo_Dashboard"".*?</table>", RegexOptions.Singleline).Value
        Assert.Contains("Near " & tag, grid)
        Assert.DoesNotContain("Far " & tag, grid)
        Assert.DoesNotContain("Idle " & tag, grid)
    End Sub

    <Fact>
    Public Sub AnAppointmentLaterInTheDayIsListedOnItsDay()
        Dim tag = "dash-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The appointment is at ten hours past midnight. Its time of day must not keep it off the
        ' list for its date.
        NewEvent("Meeting " & tag, AppointmentType, Date.Today.AddHours(10), NewProject(tag))
        Dim user As New WebUser()
        user.LogIn()

        user.Post(DateFields(Date.Today))

        Assert.Contains("Meeting " & tag, Regex.Match(user.Html, "id=""grid_Appointments_Dashboard"".*?</table>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub AfterLoginActionDestroyTheDashboardSendsBackToTheLogin()
        Dim user As New WebUser()
        user.LogIn()
        Assert.Contains("txt_TodoDate", user.Get("/Main/Dashboard.aspx"))

        ' loginaction=destroy ends the session.
        user.Get("/Default.aspx?loginaction=destroy")
        user.Get("/Main/Dashboard.aspx")

        ' Instead of rendering, the dashboard answers with script that sends the outermost frame
        ' to the login page.
        Assert.Contains("parent.parent.location.href='../default.aspx'", user.Html)
        Assert.DoesNotContain("txt_TodoDate", user.Html)
    End Sub

    ' ---- the chart pages ----

    ''' <summary>Pixels of the chart's PNG near the colour given (the series' bars).</summary>
    Private Shared Function PixelsNear(html As String, chartId As String, rgb As Integer) As Integer
        ' The chart is inlined as a base64 PNG data URI in the img's src. No match leaves "",
        ' which fails the next assertion.
        Dim data = Regex.Match(html, "id=""" & chartId & """ src=""data:image/png;base64,([^""]+)""").Groups(1).Value
        Assert.NotEqual("", data)
        ' System.Drawing late bound: the tests' project does not reference it
        Dim drawing = Reflection.Assembly.Load("System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
        ' bmp is an Object, so Width, Height and GetPixel are bound at run time.
        Dim bmp As Object = Activator.CreateInstance(drawing.GetType("System.Drawing.Bitmap"), New MemoryStream(Convert.FromBase64String(data)))
        ' The value is split as 0xRRGGBB, so &H102030 gives 16, 32 and 48.
        Dim r = (rgb >> 16) And 255, g = (rgb >> 8) And 255, b = rgb And 255
        Dim n = 0
        For x = 0 To bmp.Width - 1
            For y = 0 To bmp.Height - 1
                Dim c = bmp.GetPixel(x, y)
                ' A pixel counts when each of its channels differs from the given colour by less
                ' than 12.
                If Math.Abs(c.R - r) < 12 AndAlso Math.Abs(c.G - g) < 12 AndAlso Math.Abs(c.B - b) < 12 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub AChartKeepsToTheDateRangeSavedInItsFilters()
        ' This is the chart id the invoicing filters are saved under in chartfilters.
        Dim invoicing = New Guid("DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D")
        ' One large finalized invoice dated today gives the chart a bar.
        Exec("INSERT INTO invoice (invoice_id, ol_client_id, invoice_date, invoice_amount, flag_finalized) VALUES (@p0, 1, @p1, 9000000, 1)", Guid.NewGuid(), Date.Today)
        Dim user As New WebUser()
        user.LogIn()
        ' More than 300 pixels exceeds the 126 of a 14 x 9 legend swatch, so a bar was drawn.
        Assert.True(PixelsNear(user.Get("/Main/Invoicing.aspx"), "Invoicing_Chart", &H2F9143) > 300)
        ' The filters are saved from the dashboard, so it is loaded again before the post.
        user.Get("/Main/Dashboard.aspx")
        Try
            user.Post(New Dictionary(Of String, String) From {
                {"hdn_charId", invoicing.ToString()}, {"ChartsDateRange$ddlrange", "Custom"},
                {"ChartsDateRange$txtfromdate", "01/01/2001"}, {"ChartsDateRange$txttodate", "12/31/2001"},
                {"rdlCharge", "0"}, {"rdlReimbursable", "0"}}, button:="btnSaveFilters")
            ' datefrom holds the custom range's start.
            Assert.Equal(New Date(2001, 1, 1), CDate(Exec("SELECT datefrom FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), invoicing)))

            ' only the legend's swatch is left: no invoice of 2001
            Assert.True(PixelsNear(user.Get("/Main/Invoicing.aspx"), "Invoicing_Chart", &H2F9143) < 300)
        Finally
            Exec("DELETE FROM chartfilters WHERE user_id = @p0 AND chart_id = @p1", New Guid(AdminId), invoicing)
        End Try
    End Sub

    <Fact>
    Public Sub EachChartPageDrawsItsSeriesFromTheDataEntered()
        Dim tag = "dash-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim project = NewProject(tag)
        Dim today = Date.Today
        ' big amounts, so that these bars stand out whatever else the shared database holds
        Exec("INSERT INTO invoice (invoice_id, project_id, ol_client_id, invoice_date, invoice_amount, invoice_remaining, flag_finalized) VALUES (@p0, @p1, 1, @p2, 9000000, 9000000, 1)",
             Guid.NewGuid(), project, today)
        ' The slip has 2000 hours at a cost rate of 1000 and a total of 9000000.
        Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, ol_client_id, slip_date, slip_type_id, charge_status_id, hours, total, cost_rate) VALUES (@p0, @p1, @p2, 1, @p3, 1, 1, 2000, 9000000, 1000)",
             Guid.NewGuid(), project, New Guid(AdminId), today)
        ' flag_payment 1 makes the transaction a payment.
        Exec("INSERT INTO transaction_table (trans_id, project_id, ol_client_id, transaction_date, amount, flag_payment) VALUES (@p0, @p1, 1, @p2, 9000000, 1)",
             Guid.NewGuid(), project, today)
        Dim user As New WebUser()
        user.LogIn()

        ' page, chart control, colour of the series the data above feeds (its top edge)
        Dim charts = New Object()() {
            New Object() {"Invoicing", "Invoicing_Chart", &H2F9143},
            New Object() {"AccountsReceivable", "AR_Chart", &H2F9143},
            New Object() {"HumanResources", "chart_Hrs", &H2F9143},
            New Object() {"TimeExpense", "chart_time_expense", &H2F9143},
            New Object() {"Realisation", "Realization_Chart", &H96C440},
            New Object() {"Profitability", "Profitability_Chart", &H2F9143},
            New Object() {"Payments", "payments_Chart", &H449C42}}
        ' the dashboard's frames open these pages
        For Each c In charts
            ' The dashboard is reloaded on each pass and must name each page as a frame src.
            Assert.Contains("src=""" & c(0) & ".aspx""", user.Get("/Main/Dashboard.aspx"))
        Next
        For Each c In charts
            ' The Get leaves the chart page in user.Html for the pixel count.
            user.Get("/Main/" & c(0) & ".aspx")
            ' a bar, not only the legend's swatch (14 x 9 pixels)
            Assert.True(PixelsNear(user.Html, c(1), c(2)) > 300, c(0) & " draws no bar from the data")
        Next
    End Sub

    <Fact>
    Public Sub TheTimeAndExpenseChartCountsAClientNonReimbursableExpenseAsNonReimbursable()
        Dim project = NewProject("dash-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        ' the slip page's client non-reimbursable box stores flag_reimbursable 1
        Exec("INSERT INTO time_expense (time_expense_id, project_id, user_id, ol_client_id, slip_date, slip_type_id, charge_status_id, flag_reimbursable, total) VALUES (@p0, @p1, @p2, 1, @p3, 2, 1, 1, 9000000)",
             Guid.NewGuid(), project, New Guid(AdminId), Date.Today)
        Dim user As New WebUser()
        user.LogIn()

        Dim page = user.Get("/Main/TimeExpense.aspx")
        ' The expense must be drawn in the series of colour &HE46E17.
        Assert.True(PixelsNear(page, "chart_time_expense", &HE46E17) > 300)
        ' In the series of colour &HD300 it must not reach the size of a bar.
        Assert.True(PixelsNear(page, "chart_time_expense", &HD300) < 300)
    End Sub

End Class

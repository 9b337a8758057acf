''' <summary>
''' 001's time and expense pages through HTTP: a slip entered, edited and approved on
''' TimeExpense/TEDetail.aspx, the slip search (TimeSearch.aspx) and the list it leads to with its
''' bulk approval and billing (TEList.aspx), the filter page and its bulk updates (TEFilter.aspx),
''' the week's time card (Time.aspx), duplicate and delete from the frame page
''' (TimeAndExpense.aspx), a slip made from a calendar event (Cal/CalendarSlips.aspx), and the
''' rules these rest on. Each test puts its own project with a team member (user, HR row, phase,
''' job code, expense code, billing tax) into AO2016.
''' </summary>
Public Class TimeExpenseTests

    ''' <summary>
    ''' The tests take this as the user_id of the Admin login; MakeTeam puts it on the project team
    ''' as the member who approves slips.
    ''' </summary>
    Private Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    ''' <summary>The test data of one test: a project and the ids around it.</summary>
    Private Class Team
        ''' <summary>
        ''' Each Team draws fresh ids, so the rows of one test never collide with those of another
        ''' in the shared database.
        ''' </summary>
        Public Project As Guid = Guid.NewGuid(), Member As Guid = Guid.NewGuid(), Phase As Guid = Guid.NewGuid()
        Public JobCode As Guid = Guid.NewGuid(), Account As Guid = Guid.NewGuid()
        ''' <summary>
        ''' "te" plus eight hex digits; it is the member's logon, the project number and the expense
        ''' code, and it begins every slip description, so Slip only finds this test's rows.
        ''' </summary>
        Public Tag As String = "te" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Class

    ''' <summary>A project (slips need approval when approval is True) with the member on its team,
    ''' a phase, a job code, an expense code and two tax rates of 5 % and 10 %; Admin approves slips.</summary>
    Private Shared Function MakeTeam(Optional adminApproves As Boolean = True) As Team
        Dim t As New Team
        Dim hr = Guid.NewGuid()
        ' The member's shown name is the tag plus " member", which is what SlipFields types into
        ' the name box; the row points at the HR row made next.
        Exec("INSERT INTO user_table (user_id, user_logon, clc_user_name, initials, status, is_licensed, is_deleted, ol_client_id, user_hr_id) VALUES (@p0, @p1, @p2, 'TE', 'Active', 1, 0, 1, @p3)", t.Member, t.Tag, t.Tag & " member", hr)
        ' A cost rate of 40 and a bill rate of 100 give the expected figures: a 2 h time slip
        ' totals 200 and keeps a cost rate of 40.
        Exec("INSERT INTO user_hr (user_hr_id, user_id, cost_rate, bill_rate, ol_client_id) VALUES (@p0, @p1, 40, 100, 1)", hr, t.Member)
        ' The project is inserted with flag_slip_approval 1 whatever adminApproves is; only the
        ' Admin's team row below depends on it.
        Exec("INSERT INTO project (project_id, project_name, project_number, status, ol_client_id, flag_slip_approval) VALUES (@p0, @p1, @p2, 'Active', 1, 1)", t.Project, t.Tag & " project", t.Tag)
        ' The member's rate on this project is 100, the rate a time slip falls back to when its
        ' job code has no rate of its own.
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, bill_rate, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, 100, 1, 1)", Guid.NewGuid(), t.Project, t.Member)
        If adminApproves Then
            ' Admin joins with a bill rate of 0 and flag_approve_slips set; passing False leaves
            ' Admin off the team, so Admin may not approve (see
            ' OnlyATeamMemberWhoApprovesSlipsCanApproveFromTheList).
            Exec("INSERT INTO project_member (project_member_id, project_id, user_id, bill_rate, flag_active, flag_approve_slips, ol_client_id) VALUES (@p0, @p1, @p2, 0, 1, 1, 1)", Guid.NewGuid(), t.Project, New Guid(AdminId))
        End If
        Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) VALUES (@p0, @p1, 'Design', 1, 1)", t.Phase, t.Project)
        ' The code's parent_id is the phase, and it has no bill_rate, so RATETAX answers -1 for it
        ' and the member rate applies.
        Exec("INSERT INTO project_job_code (project_job_code_id, project_id, parent_id, job_code_name, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, 'Drafting', 1, 1)", t.JobCode, t.Project, t.Phase)
        ' An Expense account code named after the tag; its id is what SlipFields puts in
        ' ddExpenseType for expense slips.
        Exec("INSERT INTO account_code (account_code_id, account_type, code, name, cost_rate, ol_client_id) VALUES (@p0, 'Expense', @p1, @p2, 0, 1)", t.Account, t.Tag, t.Tag & " travel")
        ' The two tax rates 0.05 and 0.1 that an expense slip of 50 with both taxes ticked turns
        ' into a total with tax of 57.5.
        Exec("INSERT INTO project_bill (project_bill_id, project_id, tax_method, tax_rate1, tax_rate2, ol_client_id) VALUES (@p0, @p1, 'two_rates', 0.05, 0.1, 1)", Guid.NewGuid(), t.Project)
        Return t
    End Function

    ''' <summary>The slip form as a user fills it: the member, project, phase and code (the hidden
    ''' ids the page's pickers set), date, hours, rate and description.</summary>
    Private Shared Function SlipFields(t As Team, hours As String, rate As String, description As String, Optional expense As Boolean = False) As Dictionary(Of String, String)
        ' The hidden fields carry the ids the pickers would set and the txt boxes the names shown;
        ' slipType, ddRateType and ddChargeStatus take the values the form posts for a time slip
        ' unless expense is set.
        Dim f As New Dictionary(Of String, String) From {
            {"HiddenEmpName", t.Member.ToString()}, {"txtEmpName", t.Tag & " member"},
            {"HiddenProjectName", t.Project.ToString()}, {"txtProjectName", t.Tag & " project"},
            {"HiddenPhaseName", t.Phase.ToString()}, {"txtPhaseName", "Design"},
            {"HiddenJobCodeName", t.JobCode.ToString()}, {"txtJobCodeName", "Drafting"},
            {"txtDate", "12/14/2026"}, {"txtHours", hours}, {"txtRate", rate}, {"txtDescription", description},
            {"slipType", If(expense, "optExpense", "optTime")}, {"ddRateType", If(expense, "2", "1")}, {"ddChargeStatus", "1"}}
        ' Expense slips also post the project's tax method and its rates in percent, with both tax
        ' boxes ticked: 50 + 50 × 5 % + 50 × 10 % = 57.5.
        If expense Then
            f("ddExpenseType") = t.Account.ToString()
            f("hdntax_method") = "two_rates" : f("hdntax_rate1") = "5" : f("hdntax_rate2") = "10"
            f("hdnchkPST") = "CHECKED" : f("hdnchkGST") = "CHECKED"
        End If
        Return f
    End Function

    ''' <summary>Another job code of the team's project, with its own bill rate; returns its id.</summary>
    Private Shared Function NewCode(t As Team, name As String, billRate As Decimal) As Guid
        ' A code with its own bill rate, under the team's phase; for example, 2 h on a code of 120
        ' totals 240.
        Dim code = Guid.NewGuid()
        Exec("INSERT INTO project_job_code (project_job_code_id, project_id, parent_id, job_code_name, bill_rate, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, @p3, @p4, 1, 1)", code, t.Project, t.Phase, name, billRate)
        Return code
    End Function

    Private Shared Function Slip(description As String, column As String) As Object
        ' Returns the column of the slip with this description; ExecuteScalar gives Nothing when
        ' no slip has it and DBNull when the column is null, which the asserts on deleted or unset
        ' slips rely on.
        Return Exec("SELECT " & column & " FROM time_expense WHERE description = @p0", description)
    End Function

    Private Shared Function NewUser() As WebUser
        ' Signs in as Admin; LogIn reuses the Admin's earlier session cookie, so every test works
        ' in the same server session.
        Dim user As New WebUser()
        user.LogIn()
        Return user
    End Function

    ''' <summary>Enters a slip on the slip form as a user does.</summary>
    Private Shared Sub EnterSlip(user As WebUser, fields As Dictionary(Of String, String))
        ' The GET loads the form's hidden fields and sets Url, both of which Post needs; saveBtn's
        ' value is read from the page.
        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(fields, "saveBtn")
    End Sub

    ''' <summary>The slip search for a project number; it leads to the slip list of what it found.</summary>
    Private Shared Sub FindSlips(user As WebUser, projectNumber As String)
        ' The search page posts the project number and is redirected to the list of what it found,
        ' which Post follows.
        user.Get("/TimeExpense/TimeSearch.aspx?Page=Time")
        user.Post(New Dictionary(Of String, String) From {{"txtproject_number_fm", projectNumber}}, "btnsearch")
    End Sub

    ''' <summary>The rows of a slip grid on the page: slip id to the row's name prefix.</summary>
    Private Shared Function Rows(html As String, grid As String, idField As String) As Dictionary(Of String, String)
        Dim found As New Dictionary(Of String, String)
        ' Matches inputs named like "gridTE$ctl02$hiddenTEid" and maps their value (the slip id)
        ' to the row prefix "gridTE$ctl02"; the name must come before the value in the tag, and a
        ' repeated id keeps its last row.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "name=""(" & grid & "\$ctl\d+)\$" & idField & """[^>]*value=""([^""]+)""")
            found(m.Groups(2).Value) = m.Groups(1).Value
        Next
        Return found
    End Function

    ''' <summary>A text box's value or a label's text (tags stripped) on the page.</summary>
    Private Shared Function Shown(html As String, id As String) As String
        ' A text box is found by its name attribute and a label by its span id; when neither is on
        ' the page the failed match's group gives an empty string.
        Dim box = Text.RegularExpressions.Regex.Match(html, "<input[^>]*name=""" & id & """[^>]*>")
        If box.Success Then Return Text.RegularExpressions.Regex.Match(box.Value, "value=""([^""]*)""").Groups(1).Value
        Dim label = Text.RegularExpressions.Regex.Match(html, "<span id=""" & id & """[^>]*>(.*?)</span>")
        Return Text.RegularExpressions.Regex.Replace(label.Groups(1).Value, "<[^>]+>", "")
    End Function

    ''' <summary>Opens the filter page and filters it on the project.</summary>
    Private Shared Sub FilterOnProject(user As WebUser, t As Team)
        user.Get("/TimeExpense/TEFilter.aspx")
        ' Posting __EVENTTARGET as ddProject stands in for the dropdown's automatic postback,
        ' which refills the grid with the project's slips.
        user.Post(New Dictionary(Of String, String) From {{"ddProject", t.Project.ToString()}, {"__EVENTTARGET", "ddProject"}})
    End Sub

    ''' <summary>Ticks the slip in the grid and posts the other fields (the action pressed).</summary>
    Private Shared Sub Tick(user As WebUser, grid As String, idField As String, id As Object, fields As Dictionary(Of String, String), Optional button As String = Nothing)
        ' The row is looked up on the page now loaded, so a slip missing from the grid throws
        ' KeyNotFoundException; the tick is added to the caller's dictionary, which keeps it
        ' afterwards.
        fields(Rows(user.Html, grid, idField)(id.ToString()) & "$chkSelect") = "on"
        user.Post(fields, button)
    End Sub

    ''' <summary>An event of the project on 12/16/2026, 9:00 to 11:30, with the member attending; returns its event_id.</summary>
    Private Shared Function MakeEvent(t As Team) As Integer
        ' SELECT @@IDENTITY after the insert makes the new event_id the scalar returned; the 2.5 h
        ' length is what a slip made from the event takes as its hours.
        Dim id = CInt(Exec("INSERT INTO event (name, description, event_date, start_datetime, end_datetime, start_time, end_time, duration, project_id, ol_client_id, created_by_id, event_type_id) " &
                           "VALUES (@p0, @p1, '12/16/2026', '12/16/2026 09:00', '12/16/2026 11:30', '9:00 AM', '11:30 AM', 2.5, @p2, 1, @p3, '00000003-0000-0000-0000-000000000000'); SELECT @@IDENTITY",
                           t.Tag & " meeting", t.Tag & " site meeting", t.Project, New Guid(AdminId)))
        ' The member attends, so the event offers a slip for them; deleting this row leaves an
        ' event without attendees.
        Exec("INSERT INTO event_attendee (event_attendee_id, event_id, user_id, clc_user_name, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 1)", Guid.NewGuid(), id, t.Member, t.Tag & " member")
        Return id
    End Function

    ''' <summary>Opens the event the way the calendar's frame does.</summary>
    Private Shared Sub OpenEvent(user As WebUser, eventId As Integer)
        ' The frame page first and then the details page, as the calendar loads them; the details
        ' page is the one left in user.Html.
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventID=" & eventId)
        user.Get("/Cal/EventDetails.aspx?pEventID=" & eventId)
    End Sub

    Private Shared Function UsDate(d As Date) As String
        ' Formats with the invariant culture so the slashes and the month-first order do not
        ' depend on the culture of the machine running the tests.
        Return d.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub TimeAndExpenseSlipsAreEnteredEditedAndApproved()
        Dim t = MakeTeam()
        Dim user = NewUser()

        user.Get("/TimeExpense/TEDetail.aspx")
        ' Each slip needs a fresh GET of the form, since the post after a save returns a page
        ' whose hidden fields belong to that save.
        user.Post(SlipFields(t, "2", "100", t.Tag & " time"), "saveBtn")
        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(SlipFields(t, "1", "50", t.Tag & " expense", expense:=True), "saveBtn")

        ' 2 h × 100 = 200 for the time slip, and its cost rate is the member's 40 from user_hr.
        Assert.Equal(200.0, CDbl(Slip(t.Tag & " time", "total")))
        Assert.Equal(1, CInt(Slip(t.Tag & " time", "slip_type_id")))
        Assert.Equal(40.0, CDbl(Slip(t.Tag & " time", "cost_rate")))
        Assert.Equal(2, CInt(Slip(t.Tag & " expense", "slip_type_id")))
        ' The expense slip's 50 with both taxes: 50 × (1 + 0.05 + 0.10) = 57.5.
        Assert.Equal(57.5, CDbl(Slip(t.Tag & " expense", "total_with_tax")))
        Assert.Equal(t.Account, CType(Slip(t.Tag & " expense", "account_code_id"), Guid))

        ' edit: open the time slip, change its hours, save; then tick "approved"
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & Slip(t.Tag & " time", "time_expense_id").ToString())
        ' The form shows the stored hours with two decimals, and the value attribute comes before
        ' the name.
        Assert.Contains("value=""2.00"" name=""txtHours""", user.Html)
        ' Saving 3 h over the opened slip updates it rather than adding one: 3 × 100 = 300.
        user.Post(SlipFields(t, "3", "100", t.Tag & " time"), "saveBtn")
        Assert.Equal(300.0, CDbl(Slip(t.Tag & " time", "total")))
        Dim approve = SlipFields(t, "3", "100", t.Tag & " time")
        ' Ticking the box is posted as its own postback with no button, which approves the slip.
        approve("chkrequireApproval") = "on" : approve("__EVENTTARGET") = "chkrequireApproval"
        user.Post(approve)

        Assert.Equal(1, CInt(Slip(t.Tag & " time", "flag_approved")))
        Assert.Contains("slip_approved", Slip(t.Tag & " time", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub ASlipWithoutHoursIsSavedIncomplete()
        Dim t = MakeTeam()
        Dim user = NewUser()

        user.Get("/TimeExpense/TEDetail.aspx")
        ' Hours are left empty; the slip is still saved but marked incomplete, both in the row and
        ' on the page.
        user.Post(SlipFields(t, "", "100", t.Tag & " no hours"), "saveBtn")

        Assert.Contains("slip_incomplete", Slip(t.Tag & " no hours", "completion_image").ToString())
        Assert.Contains(">Incomplete<", user.Html)
    End Sub

    <Fact>
    Public Sub TheSlipSearchFindsAProjectsSlipsAndNoneForAnUnknownNumber()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))

        FindSlips(user, t.Tag)

        ' The search ends on the list page with requestFromSearch set, as Post followed the
        ' redirect.
        Assert.EndsWith("/TimeExpense/TEList.aspx?Page=Time&requestFromSearch=true", user.Url.ToString())
        Dim found = Rows(user.Html, "gridTE", "hiddenTEid")
        ' Exactly the two slips of this project, since the project number is the test's unique
        ' tag.
        Assert.Equal(2, found.Count)
        Assert.Contains(Slip(t.Tag & " time", "time_expense_id").ToString(), found.Keys)
        Assert.Contains(Slip(t.Tag & " expense", "time_expense_id").ToString(), found.Keys)
        ' The list's totals: hours count only the time slip (2.00), time $200.00, and expense
        ' $50.00, which is the slip's total before tax.
        Assert.Equal("2.00", Shown(user.Html, "txthours"))
        Assert.Equal("$200.00", Shown(user.Html, "txttime"))
        Assert.Equal("$50.00", Shown(user.Html, "txtexpense"))

        ' A number no project has, so the list that follows has no rows.
        FindSlips(user, t.Tag & "x")

        Assert.Empty(Rows(user.Html, "gridTE", "hiddenTEid"))
    End Sub

    <Fact>
    Public Sub TheListOfTheSlipsFoundRegistersTheirCount()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        EnterSlip(user, SlipFields(t, "3", "100", t.Tag & " check"))

        FindSlips(user, t.Tag)

        ' The page hands the number of slips found, two, to the grid script.
        Assert.Contains("gf_SetGridTotalRecords('gridTE', 2, 25)", user.Html)
    End Sub

    <Fact>
    Public Sub TheListApprovesTheTickedSlip()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))

        FindSlips(user, t.Tag)
        ' lnkApprove acts on the ticked slip; an expense slip is approved like a time slip.
        Tick(user, "gridTE", "hiddenTEid", Slip(t.Tag & " expense", "time_expense_id"), New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkApprove"}})

        Assert.Equal(1, CInt(Slip(t.Tag & " expense", "flag_approved")))
        Assert.Contains("slip_approved", Slip(t.Tag & " expense", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub OnlyATeamMemberWhoApprovesSlipsCanApproveFromTheList()
        ' Admin is not on this team, so Admin is not an approver here.
        Dim t = MakeTeam(adminApproves:=False)
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))

        FindSlips(user, t.Tag)
        Tick(user, "gridTE", "hiddenTEid", Slip(t.Tag & " time", "time_expense_id"), New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkApprove"}})

        ' An unapproved flag may be null or 0; the completion image stays complete rather than
        ' approved.
        Assert.True(IsDBNull(Slip(t.Tag & " time", "flag_approved")) OrElse CInt(Slip(t.Tag & " time", "flag_approved")) = 0)
        Assert.Contains("slip_complete", Slip(t.Tag & " time", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub TheListMarksTheTickedSlipBilledOnTheProjectsFinalizedInvoice()
        Dim t = MakeTeam()
        Dim invoice = Guid.NewGuid()
        ' A finalized invoice of the project, so Bill has one to offer.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_number, invoice_date, invoice_amount, flag_finalized, ol_client_id) VALUES (@p0, @p1, @p2, '12/01/2026', 500, 1, 1)", invoice, t.Project, "INV-" & t.Tag)
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        Dim id = Slip(t.Tag & " time", "time_expense_id")
        FindSlips(user, t.Tag)

        ' Bill offers the project's finalized invoices; Mark billed puts the slip on the one chosen
        Tick(user, "gridTE", "hiddenTEid", id, New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkBill"}})
        ' The Bill postback lists the project's finalized invoices, this one among them.
        Assert.Contains("INV-" & t.Tag, user.Html)
        ' The grid was posted back, so the slip is ticked again, with the chosen invoice and the
        ' Mark billed button.
        Tick(user, "gridTE", "hiddenTEid", id, New Dictionary(Of String, String) From {{"ddlInvoices", invoice.ToString()}}, "btnMarkBilled")

        ' The slip points at the invoice and keeps a copy of its number.
        Assert.Equal(invoice, CType(Slip(t.Tag & " time", "invoice_id"), Guid))
        Assert.Equal("INV-" & t.Tag, Slip(t.Tag & " time", "clc_invoice_number").ToString())
        Assert.Contains("slip_billed", Slip(t.Tag & " time", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub AProjectWithoutAFinalizedInvoiceCannotBeBilled()
        Dim t = MakeTeam()
        ' The invoice is not finalized, so Bill must neither offer it nor bill the slip.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_number, invoice_date, invoice_amount, flag_finalized, ol_client_id) VALUES (@p0, @p1, @p2, '12/01/2026', 500, 0, 1)", Guid.NewGuid(), t.Project, "DRAFT-" & t.Tag)
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        FindSlips(user, t.Tag)

        Tick(user, "gridTE", "hiddenTEid", Slip(t.Tag & " time", "time_expense_id"), New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkBill"}})

        Assert.Contains("cannot be marked as billed because the selected project has no finalized invoice", user.Html)
        Assert.DoesNotContain("DRAFT-" & t.Tag, user.Html)
        Assert.True(IsDBNull(Slip(t.Tag & " time", "invoice_id")))
    End Sub

    <Fact>
    Public Sub DeleteAllOnTheListDeletesTheFoundSlipsButNotABilledOne()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))
        EnterSlip(user, SlipFields(t, "3", "100", t.Tag & " billed"))
        ' The third slip is marked billed straight in the row, as a billed slip's image reads.
        Exec("UPDATE time_expense SET completion_image = '../AO_Images/slip_billed.png' WHERE description = @p0", t.Tag & " billed")

        FindSlips(user, t.Tag)
        ' Delete all acts on every slip found; the billed one must stay, which leaves one slip of
        ' the project.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnDeleteAll"}})

        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE project_id = @p0", t.Project)))
        Assert.NotNull(Slip(t.Tag & " billed", "time_expense_id"))
    End Sub

    ''' <summary>Logs in and enters the team's time slip (2 h x 100) and expense slip (50).</summary>
    Private Shared Function EnterTimeAndExpense(t As Team) As WebUser
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))
        Return user
    End Function

    <Fact>
    Public Sub DeleteOnTheListDeletesOnlyTheTickedSlip()
        Dim t = MakeTeam()
        Dim user = EnterTimeAndExpense(t)
        Dim id = Slip(t.Tag & " time", "time_expense_id")
        FindSlips(user, t.Tag)

        ' the list's script keeps the ticked slips' ids in teselectedid
        Tick(user, "gridTE", "hiddenTEid", id, New Dictionary(Of String, String) From {{"teselectedid", id.ToString()}, {"__EVENTTARGET", "btnDelete"}})

        ' The deleted slip has no row, so Slip returns Nothing, while the unticked expense slip is
        ' still there.
        Assert.Null(Slip(t.Tag & " time", "time_expense_id"))
        Assert.NotNull(Slip(t.Tag & " expense", "time_expense_id"))
    End Sub

    <Fact>
    Public Sub MyListTotalsTheTimeSlipsAndTheExpenseSlipsApart()
        Dim user = EnterTimeAndExpense(MakeTeam())
        ' a new sign-in: no search or filter of an earlier visit is in force
        user.Get("/Default.aspx?loginaction=destroy")
        ' A fresh sign-in after destroying the old one, so the list opens with no earlier search
        ' in force.
        user.LogIn()

        user.Get("/TimeExpense/TEList.aspx?Page=Time")

        Dim us = Globalization.CultureInfo.GetCultureInfo("en-US")
        ' Sums over every slip of the type in the database, not only this test's, since the list
        ' is opened without a search; COALESCE gives 0 when there are none.
        Dim sum = Function(column As String, type As Integer) CDec(Exec("SELECT COALESCE(SUM(" & column & "), 0) FROM time_expense WHERE slip_type_id = @p0", type))
        ' Formatted as en-US shows them: f2 as in "2.00" and c2 as in "$200.00".
        Assert.Equal(sum("hours", 1).ToString("f2", us), Shown(user.Html, "txthours"))
        Assert.Equal(sum("total", 1).ToString("c2", us), Shown(user.Html, "txttime"))
        Assert.Equal(sum("total", 2).ToString("c2", us), Shown(user.Html, "txtexpense"))
    End Sub

    <Fact>
    Public Sub TheListPutsTheTickedSlipOnAnotherJobCode()
        Dim t = MakeTeam()
        Dim code = NewCode(t, "Detailing", 120)
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        Dim id = Slip(t.Tag & " time", "time_expense_id")
        FindSlips(user, t.Tag)

        ' Job code chooses what the dialog's Update changes; the code picker fills newJobCode
        Tick(user, "gridTE", "hiddenTEid", id, New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkJobCode"}})
        ' A second postback with the slip ticked again: the code's name and the id the picker
        ' would put in newJobCode, then the dialog's Update.
        Tick(user, "gridTE", "hiddenTEid", id, New Dictionary(Of String, String) From {{"txtjobCode", "Detailing"}, {"newJobCode", code.ToString()}}, "btnUpdatePhJb")

        Assert.Equal(code, CType(Slip(t.Tag & " time", "job_code_id"), Guid))
        Assert.Equal(t.Phase, CType(Slip(t.Tag & " time", "phase_id"), Guid))
        ' The slip keeps its phase and is repriced at the new code's rate: 2 h × 120 = 240.
        Assert.Equal(240.0, CDbl(Slip(t.Tag & " time", "total")))
    End Sub

    <Fact>
    Public Sub UpdateOnTheListSavesTheHoursTypedForATickedDraftSlip()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        FindSlips(user, t.Tag)

        ' The key is the slip id as Slip returns it; TypeHours turns it into a string to find the
        ' row.
        TypeHours(user, "gridTE", "hiddenTEid", New Dictionary(Of Object, String) From {{Slip(t.Tag & " time", "time_expense_id"), "3"}})

        ' The draft slip on the invoice takes the hours typed into its row.
        Assert.Equal(3.0, CDbl(Slip(t.Tag & " time", "hours")))
    End Sub

    ''' <summary>Follows the report window the page opened (the report centre on the Time Expense List); returns what it shows.</summary>
    Private Shared Function PrintedList(user As WebUser) As String
        ' Captures the report address after the "..", so it can be requested from the site's root.
        Dim window = Text.RegularExpressions.Regex.Match(user.Html, "window\.open\('\.\.(/Main/ReportCenter\.aspx\?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_Time\+Expense\+List)'")
        Assert.True(window.Success, "Print opens the report window")
        ' the report centre's address as the system page saves it
        Exec("DELETE FROM AOSTable WHERE ParamName = 'REPORTCENTER_URL'; INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('REPORTCENTER_URL', @p0)", Stack.WebBase & "/ReportCenter/Default.aspx")
        ' The report centre setting is removed again even when the GET fails, so it does not
        ' outlast this call.
        Try
            ' Get follows the report centre's redirects and returns the last page it reaches.
            Return user.Get(window.Groups(1).Value)
        Finally
            Exec("DELETE FROM AOSTable WHERE ParamName = 'REPORTCENTER_URL'")
        End Try
    End Function

    <Fact>
    Public Sub PrintOnTheListAndOnTheSlipPagePrintTheirSlips()
        Dim t = MakeTeam()
        Dim user = EnterTimeAndExpense(t)
        Dim id = Slip(t.Tag & " time", "time_expense_id").ToString()

        FindSlips(user, t.Tag)
        ' Print on the list opens the report window for every slip found, both of this test's
        ' among them.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkPrint"}})
        Dim list = PrintedList(user)
        Assert.Contains(t.Tag & " time", list)
        Assert.Contains(t.Tag & " expense", list)

        ' the slip page prints the slip loaded in its frame
        Dim frame = user.Get("/TimeExpense/TimeAndExpense.aspx?Page=Time&id=" & id)
        ' The frame page's address is kept so the post below goes back to it and not to the slip
        ' page.
        Dim frameUrl = user.Url
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & id)
        ' The slip is loaded in the session as the frame would load it; then the frame page's HTML
        ' and address are put back, so Print posts the outer page with its own hidden fields.
        user.Html = frame : user.Url = frameUrl
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkPrint"}})
        Dim one = PrintedList(user)
        Assert.Contains(t.Tag & " time", one)
        ' Print on the slip page prints only the slip loaded in its frame.
        Assert.DoesNotContain(t.Tag & " expense", one)
    End Sub

    <Fact>
    Public Sub TheFilterPageShowsAProjectsSlipsAndUpdatesTheTickedOnes()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))
        Dim timeId = Slip(t.Tag & " time", "time_expense_id")
        Dim expenseId = Slip(t.Tag & " expense", "time_expense_id")

        FilterOnProject(user, t)

        ' The filter page's grid names its rows' id field slipid, not hiddenTEid.
        Assert.Equal(2, Rows(user.Html, "gridTimeExpense", "slipid").Count)
        ' This page shows the hours without decimals, unlike the list's "2.00".
        Assert.Equal("2", Shown(user.Html, "txthours"))
        Assert.Equal("$200.00", Shown(user.Html, "txttime"))
        Assert.Equal("$50.00", Shown(user.Html, "txtexpense"))

        ' approve the time slip and give it another cost rate; put the expense slip on hold and mark it up
        Tick(user, "gridTimeExpense", "slipid", timeId, New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkApprove"}})
        ' Each action is a separate postback, so the slip is ticked again every time; the button
        ' name is the one the page uses.
        Tick(user, "gridTimeExpense", "slipid", timeId, New Dictionary(Of String, String) From {{"txtCostRate", "55"}}, "btnUpdateCoseRate")
        ' Charge status -1 is the status that shows the hold image asserted below.
        Tick(user, "gridTimeExpense", "slipid", expenseId, New Dictionary(Of String, String) From {{"ddlchargestatus", "-1"}}, "btnUpdateUpdateChrgStatus")
        ' lnkApplyMarkUP sets flag_markup on the ticked expense slip.
        Tick(user, "gridTimeExpense", "slipid", expenseId, New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkApplyMarkUP"}})

        Assert.Equal(1, CInt(Slip(t.Tag & " time", "flag_approved")))
        Assert.Equal(55.0, CDbl(Slip(t.Tag & " time", "cost_rate")))
        Assert.Equal(-1, CInt(Slip(t.Tag & " expense", "charge_status_id")))
        Assert.Contains("slip_hold", Slip(t.Tag & " expense", "completion_image").ToString())
        Assert.Equal(1, CInt(Slip(t.Tag & " expense", "flag_markup")))
    End Sub

    ''' <summary>Ticks the slip in the grid with the hours typed into its row (its code and description
    ''' posted as shown) and presses Update.</summary>
    Private Shared Sub TypeHours(user As WebUser, grid As String, idField As String, hours As Dictionary(Of Object, String))
        ' Rows of the page as it stands; a slip missing from the grid throws KeyNotFoundException
        ' here.
        Dim found = Rows(user.Html, grid, idField)
        Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkMultiUpdate"}}
        For Each slipHours In hours
            Dim row = found(slipHours.Key.ToString())
            ' The row's hours box gets the typed value, and its tick is what makes Update act on
            ' the row.
            fields(row & "$chkSelect") = "on" : fields(row & "$Hours") = slipHours.Value
            ' The code and the description are posted as the row shows them, so only the hours
            ' change.
            fields(row & "$Job_Code") = "Drafting"
            fields(row & "$txtDescription") = Exec("SELECT description FROM time_expense WHERE time_expense_id = @p0", slipHours.Key).ToString()
        Next
        ' One post for all rows, with lnkMultiUpdate as the target and no button.
        user.Post(fields)
    End Sub

    <Fact>
    Public Sub UpdateOnTheFilterPageSavesTheHoursTypedForATickedDraftSlip()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        Dim id = Slip(t.Tag & " time", "time_expense_id")
        FilterOnProject(user, t)

        TypeHours(user, "gridTimeExpense", "slipid", New Dictionary(Of Object, String) From {{id, "3"}})

        ' The hours are saved: 3 instead of 2.
        Assert.Equal(3.0, CDbl(Slip(t.Tag & " time", "hours")))
        ' The invoice follows its draft slip: 3 h × 100 = 300 where it was 200.
        Assert.Equal(300.0, CDbl(Exec("SELECT invoice_amount FROM invoice WHERE invoice_id = @p0", invoice)))
    End Sub

    <Fact>
    Public Sub UpdateOnTheFilterPageSaysSoWhenATickedSlipsHoursCannotBeRead()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        FilterOnProject(user, t)

        ' "2h" cannot be read as a number of hours.
        TypeHours(user, "gridTimeExpense", "slipid", New Dictionary(Of Object, String) From {{Slip(t.Tag & " time", "time_expense_id"), "2h"}})

        Assert.Contains("could not be updated", user.Html)
        ' The page reports the failure and does not also claim success.
        Assert.DoesNotContain("updated successfully", user.Html)
    End Sub

    <Fact>
    Public Sub UpdateOnTheFilterPageSavesTheOtherTickedSlipsAfterOneWithZeroHours()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        Dim early = SlipFields(t, "1", "100", t.Tag & " early")
        ' A day earlier than the other slips, so it is a separate row in the grid.
        early("txtDate") = "12/13/2026"
        EnterSlip(user, early)
        ' The early slip is also made a draft of 100 on the same invoice.
        Exec("UPDATE time_expense SET invoice_id = @p0, invoiced_amount = 100, completion_image = '../AO_Images/slip_draft.png' WHERE description = @p1", invoice, t.Tag & " early")
        FilterOnProject(user, t)

        ' 0 h typed on the draft slip the grid lists first, 3 h on the one after it
        Dim found = Rows(user.Html, "gridTimeExpense", "slipid")
        ' Ordering by the row prefix puts first the draft the grid lists first, whichever of the
        ' two that turns out to be.
        Dim drafts = {Slip(t.Tag & " early", "time_expense_id"), Slip(t.Tag & " time", "time_expense_id")}.OrderBy(Function(id) found(id.ToString())).ToArray()
        ' 0 h on the first draft and 3 h on the second, in one post.
        TypeHours(user, "gridTimeExpense", "slipid", New Dictionary(Of Object, String) From {{drafts(0), "0"}, {drafts(1), "3"}})

        ' The second draft keeps its 3 h after the zero on the row before it.
        Assert.Equal(3.0, CDbl(Exec("SELECT hours FROM time_expense WHERE time_expense_id = @p0", drafts(1))))
    End Sub

    <Fact>
    Public Sub AnApprovedSlipKeepsItsChargeStatusAndASlipOnHoldIsNotApproved()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))
        Dim timeId = Slip(t.Tag & " time", "time_expense_id")
        Dim expenseId = Slip(t.Tag & " expense", "time_expense_id")
        FilterOnProject(user, t)

        Tick(user, "gridTimeExpense", "slipid", timeId, New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkApprove"}})
        ' Charge status 0 is posted for the approved time slip, which must keep its charge status
        ' of 1.
        Tick(user, "gridTimeExpense", "slipid", timeId, New Dictionary(Of String, String) From {{"ddlchargestatus", "0"}}, "btnUpdateUpdateChrgStatus")
        Tick(user, "gridTimeExpense", "slipid", expenseId, New Dictionary(Of String, String) From {{"ddlchargestatus", "-1"}}, "btnUpdateUpdateChrgStatus")
        ' Approve after the hold: the expense slip stays unapproved and on hold.
        Tick(user, "gridTimeExpense", "slipid", expenseId, New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkApprove"}})

        Assert.Equal(1, CInt(Slip(t.Tag & " time", "charge_status_id")))
        Assert.Contains("slip_approved", Slip(t.Tag & " time", "completion_image").ToString())
        Assert.Equal(0, CInt(Slip(t.Tag & " expense", "flag_approved")))
        Assert.Contains("slip_hold", Slip(t.Tag & " expense", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub TheTimeCardShowsTheWeeksHoursAndTotals()
        Dim t = MakeTeam()
        ' The project is made billable.
        Exec("UPDATE project SET flag_billable = 1 WHERE project_id = @p0", t.Project)
        ' No hours on the first and last day of the week and 8 on each of the five between, so 40
        ' h are required.
        Exec("UPDATE user_hr SET req_hours1 = 0, req_hours2 = 8, req_hours3 = 8, req_hours4 = 8, req_hours5 = 8, req_hours6 = 8, req_hours7 = 0 WHERE user_id = @p0", t.Member)
        ' the card starts its week on the firm's first day of the week (1 = Sunday ... 7 = Saturday)
        Dim first = Stack.Scalar("SELECT start_of_week_day_number FROM invoice_defaults WHERE ol_client_id = 1")
        ' No row, or an empty or null value, counts as 1.
        Dim firstDay = If(IsDBNull(first) OrElse first Is Nothing OrElse first.ToString() = "", 1, CInt(first))
        ' DayOfWeek + 1 numbers the days 1 to 7 from Sunday, and the Mod 7 gives the days back to
        ' the firm's first day: a Wednesday is 4, so with the first day 1 it goes back (4 - 1 + 7)
        ' Mod 7 = 3 days, and with the first day 2 it goes back 2.
        Dim weekStart = Date.Today.AddDays(-((CInt(Date.Today.DayOfWeek) + 1 - firstDay + 7) Mod 7))
        Dim user = NewUser()
        Dim charged = SlipFields(t, "2", "100", t.Tag & " charged")
        ' The charged slip falls on the week's second day.
        charged("txtDate") = UsDate(weekStart.AddDays(1))
        EnterSlip(user, charged)
        Dim notCharged = SlipFields(t, "1.5", "100", t.Tag & " not charged")
        ' The slip on the third day is entered with charge status 0.
        notCharged("txtDate") = UsDate(weekStart.AddDays(2))
        notCharged("ddChargeStatus") = "0"
        EnterSlip(user, notCharged)

        user.Get("/TimeExpense/Time.aspx")
        ' Picking the member in ddEmployee is posted as the dropdown's postback, which loads that
        ' member's week.
        user.Post(New Dictionary(Of String, String) From {{"ddEmployee", t.Member.ToString()}, {"__EVENTTARGET", "ddEmployee"}})

        ' the week's columns are named Sun to Sat by position
        Assert.Equal(UsDate(weekStart), Shown(user.Html, "Sun_Date"))
        ' MON is the week's second column and TUE the third, whatever day the firm's week starts
        ' on.
        Assert.Equal("2", Shown(user.Html, "Hrs_Entered_MON"))
        Assert.Equal("1.5", Shown(user.Html, "Hrs_Entered_TUE"))
        ' The 2 h charged and the 1.5 h not charged are totalled apart.
        Assert.Equal("2", Shown(user.Html, "lbl_ChgTotal"))
        Assert.Equal("1.5", Shown(user.Html, "lbl_NonChgTotal"))
        ' 2 + 1.5 = 3.5 h entered, against 40 required, which leaves 40 - 3.5 = 36.5.
        Assert.Equal("3.5", Shown(user.Html, "Hrs_Entered_Total"))
        Assert.Equal("40", Shown(user.Html, "Hrs_Req_Total"))
        Assert.Equal("36.5", Shown(user.Html, "Hrs_Rem_Total"))
        ' 5 % equals the charged 2 h over the 40 h required.
        Assert.Equal("5%", Shown(user.Html, "Slip_Eff_Total"))
    End Sub

    <Fact>
    Public Sub ASlipIsMadeFromACalendarEventForItsAttendee()
        Dim t = MakeTeam()
        Dim eventId = MakeEvent(t)
        Dim user = NewUser()

        ' the event's "create slip" link opens the slip window for the event
        OpenEvent(user, eventId)
        ' In the page the link's quotes are HTML-encoded as &#39;; group 1 is the slip window's
        ' address after the "..".
        SaveSlipWindow(user, t, "window\.open\(&#39;\.\.(/Cal/CalendarSlips\.aspx\?arguments=[^&]*)&#39;")

        Dim description = t.Tag & " site meeting"
        ' The slip takes the member attending, the event's project, and the phase and code set in
        ' the window.
        Assert.Equal(t.Member, CType(Slip(description, "user_id"), Guid))
        Assert.Equal(t.Project, CType(Slip(description, "project_id"), Guid))
        Assert.Equal(t.Phase, CType(Slip(description, "phase_id"), Guid))
        Assert.Equal(t.JobCode, CType(Slip(description, "job_code_id"), Guid))
        Assert.Equal(New Date(2026, 12, 16), CDate(Slip(description, "slip_date")))
        ' The event's 2.5 h at the member rate of 100 give 250, with the member's cost rate of 40.
        Assert.Equal(2.5, CDbl(Slip(description, "hours")))
        Assert.Equal(250.0, CDbl(Slip(description, "total")))
        Assert.Equal(40.0, CDbl(Slip(description, "cost_rate")))
        Assert.Contains("slip_complete", Slip(description, "completion_image").ToString())
    End Sub

    ''' <summary>Opens the slip window whose address the page's script holds (pattern's group 1) and saves it
    ''' with the team's phase and code, for the team member chosen there when one is given.</summary>
    Private Shared Sub SaveSlipWindow(user As WebUser, t As Team, pattern As String, Optional member As String = Nothing)
        Dim link = Text.RegularExpressions.Regex.Match(user.Html, pattern)
        Assert.True(link.Success, "the page opens the slip window")
        ' The window's page is loaded first, so its hidden fields go into the post.
        user.Get(link.Groups(1).Value)
        ' When member is Nothing the field still goes out with an empty value, since & treats
        ' Nothing as an empty string.
        user.Post(New Dictionary(Of String, String) From {
            {"ddTeamMembers", member}, {"txt_projectphase", "Design"}, {"Hidden_projectphase", t.Phase.ToString()},
            {"txt_jobcode", "Drafting"}, {"Hidden_jobcode", t.JobCode.ToString()}, {"__EVENTTARGET", "LnkOk"}})
    End Sub

    ''' <summary>Admin enters the team's event of 12/16/2026, 9:00 to 12:00, on the event form and ticks both
    ''' team members (Admin and the member) as attendees; returns its event_id.</summary>
    Private Shared Function EnterTeamEvent(user As WebUser, t As Team) As Integer
        ' An empty pEventID opens a blank event form, loaded the way the calendar's frame loads
        ' it.
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventID=")
        user.Get("/Cal/EventDetails.aspx?pEventID=")
        ' lnkSave saves the event with the project, a three-hour span and the description that
        ' later becomes the slips' description.
        user.Post(New Dictionary(Of String, String) From {
            {"txtEventID", t.Tag & " meeting"}, {"DDType", "00000003-0000-0000-0000-000000000000"}, {"DDProjectID", t.Project.ToString()}, {"ddProjectName", t.Project.ToString()},
            {"txtDate", "12/16/2026"}, {"txtStartTime", "09:00 AM"}, {"txtEndTime", "12:00 PM"}, {"txtHrs", "3"}, {"txtDescription", t.Tag & " site meeting"}, {"__EVENTTARGET", "lnkSave"}})
        ' The event is found by its name, which begins with the test's unique tag.
        Dim id = CInt(Exec("SELECT event_id FROM event WHERE name = @p0", t.Tag & " meeting"))
        OpenEvent(user, id)
        Dim ticks As New Dictionary(Of String, String) From {{"__EVENTTARGET", "LnkAssignTeam"}}
        ' Ticks every chkAssignTeam box of the team grid, one for each team member: the member,
        ' and Admin when MakeTeam added Admin.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(user.Html, "name=""(gridteam_projects\$\w+\$chkAssignTeam)""")
            ticks(m.Groups(1).Value) = "on"
        Next
        ' LnkAssignTeam makes the ticked members attendees of the event.
        user.Post(ticks)
        Return id
    End Function

    <Fact>
    Public Sub ASlipIsMadeFromAnEnteredEventForEachTeamAttendee()
        Dim t = MakeTeam()
        ' The code gets a rate of its own, 110, which both attendees' slips take: 3 h × 110 = 330,
        ' Admin's rate of 0 notwithstanding.
        Exec("UPDATE project_job_code SET bill_rate = 110 WHERE project_job_code_id = @p0", t.JobCode)
        Dim user = NewUser()
        EnterTeamEvent(user, t)

        ' two team members attend: Create slip asks for one member or all; All opens the slip window for every attendee
        Assert.Contains("ShowConfirmationDialog(this)", user.Html)
        ' The confirmation's All button is pressed with no other fields.
        user.Post(New Dictionary(Of String, String), "cmdAll")
        ' After this postback the script writes plain quotes rather than &#39;.
        SaveSlipWindow(user, t, "window\.open\('\.\.(/Cal/CalendarSlips\.aspx\?arguments=[^']*)'")

        For Each member In {t.Member, New Guid(AdminId)}
            ' Each attendee's slip is found by the shared description together with that
            ' attendee's user_id.
            Dim slipOf = Function(column As String) Exec("SELECT " & column & " FROM time_expense WHERE description = @p0 AND user_id = @p1", t.Tag & " site meeting", member)
            Assert.Equal(3.0, CDbl(slipOf("hours")))
            Assert.Equal(330.0, CDbl(slipOf("total")))
            Assert.Equal(t.Phase, CType(slipOf("phase_id"), Guid))
            Assert.Equal(t.JobCode, CType(slipOf("job_code_id"), Guid))
        Next
    End Sub

    <Fact>
    Public Sub OneOfTheCreateSlipDialogMakesTheSlipForTheChosenTeamMember()
        Dim t = MakeTeam()
        Dim contact = Guid.NewGuid()
        ' A contact for the member, linked both ways to the user row.
        Exec("INSERT INTO contact (contact_id, contact_name, last_name, ol_client_id, user_id) VALUES (@p0, @p1, @p1, 1, @p2)", contact, t.Tag & " member", t.Member)
        Exec("UPDATE user_table SET contact_id = @p0 WHERE user_id = @p1", contact, t.Member)
        Dim user = NewUser()
        EnterTeamEvent(user, t)

        ' The confirmation's One button asks for a single member.
        user.Post(New Dictionary(Of String, String), "cmdOne")
        ' The window opened for one member has arguments ending in ",True"; the member is chosen
        ' in its ddTeamMembers.
        SaveSlipWindow(user, t, "window\.open\('\.\.(/Cal/CalendarSlips\.aspx\?arguments=[^']*,True)'", t.Member.ToString())

        ' The window lists the member by id and shown name.
        Assert.Contains("value=""" & t.Member.ToString() & """>" & t.Tag & " member<", user.Html)
        Assert.Equal(t.Member, CType(Slip(t.Tag & " site meeting", "user_id"), Guid))
        ' Only the chosen member gets a slip.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE description = @p0", t.Tag & " site meeting")))
    End Sub

    <Fact>
    Public Sub AnEventWithoutAttendeesOffersNoSlip()
        Dim t = MakeTeam()
        Dim eventId = MakeEvent(t)
        ' The event's only attendee is removed.
        Exec("DELETE FROM event_attendee WHERE event_id = @p0", eventId)
        Dim user = NewUser()

        OpenEvent(user, eventId)

        Assert.Contains("There are no project team members assigned to this event.", user.Html)
        ' Without attendees the page offers no link to the slip window.
        Assert.DoesNotContain("CalendarSlips.aspx", user.Html)
    End Sub

    <Fact>
    Public Sub ACalendarSlipWithoutPhaseAndCodeIsIncomplete()
        Dim t = MakeTeam()
        Dim eventId = MakeEvent(t)
        Dim user = NewUser()

        ' The slip window opened straight away with its arguments: the project id, "+", a comma
        ' and the event id.
        user.Get("/Cal/CalendarSlips.aspx?arguments=" & t.Project.ToString() & "+," & eventId)
        ' Saved with no phase or code chosen.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "LnkOk"}})

        ' The slip still takes the event's 2.5 h but has no phase, so it is incomplete.
        Assert.Equal(2.5, CDbl(Slip(t.Tag & " site meeting", "hours")))
        Assert.True(IsDBNull(Slip(t.Tag & " site meeting", "phase_id")))
        Assert.Contains("slip_incomplete", Slip(t.Tag & " site meeting", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub TheFramePageDuplicatesAndDeletesTheOpenSlip()
        Dim t = MakeTeam()
        Dim user = NewUser()
        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(SlipFields(t, "1", "50", t.Tag & " expense", expense:=True), "saveBtn")
        Dim id = Slip(t.Tag & " expense", "time_expense_id").ToString()

        ' the frame page, then the slip in its frame, then Duplicate on the frame page
        Dim frame = user.Get("/TimeExpense/TimeAndExpense.aspx?Page=Time&id=" & id)
        Dim frameUrl = user.Url
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & id)
        user.Html = frame : user.Url = frameUrl
        ' Linkduplicate on the frame page copies the slip loaded in the session.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "Linkduplicate"}})
        ' After the duplicate the frame page's TEID holds the copy's id.
        Dim copy = Text.RegularExpressions.Regex.Match(user.Html, "id=""TEID"" name=""TEID"" value=""([^""]+)""").Groups(1).Value

        Assert.Equal(2, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE description = @p0", t.Tag & " expense")))
        ' The copy keeps the expense slip's total with tax, 57.5.
        Assert.Equal(57.5, CDbl(Exec("SELECT total_with_tax FROM time_expense WHERE time_expense_id = @p0", New Guid(copy))))

        ' Delete acts on the copy now held as the open slip
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkdelete"}})

        ' Delete removed the copy and left the slip it was copied from.
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @p0", New Guid(copy))))
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @p0", New Guid(id))))
    End Sub

    <Fact>
    Public Sub AnExpenseSlipOpenedFromTheListIsShownAndSavedAsAnExpense()
        Dim t = MakeTeam()
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "1", "50", t.Tag & " expense", expense:=True))
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " time"))
        Dim id = Slip(t.Tag & " expense", "time_expense_id").ToString()

        ' the list's link opens the frame page on the slip, and its frame the slip
        FindSlips(user, t.Tag)
        ' Follows the list's link to the frame page on the expense slip; the pattern ignores case
        ' and takes the address after the "..".
        user.Get(Find(user.Html, "(?i)href=""\.\.(/TimeExpense/TimeAndExpense\.aspx\?id=" & id & ")"""))
        ' Then loads the slip the frame page names in TEID, as its frame would.
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & Find(user.Html, "id=""TEID"" name=""TEID"" value=""([^""]+)"""))
        Dim edit = SlipFields(t, "1", "60", t.Tag & " expense", expense:=True)
        ' The slip type is posted as the page shows it checked; the asserts below show it is the
        ' expense option.
        edit("slipType") = Find(user.Html, "name=""slipType"" value=""(\w+)"" checked")
        user.Post(edit, "saveBtn")

        ' The slip stays an expense slip, and its 1 unit at 60 gives 60.
        Assert.Equal(2, CInt(Slip(t.Tag & " expense", "slip_type_id")))
        Assert.Equal(60.0, CDbl(Slip(t.Tag & " expense", "total")))
    End Sub

    ''' <summary>What the slip's script asks AOAjax RATETAX for (the rate type with its query) as the member.</summary>
    Private Shared Function RateTax(user As WebUser, t As Team, rateType As String) As String
        ' The rate type carries its own query, such as "JobCode&job_code_id=..."; it goes through
        ' the user's client, so the session cookie is sent.
        Return user.Client.GetStringAsync(Stack.WebBase & "/Ajax/AOAjax.ashx?action=RATETAX&userID=" & t.Member.ToString() & "&RateType=" & rateType).Result
    End Function

    ''' <summary>What the slip's script asks AOAjax RATETAX for the member when a box picks a value (a field of its answer).</summary>
    Private Shared Function Rate(user As WebUser, t As Team, rateType As String, field As String) As String
        ' Takes the field's quoted number from the answer, such as "billRate":"110"; the test
        ' fails when the field is missing.
        Return Find(RateTax(user, t, rateType), """" & field & """:""([-\d.]+)""")
    End Function

    <Fact>
    Public Sub ATimeSlipTakesItsCodesBillRateElseTheMemberRate()
        Dim t = MakeTeam()
        Dim survey = NewCode(t, "Survey", 110)
        Dim user = NewUser()

        ' the team's code has no rate of its own (-1): the member rate; Survey has its own
        Assert.Equal("-1", Rate(user, t, "JobCode&job_code_id=" & t.JobCode.ToString(), "billRate"))
        Assert.Equal("100", Rate(user, t, "Project&ProjetID=" & t.Project.ToString(), "billRate"))
        Assert.Equal("40", Rate(user, t, "UserCost", "costrate"))
        ' Survey's own rate, 110, is what the slip's rate box gets.
        Dim f = SlipFields(t, "2", Rate(user, t, "JobCode&job_code_id=" & survey.ToString(), "billRate"), t.Tag & " survey")
        f("HiddenJobCodeName") = survey.ToString() : f("txtJobCodeName") = "Survey"
        EnterSlip(user, f)

        ' 2 h × 110 = 220, with the member's cost rate of 40.
        Assert.Equal(110.0, CDbl(Slip(t.Tag & " survey", "bill_rate")))
        Assert.Equal(220.0, CDbl(Slip(t.Tag & " survey", "total")))
        Assert.Equal(40.0, CDbl(Slip(t.Tag & " survey", "cost_rate")))
    End Sub

    ''' <summary>What a slip box's lookup answers as the page's script asks it (AOAjax TABLELOOKUP: the
    ''' rows of table, or of one project's rows where projectId is given, whose text begins with q).</summary>
    Private Shared Function Lookup(user As WebUser, table As String, textFld As String, valueFld As String, q As String, Optional projectId As Object = Nothing) As String
        Return user.Client.GetStringAsync(Stack.WebBase & "/Ajax/AOAjax.ashx?action=TABLELOOKUP&tableName=" & table & "&textFld=" & textFld & "&valueFld=" & valueFld &
                                          If(projectId Is Nothing, "", "&projectId=" & projectId.ToString()) & "&q=" & Uri.EscapeDataString(q)).Result
    End Function

    ''' <summary>The id of the lookup's entry whose text is text.</summary>
    Private Shared Function IdOf(answer As String, entry As String) As String
        Return Find(answer, "(?m)^" & Text.RegularExpressions.Regex.Escape(entry) & " \|\. ([0-9a-fA-F-]{36})")
    End Function

    <Fact>
    Public Sub ASlipTakesTheIdsItsBoxesLookUpAndTheTaxOfItsCode()
        Dim t = MakeTeam()
        ' The team's code is set to charge the first tax rate.
        Exec("UPDATE project_job_code SET tax_tworates_userate1 = 1 WHERE project_job_code_id = @p0", t.JobCode)
        Dim user = NewUser()
        user.Get("/TimeExpense/TEDetail.aspx")
        Dim f = SlipFields(t, "2", "100", t.Tag & " looked up")
        ' The ids come from the lookups rather than from the Team, so the saved slip shows whether
        ' each box's lookup found the right row; phase and code are looked up within the project
        ' by their first letters.
        f("HiddenEmpName") = IdOf(Lookup(user, "user_table", "clc_user_name", "user_id", t.Tag), t.Tag & " member")
        f("HiddenProjectName") = IdOf(Lookup(user, "project", "project_name", "project_id", t.Tag), t.Tag & " project")
        f("HiddenPhaseName") = IdOf(Lookup(user, "project_phase", "phase_name", "project_phase_id", "De", t.Project), "Design")
        f("HiddenJobCodeName") = IdOf(Lookup(user, "project_job_code", "job_code_name", "project_job_code_id", "Dr", t.Project), "Drafting")
        ' the code's tax as fp_SlipTax asks for it and puts it in the hidden fields (rates in percent)
        Dim tax = user.Client.GetStringAsync(Stack.WebBase & "/Ajax/AOAjax.ashx?action=RATETAX&RateType=SlipTaxDetail&isTime=true&userID=" & f("HiddenEmpName") & "&job_code_id=" & f("HiddenJobCodeName")).Result
        ' The tax method as the answer gives it.
        f("hdntax_method") = Find(tax, """tax_method"":""(\w+)""")
        ' The answer gives the rates as fractions and the hidden fields take percent: 0.05 becomes
        ' 5.
        f("hdntax_rate1") = (CDbl(Find(tax, """tax1"":([\d.]+)")) * 100).ToString()
        f("hdntax_rate2") = (CDbl(Find(tax, """tax2"":([\d.]+)")) * 100).ToString()
        ' Only the first tax is ticked, since SlipFields leaves the tax boxes off time slips.
        f("hdnchkPST") = If(Find(tax, """flag_tax1"":(\d)") = "1", "CHECKED", "")
        user.Post(f, "saveBtn")

        Assert.Equal(t.Member, CType(Slip(t.Tag & " looked up", "user_id"), Guid))
        Assert.Equal(t.Project, CType(Slip(t.Tag & " looked up", "project_id"), Guid))
        Assert.Equal(t.Phase, CType(Slip(t.Tag & " looked up", "phase_id"), Guid))
        Assert.Equal(t.JobCode, CType(Slip(t.Tag & " looked up", "job_code_id"), Guid))
        ' 2 h × 100 = 200, plus 5 % tax = 210.
        Assert.Equal(210.0, CDbl(Slip(t.Tag & " looked up", "total_with_tax")))
        Assert.Contains("slip_complete", Slip(t.Tag & " looked up", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub APhaseOrCodeLookupListsOnlyTheChosenProjectsOwn()
        Dim t = MakeTeam(), other = MakeTeam()
        Dim user = NewUser()
        ' Phases named "Design" exist on both projects; only the other project's own phase may be
        ' listed.
        Dim phases = Lookup(user, "project_phase", "phase_name", "project_phase_id", "Design", other.Project)
        Assert.Contains(other.Phase.ToString(), phases)
        Assert.DoesNotContain(t.Phase.ToString(), phases)
        ' With an empty query the code lookup for the other project must not list this team's
        ' code.
        Assert.DoesNotContain(t.JobCode.ToString(), Lookup(user, "project_job_code", "job_code_name", "project_job_code_id", "", other.Project))
    End Sub

    <Fact>
    Public Sub ATimeCardRowIsSavedWithTheProjectPhaseAndCodeLookedUp()
        Dim t = MakeTeam()
        Dim user = NewUser()
        user.Get("/TimeExpense/Time.aspx")
        user.Post(New Dictionary(Of String, String) From {{"ddEmployee", t.Member.ToString()}, {"__EVENTTARGET", "ddEmployee"}})
        ' The card's header row is filled with the lookups' ids and added with the btnNew image
        ' button.
        user.Post(New Dictionary(Of String, String) From {
            {"txtProjectHeader", t.Tag & " project"}, {"gridTE_HiddenProjectHeader", IdOf(Lookup(user, "project", "project_name", "project_id", t.Tag), t.Tag & " project")},
            {"txtPhaseHeader", "Design"}, {"gridTE_HiddenPhaseHeader", IdOf(Lookup(user, "project_phase", "phase_name", "project_phase_id", "", t.Project), "Design")},
            {"txtJobCodeHeader", "Drafting"}, {"gridTE_HiddenJobCodeHeader", IdOf(Lookup(user, "project_job_code", "job_code_name", "project_job_code_id", "", t.Project), "Drafting")},
            {"txtDescriptionHeader", t.Tag & " card"}, {"txtHoursHeader", "2"}, {"chkChargeHeader", "on"}}, imageButton:="btnNew")

        Assert.Equal(t.Project, CType(Slip(t.Tag & " card", "project_id"), Guid))
        Assert.Equal(t.JobCode, CType(Slip(t.Tag & " card", "job_code_id"), Guid))
        ' 2 h at the member rate of 100 give 200.
        Assert.Equal(200.0, CDbl(Slip(t.Tag & " card", "total")))
        Assert.Contains("slip_complete", Slip(t.Tag & " card", "completion_image").ToString())
    End Sub

    <Fact>
    Public Sub AnExpenseCodeChosenFillsTheSlipsRateUnitsAndCostRate()
        Dim t = MakeTeam()
        ' A default amount of 12.5 per unit, 2 units, a cost rate of 10 and reimbursable to the
        ' employee.
        Exec("UPDATE account_code SET default_amount = 12.5, default_quantity = 2, cost_rate = 10, emp_reimbursable = 1 WHERE account_code_id = @p0", t.Account)
        Dim user = NewUser()
        user.Get("/TimeExpense/TEDetail.aspx")
        ' the code's defaults as fp_SlipExpenseCode puts them in the units, rate and reimbursable boxes
        Dim code = RateTax(user, t, "Accountcode&account_id=" & t.Account.ToString())
        ' The answer marks the code reimbursable.
        Assert.Contains("""emp_reinb"":true", code)
        ' The code's quantity goes into the hours box and its rate into the rate box, as the
        ' script would fill them.
        Dim f = SlipFields(t, Find(code, """quantity"":""([\d.]+)"""), Find(code, """billRate"":""([\d.]+)"""), t.Tag & " parking", expense:=True)
        ' Rate type 1 here, and the reimbursable box ticked.
        f("ddRateType") = "1" : f("chkER") = "on"
        user.Post(f, "saveBtn")

        ' 2 × 12.5 = 25, with the code's cost rate of 10 and the reimbursable flag kept.
        Assert.Equal(25.0, CDbl(Slip(t.Tag & " parking", "total")))
        Assert.Equal(10.0, CDbl(Slip(t.Tag & " parking", "cost_rate")))
        Assert.Equal(1, CInt(Slip(t.Tag & " parking", "flag_employee_reimbursable")))
    End Sub

    <Fact>
    Public Sub APhasePickedShowsItsHoursUsedAndRemainingAsTheSavedSlipDoes()
        Dim t = MakeTeam()
        ' A phase budget of 40 h, with the code capped and linked to the phase.
        Exec("UPDATE project_phase SET budget_hours = 40 WHERE project_phase_id = @p0", t.Phase)
        Exec("UPDATE project_job_code SET flag_cap = 1 WHERE project_job_code_id = @p0", t.JobCode)
        Exec("INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), t.Phase, t.JobCode)
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "3", "100", t.Tag & " design"))

        ' what fp_SlipPhaseHours gets for the phase picked on a new slip, and what the saved slip shows
        Dim hours = RateTax(user, t, "ProjectPhase&sliptypeid=1&phaseid=" & t.Phase.ToString())
        ' The 3 h of the saved slip count as used against a budget of 40.
        Assert.Equal(3D, CDec(Find(hours, """tHours"":([\d.]+)")))
        Assert.Equal(40D, CDec(Find(hours, """budget_hours"":([\d.]+)")))
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & Slip(t.Tag & " design", "time_expense_id").ToString())
        ' The saved slip shows the same: 3 h used and 40 - 3 = 37 remaining.
        Assert.Equal(3D, CDec(Shown(user.Html, "lblHrsUsed")))
        Assert.Equal(37D, CDec(Shown(user.Html, "lblHrsRemaining")))
    End Sub

    <Fact>
    Public Sub TheSlipsTimerStartedAndSavedRunsWhenReopenedAndStopsWithTheHoursBetween()
        Dim t = MakeTeam()
        Dim user = NewUser()
        Dim timer = t.Tag & " timer"
        user.Get("/TimeExpense/TEDetail.aspx")
        Dim f = SlipFields(t, "", "100", timer)
        ' The timer image button starts the timer with no hours entered.
        user.Post(f, imageButton:="cmd_Timer")
        ' The start time the page filled in is posted with the save, so the slip keeps it.
        f("txtStartTime") = Shown(user.Html, "txtStartTime")
        user.Post(f, "saveBtn")
        ' A running timer leaves the end time null.
        Assert.True(Slip(timer, "end_time") Is DBNull.Value)

        ' an hour and a half later (its start moved back by that much): the slip reopened runs, and is stopped
        Exec("UPDATE time_expense SET start_time = @p0 WHERE description = @p1", CDate(Slip(timer, "start_time")).AddMinutes(-90), timer)
        ' Reopened after the start time was moved 90 minutes back, the slip shows its timer
        ' running.
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & Slip(timer, "time_expense_id").ToString())
        Assert.Contains("AO_Images/on.png", user.Html)
        f("txtStartTime") = Shown(user.Html, "txtStartTime")
        ' The timer button pressed again stops the timer and fills in the end time and the hours.
        user.Post(f, imageButton:="cmd_Timer")
        ' The end time and hours the page worked out are posted with the save.
        f("txtEndTime") = Shown(user.Html, "txtEndTime") : f("txtHours") = Shown(user.Html, "txtHours")
        user.Post(f, "saveBtn")

        ' 90 minutes give 1.5 h, and the stored times lie 1.5 h apart to two decimals.
        Assert.Equal(1.5, CDbl(Slip(timer, "hours")))
        Assert.Equal(1.5, (CDate(Slip(timer, "end_time")) - CDate(Slip(timer, "start_time"))).TotalHours, 2)
    End Sub

    ''' <summary>A user made on the users page whose Time &amp; Expense rights (Preferences &gt; Users &gt;
    ''' Security) show him his own slips only (no view_all); logged in. Returns the user and his id.</summary>
    Private Shared Function OwnSlipsUser(ByRef id As Guid) As WebUser
        ' A logon no other run uses, prefixed "own".
        Dim logon = "own" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim admin = NewUser()
        admin.Get("/Preference/Preference.aspx")
        admin.Get("/Preference/UsersDetails.aspx")
        ' The hidden field as the users page's script fills it, with the new logon and the
        ' password "pw" that LogIn uses below.
        admin.Post(New Dictionary(Of String, String) From {{"hdnUserDetails", "User " & logon & "^US^" & logon & "^pw"}}, "btnDone")
        ' The new user is made licensed.
        Exec("UPDATE user_table SET is_licensed = 1 WHERE user_logon = @p0", logon)
        ' The new user's id goes back through the ByRef parameter.
        id = CType(Exec("SELECT user_id FROM user_table WHERE user_logon = @p0", logon), Guid)
        ' Turns off the view_all privilege of the Time & Expense category for this user alone.
        Exec("UPDATE user_security_privilege SET is_allowed = 0 WHERE user_id = @p0 AND security_privilege_id IN " &
             "(SELECT p.security_privilege_id FROM security_privilege p JOIN security_privilege_category c ON c.security_privilege_category_id = p.security_privilege_category_id WHERE c.name = 'Time & Expense' AND p.code = 'view_all')", id)
        Dim user As New WebUser()
        ' This sign-in keeps its own session, stored under its own logon.
        user.LogIn(logon, "pw")
        Return user
    End Function

    <Fact>
    Public Sub FindAllOnTheListTotalsOnlyTheSlipsOfAUserWhoSeesHisOwn()
        Dim t = MakeTeam()
        ' Admin enters a 2 h slip that the new user must not see.
        EnterSlip(NewUser(), SlipFields(t, "2", "100", t.Tag & " time"))
        Dim id As Guid
        Dim user = OwnSlipsUser(id)
        ' A slip of the new user's own: 1 h at 50.
        Exec("INSERT INTO time_expense (time_expense_id, user_id, project_id, slip_type_id, slip_date, hours, bill_rate, total, rate_type_id, charge_status_id, description, ol_client_id) VALUES (@p0, @p1, @p2, 1, '12/14/2026', 1, 50, 50, 1, 1, @p3, 1)", Guid.NewGuid(), id, t.Project, t.Tag & " own")

        user.Get("/TimeExpense/TEList.aspx?Page=Time")
        ' btnfindall lists every slip the user may see.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnfindall"}})

        ' The totals count only the user's own slip: 1.00 h and $50.00.
        Assert.Equal("1.00", Shown(user.Html, "txthours"))
        Assert.Equal("$50.00", Shown(user.Html, "txttime"))
    End Sub

    ''' <summary>Logs in, enters the team's slips and puts the time slip (2 h x 100) as a draft on an invoice of 200.</summary>
    Private Shared Function DraftOnInvoice(t As Team, invoice As Guid) As WebUser
        ' An invoice whose amount, remaining and balance all equal the time slip's 200.
        Exec("INSERT INTO invoice (invoice_id, project_id, invoice_number, invoice_date, invoice_amount, invoice_remaining, account_balance, ol_client_id) VALUES (@p0, @p1, @p2, '12/01/2026', 200, 200, 200, 1)", invoice, t.Project, "INV-" & t.Tag)
        Dim user = EnterTimeAndExpense(t)
        ' The time slip becomes a draft on the invoice for its full 200.
        Exec("UPDATE time_expense SET invoice_id = @p0, invoiced_amount = 200, completion_image = '../AO_Images/slip_draft.png' WHERE description = @p1", invoice, t.Tag & " time")
        Return user
    End Function

    ''' <summary>What the split dialog posts: the original keeps the hold part (none), 1 h approved and 1 h draft.</summary>
    Private Shared Function SplitHoldKept(t As Team) As Dictionary(Of String, String)
        ' Posted as the grid's postback, with no button; the argument begins with the time slip's
        ' id.
        Return New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnUpdateSlips"}, {"__EVENTARGUMENT", Slip(t.Tag & " time", "time_expense_id").ToString() & ",-1,1,1,0"}}
    End Function

    <Fact>
    Public Sub SplittingADraftSlipOnTheListPutsTheApprovedPartOnItsInvoice()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        FindSlips(user, t.Tag)

        ' the original keeps the hold part, which is empty, so its row goes and the approved copy reads in its place
        user.Post(SplitHoldKept(t))

        ' Only the approved hour stays on the invoice: 1 × 100 = 100 in place of 200.
        Assert.Equal(100.0, CDbl(Exec("SELECT invoice_amount FROM invoice WHERE invoice_id = @p0", invoice)))
        ' The original row and its copy both carry the description.
        Assert.Equal(2, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE description = @p0", t.Tag & " time")))
        ' The remaining amount and the balance follow the new invoice amount.
        Assert.Equal(100.0, CDbl(Exec("SELECT invoice_remaining FROM invoice WHERE invoice_id = @p0", invoice)))
        Assert.Equal(100.0, CDbl(Exec("SELECT account_balance FROM invoice WHERE invoice_id = @p0", invoice)))
    End Sub

    <Fact>
    Public Sub ASplitOfASlipDeletedMeanwhileOnTheListSaysItCouldNotBeSplit()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        FindSlips(user, t.Tag)
        ' The arguments are built before the delete, since SplitHoldKept reads the slip's id and
        ' finds nothing afterwards.
        Dim args = SplitHoldKept(t)
        ' another window deletes the slip before the split is posted
        Exec("DELETE FROM time_expense WHERE description = @p0", t.Tag & " time")

        user.Post(args)

        ' The page reports that the slip could not be split.
        Assert.Contains("could not be split", user.Html)
    End Sub

    <Fact>
    Public Sub SplittingADraftSlipOnTheFilterPagePutsTheApprovedPartOnItsInvoice()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        FilterOnProject(user, t)

        ' the original keeps the hold part, which is empty, so its row goes and the approved copy reads in its place
        user.Post(SplitHoldKept(t))

        ' The filter page's split puts the same 100 on the invoice, in its amount, remaining and
        ' balance.
        Assert.Equal(100.0, CDbl(Exec("SELECT invoice_amount FROM invoice WHERE invoice_id = @p0", invoice)))
        Assert.Equal(100.0, CDbl(Exec("SELECT invoice_remaining FROM invoice WHERE invoice_id = @p0", invoice)))
        Assert.Equal(100.0, CDbl(Exec("SELECT account_balance FROM invoice WHERE invoice_id = @p0", invoice)))
    End Sub

    <Fact>
    Public Sub AFeeBudgetAdjustmentIsTaxedOnceWhenASlipOfItsInvoiceIsSplit()
        Dim t = MakeTeam(), invoice = Guid.NewGuid()
        Dim user = DraftOnInvoice(t, invoice)
        ' a fixed adjustment of 10 on the whole invoice; the time and the expense slip (50) are drafts on it, taxed at 5 %
        Exec("INSERT INTO invoice_options (invoice_options_id, invoice_id, adjustment_type, adjustment_amount, adjustment_by, adjustment_apply_to) VALUES (@p0, @p1, 2, 10, 1, 2)", Guid.NewGuid(), invoice)
        ' The expense slip is also made a draft on the invoice, for its own total.
        Exec("UPDATE time_expense SET invoice_id = @p0, invoiced_amount = total, completion_image = '../AO_Images/slip_draft.png' WHERE description = @p1", invoice, t.Tag & " expense")
        ' Every slip of the project is taxed at 5 % on the first rate.
        Exec("UPDATE time_expense SET flag_tax1 = 1, tax1 = 0.05 WHERE project_id = @p0", t.Project)
        FilterOnProject(user, t)

        ' the original keeps 1 h approved, 1 h goes to draft
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnUpdateSlips"}, {"__EVENTARGUMENT", Slip(t.Tag & " time", "time_expense_id").ToString() & ",1,1,1,0"}})

        ' Compared to three decimal places.
        Assert.Equal(8.0, CDbl(Exec("SELECT tax_amount1 FROM invoice WHERE invoice_id = @p0", invoice)), 3)
    End Sub

    <Fact>
    Public Sub ATimeCardRowStoresItsTotalWithCentsForTheReports()
        Dim t = MakeTeam()
        ' A member rate with cents.
        Exec("UPDATE project_member SET bill_rate = 100.5 WHERE project_id = @p0 AND user_id = @p1", t.Project, t.Member)
        Dim user = NewUser()
        user.Get("/TimeExpense/Time.aspx")
        user.Post(New Dictionary(Of String, String) From {{"ddEmployee", t.Member.ToString()}, {"__EVENTTARGET", "ddEmployee"}})
        user.Post(New Dictionary(Of String, String) From {
            {"txtProjectHeader", t.Tag & " project"}, {"gridTE_HiddenProjectHeader", t.Project.ToString()},
            {"txtPhaseHeader", "Design"}, {"gridTE_HiddenPhaseHeader", t.Phase.ToString()},
            {"txtJobCodeHeader", "Drafting"}, {"gridTE_HiddenJobCodeHeader", t.JobCode.ToString()},
            {"txtDescriptionHeader", t.Tag & " card"}, {"txtHoursHeader", "1.5"}, {"chkChargeHeader", "on"}}, imageButton:="btnNew")

        ' 1.5 h × 100.5 = 150.75, stored with its cents in the total and in both clc columns.
        Assert.Equal(150.75, CDbl(Slip(t.Tag & " card", "total")))
        Assert.Equal(150.75, CDbl(Slip(t.Tag & " card", "clc_total")))
        Assert.Equal(150.75, CDbl(Slip(t.Tag & " card", "clc_time_total")))
    End Sub

    <Fact>
    Public Sub ANewJobCodeForTheTickedSlipsCompletesTheOneItWasMissingAfterACompleteOne()
        Dim t = MakeTeam()
        Dim code = NewCode(t, "Detailing", 120)
        Dim user = NewUser()
        EnterSlip(user, SlipFields(t, "2", "100", t.Tag & " complete"))
        Dim noCode = SlipFields(t, "3", "100", t.Tag & " no code")
        ' Without the code the slip is saved incomplete; the image is compared in lower case.
        noCode.Remove("HiddenJobCodeName") : noCode.Remove("txtJobCodeName")
        EnterSlip(user, noCode)
        Assert.Contains("slip_incomplete", Slip(t.Tag & " no code", "completion_image").ToString().ToLower())

        FindSlips(user, t.Tag)
        Dim found = Rows(user.Html, "gridTE", "hiddenTEid")
        ' Both slips are ticked in one post, the complete one first.
        Dim both As New Dictionary(Of String, String) From {
            {found(Slip(t.Tag & " complete", "time_expense_id").ToString()) & "$chkSelect", "on"},
            {found(Slip(t.Tag & " no code", "time_expense_id").ToString()) & "$chkSelect", "on"}}
        ' lnkJobCode opens the job code dialog for the ticked slips.
        both("__EVENTTARGET") = "lnkJobCode"
        user.Post(both)
        ' The target is dropped so the next post is the dialog's Update button, with the new code
        ' and its name.
        both.Remove("__EVENTTARGET") : both("txtjobCode") = "Detailing" : both("newJobCode") = code.ToString()
        user.Post(both, "btnUpdatePhJb")

        ' The slip that had no code gets the new one and becomes complete, although the complete
        ' slip was handled before it.
        Assert.Equal(code, CType(Slip(t.Tag & " no code", "job_code_id"), Guid))
        Assert.Contains("slip_complete", Slip(t.Tag & " no code", "completion_image").ToString().ToLower())
    End Sub

End Class

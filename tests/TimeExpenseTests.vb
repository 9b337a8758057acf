''' <summary>
''' 001's time and expense pages through HTTP: a slip entered, edited and approved on
''' TimeExpense/TEDetail.aspx, the slip list and its bulk approval (TEList.aspx), duplicate and
''' delete from the frame page (TimeAndExpense.aspx), and the rules these rest on. Each test puts
''' its own project with a team member (user, HR row, phase, job code, expense code, billing tax)
''' into AO2016.
''' </summary>
Public Class TimeExpenseTests

    Private Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    ''' <summary>The test data of one test: a project and the ids around it.</summary>
    Private Class Team
        Public Project As Guid = Guid.NewGuid(), Member As Guid = Guid.NewGuid(), Phase As Guid = Guid.NewGuid()
        Public JobCode As Guid = Guid.NewGuid(), Account As Guid = Guid.NewGuid()
        Public Tag As String = "te" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Class

    Private Shared Function Exec(sql As String, ParamArray values As Object()) As Object
        Using cn As New SqlConnection(Stack.ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A project (slips need approval when approval is True) with the member on its team,
    ''' a phase, a job code, an expense code and two tax rates of 5 % and 10 %; Admin approves slips.</summary>
    Private Shared Function MakeTeam(Optional adminApproves As Boolean = True) As Team
        Dim t As New Team
        Dim hr = Guid.NewGuid()
        Exec("INSERT INTO user_table (user_id, user_logon, clc_user_name, initials, status, is_licensed, is_deleted, ol_client_id, user_hr_id) VALUES (@p0, @p1, @p2, 'TE', 'Active', 1, 0, 1, @p3)", t.Member, t.Tag, t.Tag & " member", hr)
        Exec("INSERT INTO user_hr (user_hr_id, user_id, cost_rate, bill_rate, ol_client_id) VALUES (@p0, @p1, 40, 100, 1)", hr, t.Member)
        Exec("INSERT INTO project (project_id, project_name, project_number, status, ol_client_id, flag_slip_approval) VALUES (@p0, @p1, @p2, 'Active', 1, 1)", t.Project, t.Tag & " project", t.Tag)
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, bill_rate, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, 100, 1, 1)", Guid.NewGuid(), t.Project, t.Member)
        If adminApproves Then
            Exec("INSERT INTO project_member (project_member_id, project_id, user_id, bill_rate, flag_active, flag_approve_slips, ol_client_id) VALUES (@p0, @p1, @p2, 0, 1, 1, 1)", Guid.NewGuid(), t.Project, New Guid(AdminId))
        End If
        Exec("INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, ol_client_id) VALUES (@p0, @p1, 'Design', 1, 1)", t.Phase, t.Project)
        Exec("INSERT INTO project_job_code (project_job_code_id, project_id, parent_id, job_code_name, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, 'Drafting', 1, 1)", t.JobCode, t.Project, t.Phase)
        Exec("INSERT INTO account_code (account_code_id, account_type, code, name, cost_rate, ol_client_id) VALUES (@p0, 'Expense', @p1, @p2, 0, 1)", t.Account, t.Tag, t.Tag & " travel")
        Exec("INSERT INTO project_bill (project_bill_id, project_id, tax_method, tax_rate1, tax_rate2, ol_client_id) VALUES (@p0, @p1, 'two_rates', 0.05, 0.1, 1)", Guid.NewGuid(), t.Project)
        Return t
    End Function

    ''' <summary>The slip form as a user fills it: the member, project, phase and code (the hidden
    ''' ids the page's pickers set), date, hours, rate and description.</summary>
    Private Shared Function SlipFields(t As Team, hours As String, rate As String, description As String, Optional expense As Boolean = False) As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String) From {
            {"HiddenEmpName", t.Member.ToString()}, {"txtEmpName", t.Tag & " member"},
            {"HiddenProjectName", t.Project.ToString()}, {"txtProjectName", t.Tag & " project"},
            {"HiddenPhaseName", t.Phase.ToString()}, {"txtPhaseName", "Design"},
            {"HiddenJobCodeName", t.JobCode.ToString()}, {"txtJobCodeName", "Drafting"},
            {"txtDate", "12/14/2026"}, {"txtHours", hours}, {"txtRate", rate}, {"txtDescription", description},
            {"slipType", If(expense, "optExpense", "optTime")}, {"ddRateType", If(expense, "2", "1")}, {"ddChargeStatus", "1"}}
        If expense Then
            f("ddExpenseType") = t.Account.ToString()
            f("hdntax_method") = "two_rates" : f("hdntax_rate1") = "5" : f("hdntax_rate2") = "10"
            f("hdnchkPST") = "CHECKED" : f("hdnchkGST") = "CHECKED"
        End If
        Return f
    End Function

    Private Shared Function Slip(description As String, column As String) As Object
        Return Exec("SELECT " & column & " FROM time_expense WHERE description = @p0", description)
    End Function

    Private Shared Function NewUser() As WebUser
        Dim user As New WebUser()
        user.LogIn()
        Return user
    End Function

    <Fact>
    Public Sub TimeAndExpenseSlipsAreEnteredEditedAndApproved()
        Dim t = MakeTeam()
        Dim user = NewUser()

        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(SlipFields(t, "2", "100", t.Tag & " time"), "saveBtn")
        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(SlipFields(t, "1", "50", t.Tag & " expense", expense:=True), "saveBtn")

        Assert.Equal(200.0, CDbl(Slip(t.Tag & " time", "total")))
        Assert.Equal(1, CInt(Slip(t.Tag & " time", "slip_type_id")))
        Assert.Equal(40.0, CDbl(Slip(t.Tag & " time", "cost_rate")))
        Assert.Equal(2, CInt(Slip(t.Tag & " expense", "slip_type_id")))
        Assert.Equal(57.5, CDbl(Slip(t.Tag & " expense", "total_with_tax")))
        Assert.Equal(t.Account, CType(Slip(t.Tag & " expense", "account_code_id"), Guid))

        ' edit: open the time slip, change its hours, save; then tick "approved"
        user.Get("/TimeExpense/TEDetail.aspx?SlipID=" & Slip(t.Tag & " time", "time_expense_id").ToString())
        Assert.Contains("value=""2.00"" name=""txtHours""", user.Html)
        user.Post(SlipFields(t, "3", "100", t.Tag & " time"), "saveBtn")
        Assert.Equal(300.0, CDbl(Slip(t.Tag & " time", "total")))
        Dim approve = SlipFields(t, "3", "100", t.Tag & " time")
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
        user.Post(SlipFields(t, "", "100", t.Tag & " no hours"), "saveBtn")

        Assert.Contains("slip_incomplete", Slip(t.Tag & " no hours", "completion_image").ToString())
        Assert.Contains(">Incomplete<", user.Html)
    End Sub

    <Fact>
    Public Sub TheListShowsTheSlipsAndApprovesTheTickedOne()
        Dim t = MakeTeam()
        Dim user = NewUser()
        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(SlipFields(t, "1", "50", t.Tag & " expense", expense:=True), "saveBtn")
        Dim id = Slip(t.Tag & " expense", "time_expense_id").ToString()

        user.Get("/TimeExpense/TEList.aspx?Page=Time")
        Assert.Contains(t.Tag & " expense", user.Html)
        Dim row = Text.RegularExpressions.Regex.Match(user.Html, "name=""(gridTE\$ctl\d+)\$hiddenTEid""[^>]*value=""" & id & """").Groups(1).Value
        user.Post(New Dictionary(Of String, String) From {{row & "$chkSelect", "on"}, {"__EVENTTARGET", "lnkApprove"}})

        Assert.Equal(1, CInt(Slip(t.Tag & " expense", "flag_approved")))
    End Sub

    <Fact>
    Public Sub OnlyATeamMemberWhoApprovesSlipsCanApproveFromTheList()
        Dim t = MakeTeam(adminApproves:=False)
        Dim user = NewUser()
        user.Get("/TimeExpense/TEDetail.aspx")
        user.Post(SlipFields(t, "2", "100", t.Tag & " time"), "saveBtn")
        Dim id = Slip(t.Tag & " time", "time_expense_id").ToString()

        user.Get("/TimeExpense/TEList.aspx?Page=Time")
        Dim row = Text.RegularExpressions.Regex.Match(user.Html, "name=""(gridTE\$ctl\d+)\$hiddenTEid""[^>]*value=""" & id & """").Groups(1).Value
        user.Post(New Dictionary(Of String, String) From {{row & "$chkSelect", "on"}, {"__EVENTTARGET", "lnkApprove"}})

        Assert.True(IsDBNull(Slip(t.Tag & " time", "flag_approved")) OrElse CInt(Slip(t.Tag & " time", "flag_approved")) = 0)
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
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "Linkduplicate"}})
        Dim copy = Text.RegularExpressions.Regex.Match(user.Html, "id=""TEID"" name=""TEID"" value=""([^""]+)""").Groups(1).Value

        Assert.Equal(2, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE description = @p0", t.Tag & " expense")))
        Assert.Equal(57.5, CDbl(Exec("SELECT total_with_tax FROM time_expense WHERE time_expense_id = @p0", New Guid(copy))))

        ' Delete acts on the copy now held as the open slip
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkdelete"}})

        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @p0", New Guid(copy))))
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @p0", New Guid(id))))
    End Sub

End Class

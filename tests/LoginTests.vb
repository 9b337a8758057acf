''' <summary>
''' 001's start: the login page (Default.aspx) checks the user against user_table and goes on to
''' the dashboard; a wrong password stays on the login page with the login's message.
''' </summary>
Public Class LoginTests

    <Fact>
    Public Sub AdminLogsInAndReachesTheDashboard()
        Dim user As New WebUser()
        Assert.Contains("txtPassword", user.Get("/Default.aspx"))

        user.LogIn()

        Assert.Equal("/Main/Dashboard.aspx", user.Url.AbsolutePath)
    End Sub

    ''' <summary>A query that holds a path (a return address) leaves the start-up options link on the admin pages.</summary>
    <Fact>
    Public Sub StartupOptionsLeadToTheAdminPagesWhenTheLoginQueryHoldsAPath()
        Dim html = New WebUser().Get("/Default.aspx?returnurl=/Main/Dashboard.aspx")

        Assert.Contains("OpenCustomizedPage(&#39;" & Stack.WebBase & "/Admin/frmStartupOptions.aspx?ReturnURL=", html)
    End Sub

    ''' <summary>The company name run/env.sh gives the database run/start.sh makes (AO_COMPANY_NAME).</summary>
    Public Shared ReadOnly CompanyName As String = If(Environment.GetEnvironmentVariable("AO_COMPANY_NAME"), "Example Design Office")

    <Fact>
    Public Sub TheLoginPageShowsTheCompanyName()
        Assert.Contains(">" & CompanyName & "</span>", New WebUser().Get("/Default.aspx"))
    End Sub

    ''' <summary>The refusal keeps the licence notice the page opened with (the licence stand-in finds no key).</summary>
    <Fact>
    Public Sub WrongPasswordStaysOnTheLoginPageWithTheEvaluationNotice()
        Dim user As New WebUser()

        user.LogIn("Admin", "not the password")

        Assert.Equal("/Default.aspx", user.Url.AbsolutePath)
        Assert.Contains("Invalid user name or password.", user.Html)
        Assert.Contains("is running in evaluation mode: no valid license key was found.", user.Html)
    End Sub

End Class

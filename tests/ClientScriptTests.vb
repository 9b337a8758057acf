Imports System.Net

''' <summary>
''' The jobs that 001's client script (Scripts/ArchiOffice.js) carries in a browser, posted as the
''' script posts them: a note deleted through its confirm or refused by the security message, a
''' contact's project removed, the time card printed, and the startup script that opens a tab.
''' </summary>
Public Class ClientScriptTests

    Const NoteTypes As Integer = 7

    ''' <summary>A project of the tag, as a user makes one; its id.</summary>
    Private Shared Function NewProject(tag As String, Optional clientId As Object = Nothing) As Guid
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', 1)", id, tag, "Project " & tag, If(clientId, DBNull.Value))
        Return id
    End Function

    ''' <summary>The project's logs tab with a note added there: the type chosen from the lookup (its id in HiddenType).</summary>
    Private Shared Function AddNote(user As WebUser, text As String) As WebUser
        Dim type = Guid.NewGuid()
        Exec("INSERT INTO value_lists_values (vl_values_id, vl_id, description) VALUES (@p0, @p1, @p2)", type, NoteTypes, "Type " & text)
        user.Get("/Project/ProjectLogs.aspx")
        user.Post(Fields("txt_date_Entry", Date.Today.ToString("MM/dd/yyyy"), "txtType", "Type " & text, "HiddenType", type.ToString(), "txtDescription", text), button:="bt_add")
        Return user
    End Function

    ''' <summary>The html of the notes grid's row that shows the text.</summary>
    Private Shared Function NoteRow(html As String, text As String) As String
        Return Regex.Match(html, "<tr>(?:(?!</tr>).)*" & Regex.Escape(text) & ".*?</tr>", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub ANoteIsDeletedThroughItsConfirm()
        Dim text = Unique("Note")
        Dim user = AddNote(OpenProject(NewProject(Unique("N"))), text)
        Dim row = NoteRow(user.Html, text)
        Assert.Contains("return confirm(&#39;Are you sure you want to delete this note?&#39;)", row)

        ' OK in the confirm lets the row's delete button post
        user.Post(Fields(), imageButton:=Regex.Match(row, "name=""([^""]*cmd_deleteSlip)""").Groups(1).Value)

        Assert.Equal("", NoteRow(user.Html, text))
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM note WHERE note_comment = @p0", text)))
    End Sub

    <Fact>
    Public Sub AUserWithoutTheNoteDeleteRightsGetsTheSecurityMessageInPlaceOfTheDelete()
        Dim text = Unique("Note")
        Dim project = NewProject(Unique("S"))
        AddNote(OpenProject(project), text)
        ' a user whose privileges (Preferences > Users > Security) deny deleting notes, own and others'
        Dim logon = Unique("s")
        Dim admin As New WebUser()
        admin.LogIn()
        admin.Get("/Preference/Preference.aspx")
        admin.Get("/Preference/UsersDetails.aspx")
        admin.Post(Fields("hdnUserDetails", "User " & logon & "^US^" & logon & "^pw"), button:="btnDone")
        Exec("UPDATE user_table SET is_licensed = 1 WHERE user_logon = @p0", logon)
        Exec("UPDATE user_security_privilege SET is_allowed = 0 WHERE user_id = (SELECT user_id FROM user_table WHERE user_logon = @p0) AND security_privilege_id IN " &
             "(SELECT p.security_privilege_id FROM security_privilege p JOIN security_privilege_category c ON c.security_privilege_category_id = p.security_privilege_category_id WHERE c.name = 'Notes' AND p.code IN ('delete', 'delete_all'))", logon)

        Dim user As New WebUser()
        user.LogIn(logon, "pw")
        user.Get("/Project/ProjectDetailView.aspx?pid=" & project.ToString())
        Dim row = NoteRow(user.Get("/Project/ProjectLogs.aspx"), text)

        Assert.Contains("ShowSecurityMessage(&#39;Delete Notes&#39;,&#39;Notes&#39;);return false;", row)
        Assert.DoesNotContain("confirm(", row)
    End Sub

    <Fact>
    Public Sub AProjectLeavesTheContactThroughItsConfirm()
        Dim tag = Unique("CP")
        Dim contact = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@p0, @p1, @p1)", contact, "Firm " & tag)
        Dim projects = {NewProject(tag & "a", contact), NewProject(tag & "b", contact)}
        For Each project In projects
            Exec("INSERT INTO project_contact (project_contact_id, contact_id, project_id, is_active, ol_client_id) VALUES (@p0, @p1, @p2, 1, 1)", Guid.NewGuid(), contact, project)
        Next
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString())
        user.Get("/Contact/contact_projects.aspx")

        ' fp_Delete, after the confirm: the row's project as the "delete" postback's argument
        user.Post(Fields("__EVENTTARGET", "delete", "__EVENTARGUMENT", projects(0).ToString()))

        Dim grid = Regex.Match(user.Html, "id=""gridproject"".*?</table>", RegexOptions.Singleline).Value
        Assert.DoesNotContain(tag & "a", grid)
        Assert.Contains(tag & "b", grid)
        Assert.Equal(projects(1), Exec("SELECT project_id FROM project_contact WHERE contact_id = @p0", contact))
    End Sub

    <Fact>
    Public Sub TheTimeCardPrintsTheWeeksSlipsOfTheEmployee()
        Dim text = Unique("Card")
        Dim project = NewProject(Unique("T"))
        Exec("INSERT INTO time_expense (time_expense_id, user_id, project_id, slip_date, slip_type_id, hours, bill_rate, total, description, ol_client_id) " &
             "SELECT NEWID(), user_id, @p0, @p1, 1, 2.5, 80, 200, @p2, 1 FROM user_table WHERE user_logon = 'Admin'", project, Date.Today, text)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/TimeExpense/Time.aspx")
        ' displayReport: the card's form posted as RUNREPORT; the report centre's window then shows
        ' the card it exported into the report centre's ReportExport folder
        Dim week = WebUtility.HtmlDecode(Regex.Match(user.Html, "name=""txtTEWeek"" value=""([^""]*)""").Groups(1).Value)
        Dim employee = Regex.Match(user.Html, "<option selected=""selected"" value=""([^""]*)"">Admin<").Groups(1).Value
        user.Post(Fields("txtTEWeek", week, "ddEmployee", employee, "__EVENTTARGET", "RUNREPORT", "__EVENTARGUMENT", ""))

        Dim card = New DirectoryInfo(Path.Combine(Stack.Root, "002_GalnoRix", "src", "ReportExport")).GetFiles("Time_Card_*").OrderBy(Function(f) f.LastWriteTimeUtc).Last()
        Assert.Contains(text, File.ReadAllText(card.FullName))
    End Sub

    <Fact>
    Public Sub ANotesCancelReturnsToTheProjectsLogsTab()
        ' the tab's startup script (no ';' at its end) stands in its own block, as on Windows: run
        ' into the next one (Sys.Application.initialize();) it would be a syntax error and not open the tab
        Dim user = OpenProject(NewProject(Unique("L")))
        user.Get("/Project/ProjectDetailView.aspx?Page=Project&cancel=logsTab%5E%5ENotes")

        Assert.Matches("<script type=""text/javascript"">\s*//<!\[CDATA\[\s*show_Page\('ProjectLogs\.aspx','logsTab'\)\s*//\]\]>\s*</script>", user.Html)
        Assert.Contains("id=""hdnlogsTab"" name=""hdnlogsTab"" value=""Notes""", user.Html)
    End Sub

End Class

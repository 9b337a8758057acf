''' <summary>
''' Lists whose change the code handles at once, chosen as a browser chooses them: 001's billing
''' drafts filter (Billing/Billing_Drafts.aspx), a contact's events filter (Contact/Contact_Event.aspx)
''' and the event form's project, which fills the project's contacts (Cal/EventDetails.aspx).
''' </summary>
Public Class AutoPostBackTests

    Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    ''' <summary>
    ''' Picks a value in a list as a browser does: the page goes back to the server only when the
    ''' list's onchange posts it back (__doPostBack naming the list); otherwise nothing is sent.
    ''' </summary>
    Private Shared Sub Choose(user As WebUser, list As String, value As String)
        Dim tag = Net.WebUtility.HtmlDecode(Regex.Match(user.Html, "<select[^>]*name=""" & list & """[^>]*>").Value)
        Dim target = Regex.Match(tag, "__doPostBack\(\\'([^\\]*)\\'").Groups(1).Value
        If target = "" Then Return
        user.Post(Fields(list, value, "__EVENTTARGET", target, "__EVENTARGUMENT", ""))
    End Sub

    Private Shared Function NewProject(number As String, client As Guid) As Guid
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO project (project_id, project_number, project_name, contact_id, status, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 'Active', 1)", id, number, "Name " & number, client)
        Return id
    End Function

    ''' <summary>
    ''' A client and its project with a draft invoice dated 20 years back (the list shows the newest
    ''' drafts first, ten a page: other tests' drafts of today stay on its first page); returns the client's id.
    ''' </summary>
    Private Shared Function ClientWithDraft(number As String) As Guid
        Dim client = NewContact("Client " & number)
        Exec("INSERT INTO invoice (invoice_id, project_id, contact_id, invoice_date, invoice_amount, invoice_method, flag_draft, ol_client_id) VALUES (@p0, @p1, @p2, @p3, 100, 'Hourly Rate', 1, 1)",
             Guid.NewGuid(), NewProject(number, client), client, Date.Today.AddYears(-20))
        Return client
    End Function

    <Fact>
    Public Sub ChoosingAClientListsOnlyThatClientsDrafts()
        Dim mine = Unique("AP"), other = Unique("AP")
        Dim client = ClientWithDraft(mine), otherClient = ClientWithDraft(other)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Billing/Billing.aspx?Page=Billing&SelTab=Drafts")
        user.Get("/Billing/Billing_Drafts.aspx")

        ' the drafts' client cells (the names are also items of the client list)
        Choose(user, "ddlclients", otherClient.ToString())
        Assert.Contains(">Client " & other & "</td>", user.Html)
        Assert.DoesNotContain(">Client " & mine & "</td>", user.Html)

        Choose(user, "ddlclients", client.ToString())
        Assert.Contains(">Client " & mine & "</td>", user.Html)
        Assert.DoesNotContain(">Client " & other & "</td>", user.Html)
    End Sub

    <Fact>
    Public Sub ChoosingATypeListsOnlyTheContactsEventsOfThatType()
        Dim name = Unique("AP")
        Dim contact = NewContact(name)
        For Each e In {New String() {"Call " & name, "00000002-0000-0000-0000-000000000000"}, New String() {"Meet " & name, "00000003-0000-0000-0000-000000000000"}}
            Dim id = CInt(Exec("INSERT INTO event (name, event_type_id, start_datetime, event_date, ol_client_id, created_by_id) VALUES (@p0, @p1, @p2, @p2, 1, @p3); SELECT @@IDENTITY",
                               e(0), New Guid(e(1)), Date.Today, New Guid(AdminId)))
            Exec("INSERT INTO event_attendee (event_attendee_id, event_id, contact_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, contact)
        Next
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contact.ToString())
        user.Get("/Contact/Contact_Event.aspx")

        Choose(user, "dd_typefilter", "00000002-0000-0000-0000-000000000000")

        Assert.Contains("Call " & name, user.Html)
        Assert.DoesNotContain("Meet " & name, user.Html)
    End Sub

    <Fact>
    Public Sub ChoosingTheEventsProjectByNameShowsItsContacts()
        Dim number = Unique("AP")
        Dim engineer = NewContact("Engineer " & number)
        Dim project = NewProject(number, engineer)
        Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, contact_role, is_active, is_default, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 'Engineer', 1, 1, 1, 1)",
             Guid.NewGuid(), project, engineer)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventID=")
        user.Get("/Cal/EventDetails.aspx?pEventID=")

        Choose(user, "ddProjectName", project.ToString())

        Assert.Contains("Engineer " & number, user.Html)
        Assert.Matches("<option selected=""selected"" value=""" & project.ToString() & """>" & number & "<", user.Html)
    End Sub

End Class

Imports System.Net.Http

''' <summary>
''' Contacts and the calendar through HTTP: the contact record (Contact/ContactEdit.aspx) and its
''' tabs, the contact handler (Contact/ContactAjax.ashx), the contact list (Contact/ContactList.aspx),
''' and the calendar (Cal/CalendarDetailView.aspx with Cal/EventDetails.aspx and its repeat window Cal/RepeatEvent.aspx, Cal/CalendarFilter.aspx,
''' Cal/CalendarEventSearch.aspx).
''' </summary>
Public Class ContactCalendarTests

    ''' <summary>
    ''' User id the tests write as project leader, as the user_contact owner and as series creator,
    ''' and the one they expect on attendee rows of events saved through a logged-in WebUser, so it
    ''' has to match the account that session acts for.
    ''' </summary>
    Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"
    ''' <summary>
    ''' Event type id posted as DDType; events saved with it are looked up by event_type
    ''' 'Appointment', and NewSeries stores it beside that same text.
    ''' </summary>
    Const AppointmentType As String = "00000003-0000-0000-0000-000000000000"
    ''' <summary>
    ''' Event type id for to-dos; a new event saved with it is expected back with event_type 'To Do'
    ''' and status 'Pending'.
    ''' </summary>
    Const ToDoType As String = "00000002-0000-0000-0000-000000000000"

    ' ---- test data, put in through the SQL Server stand-in ----

    Private Shared Function Count(sql As String, ParamArray values() As Object) As Integer
        ' Exec's scalar result goes through CInt, so the query must return one numeric value such
        ' as COUNT(*); the values array is handed on whole as Exec's parameter list, filling @p0,
        ' @p1 and so on in order.
        Return CInt(Exec(sql, values))
    End Function

    ''' <summary>An active project with the contact as its client and Admin as a member; returns its id.</summary>
    Private Shared Function NewProject(number As String, client As Guid) As Guid
        Dim id = Guid.NewGuid()
        ' The project row points at the client through contact_id, and the project_contact row
        ' repeats that link as the default, active 'Client' contact; tests look for this project
        ' on the contact's projects tab and for its contact in the event form's grid.
        Exec("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id, contact_id) VALUES (@p0, @p1, @p2, 'Active', 1, @p3)",
             id, number, "Name " & number, client)
        Exec("INSERT INTO project_contact (project_contact_id, project_id, contact_id, contact_role, is_active, is_default, ol_client_id, sort_order) VALUES (@p0, @p1, @p2, 'Client', 1, 1, 1, 1)",
             Guid.NewGuid(), id, client)
        Exec("INSERT INTO project_member (project_member_id, project_id, user_id, member_role, flag_active, ol_client_id) VALUES (@p0, @p1, @p2, 'Leader', 1, 1)",
             Guid.NewGuid(), id, New Guid(AdminId))
        ' Only the id comes back; the number passed in is what the contact's projects tab is
        ' searched for.
        Return id
    End Function

    ''' <summary>A daily series of appointments for Admin (what a synced recurring meeting leaves); returns the event ids.</summary>
    Private Shared Function NewSeries(name As String, days As Integer) As List(Of Integer)
        Dim series = Guid.NewGuid()
        ' One recurrence row holds the whole series with pattern 'Daily' and frequency '1', and
        ' number_of_occurrences is stored as text, so NewSeries(name, 3) stores '3'.
        Exec("INSERT INTO event_recurrence (event_recurrence_id, pattern, frequency, range_type, number_of_occurrences) VALUES (@p0, 'Daily', '1', '2', @p1)", series, days.ToString())
        Dim ids As New List(Of Integer)
        ' Occurrence d starts at 9:00 on the fixed first day plus d days and lasts one hour; days
        ' = 3 gives three events on consecutive days, while days = 0 adds no event but still
        ' leaves the recurrence row.
        For d = 0 To days - 1
            Dim start = New Date(2026, 3, 2, 9, 0, 0).AddDays(d)
            ' @p2, the start time, also fills event_date, create_date and modify_date; SELECT
            ' @@IDENTITY in the same batch returns the new row's integer id, and the ids are kept
            ' in creation order.
            ids.Add(CInt(Exec("INSERT INTO event (name, event_type, event_type_id, event_date, start_datetime, end_datetime, event_recurrence_id, flag_repeating_event, ol_client_id, created_by_id, create_date, modify_date) " &
                              "VALUES (@p0, 'Appointment', @p1, @p2, @p2, @p3, @p4, 1, 1, @p5, @p2, @p2); SELECT @@IDENTITY",
                              name, New Guid(AppointmentType), start, start.AddHours(1), series, New Guid(AdminId))))
        Next
        Return ids
    End Function

    ' ---- the browser's side ----

    ''' <summary>Logs in and opens an event (or a new one) the way the calendar's frame does.</summary>
    Private Shared Function OpenEvent(Optional eventId As String = "", Optional query As String = "") As WebUser
        ' The calendar frame is loaded before the event form, as a browser does. An empty eventId
        ' opens a blank form, and query is appended as is, so it has to start with '&'.
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventID=" & eventId)
        user.Get("/Cal/EventDetails.aspx?pEventID=" & eventId & query)
        Return user
    End Function

    ''' <summary>The call the contact record's active box makes to the contact handler; returns its answer.</summary>
    Private Shared Function SetActive(user As WebUser, id As Guid, active As Boolean) As String
        ' The flag is sent in lower case: True.ToString() gives 'True', which becomes 'true'.
        Dim form As New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"hiddenContactId", id.ToString()}, {"clc_flag_active", active.ToString().ToLowerInvariant()}, {"selectedtab", ""}})
        ' Posted straight through the session's HttpClient and read synchronously with .Result;
        ' the raw body is returned untouched because the tests compare it to exactly 'true' or
        ' 'false'.
        Return user.Client.PostAsync(Stack.WebBase & "/Contact/ContactAjax.ashx?operation=SAVECONTACTACTIVEINACTIVE", form).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>The event form filled in for a new event and saved.</summary>
    Private Shared Sub SaveNewEvent(user As WebUser, title As String, type As String, project As Guid, day As String)
        ' Both project fields carry the same id. The 10:00 AM to 11:00 AM times agree with txtHrs
        ' '1', and callers later find the saved event by its 10:00 start on day, which they pass
        ' in month/day/year order.
        user.Post(New Dictionary(Of String, String) From {
            {"txtEventID", title}, {"DDType", type}, {"DDProjectID", project.ToString()}, {"ddProjectName", project.ToString()},
            {"txtDate", day}, {"txtStartTime", "10:00 AM"}, {"txtEndTime", "11:00 AM"}, {"txtHrs", "1"}, {"txtDescription", "about " & title},
            {"__EVENTTARGET", "lnkSave"}, {"__EVENTARGUMENT", ""}})
    End Sub

    Private Shared Function Tag(prefix As String) As String
        ' Format 'N' gives 32 hex digits without hyphens; keeping 8 of them makes names such as
        ' 'Tabs 3f2a9c10', so each test finds only its own rows.
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' ---- contacts ----

    <Fact>
    Public Sub TheContactsRecordOpensItsTabsOnTheContact()
        ' The project number is a fresh tag, so finding it on the projects tab shows that the tab
        ' lists this contact's projects.
        Dim name = Tag("Tabs")
        Dim id = NewContact(name)
        Dim number = Tag("CP")
        NewProject(number, id)
        Dim user = OpenContact(id)
        ' The record page first loads the Log tab in its iframe; this is checked before the tabs
        ' are fetched directly.
        Assert.Matches("<iframe[^>]*src=""Contact_Log.aspx""", user.Html)

        ' The tab URLs carry no contact id, so each tab depends on the contact opened through
        ' OpenContact in this same session. Every tab must render a form and must not show the
        ' error text.
        For Each tabPage In {"Contact_Log", "contact_documents", "contact_projects", "Contact_Event", "Contact_Miscellaneous", "Contact_Transaction", "Contact_Invoice"}
            user.Get("/Contact/" & tabPage & ".aspx")
            Assert.DoesNotContain("Application Exception", user.Html)
            Assert.Contains("<form", user.Html)
            ' Only the projects tab is checked for content, namely the number of the project
            ' created above.
            If tabPage = "contact_projects" Then Assert.Contains(number, user.Html)
        Next
    End Sub

    <Fact>
    Public Sub NoteAddedFromTheLogTabIsTheContacts()
        Dim text = Tag("note")
        Dim id = NewContact("Log " & text)
        Dim user = OpenContact(id)
        ' The Log tab is loaded first so that the post goes back to the tab's own form.
        user.Get("/Contact/Contact_Log.aspx")

        ' The note is added with the bt_add button. It must come back on the page and be linked to
        ' the contact through note_contact.
        user.Post(New Dictionary(Of String, String) From {{"txt_description_notes", text}}, "bt_add")

        Assert.Contains(text, user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM note N INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE NC.contact_id = @p0 AND N.note_comment = @p1", id, text))
    End Sub

    <Fact>
    Public Sub EventAddedFromTheEventsTabHasTheContactAsAttendee()
        Dim text = Tag("event")
        Dim id = NewContact("Event " & text)
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Event.aspx")

        ' Only the title, type and hours are filled in; the tab is expected to add the contact as
        ' attendee by itself.
        user.Post(New Dictionary(Of String, String) From {{"txt_title", text}, {"txt_Type", "Appointment"}, {"txt_hrs", "2"}}, "bt_add")

        Assert.Contains(text, user.Html)
        ' The contact id goes in as a string, as in every event_attendee contact lookup in this
        ' file.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event E INNER JOIN event_attendee EA ON E.event_id = EA.event_id WHERE EA.contact_id = @p0 AND E.name = @p1 AND E.event_type = 'Appointment'", id.ToString(), text))
    End Sub

    <Fact>
    Public Sub EventWithoutTypeIsNotAddedAndTheFormAsksForIt()
        Dim text = Tag("untyped")
        Dim id = NewContact("Event " & text)
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Event.aspx")

        ' An empty type must stop the add: the form comes back with its txt_Type field, and no
        ' event with this title exists.
        user.Post(New Dictionary(Of String, String) From {{"txt_title", text}, {"txt_Type", ""}}, "bt_add")

        Assert.Contains("name=""txt_Type""", user.Html)
        Assert.Equal(0, Count("SELECT COUNT(*) FROM event WHERE name = @p0", text))
    End Sub

    <Fact>
    Public Sub MiscellaneousDetailsAreSavedWithTheContactsPicture()
        Dim text = Tag("met at")
        Dim id = NewContact("Misc " & text)
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Miscellaneous.aspx")

        ' the picture box's upload posts the page back with the action name as its event source
        user.PostFile(New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "UploadDoc"}, {"__EVENTARGUMENT", ""},
            {"txt_Comments", text}, {"txt_Keywords", "fair"}, {"txt_Referred", "Bob"}, {"txt_Acct", "A-13"}},
            "fileUploaddocument", "logo.png", New Byte() {&H89, &H50, &H4E, &H47, 13, 10, 26, 10})

        ' The saved picture is named by the contact's id plus the uploaded file's extension, both
        ' on the page and in misc_image. The text fields posted with the upload are saved in the
        ' same postback.
        Assert.Contains(id.ToString() & ".png", user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM contact WHERE contact_id = @p0 AND misc_comments = @p1 AND misc_keywords = 'fair' AND misc_referred = 'Bob' AND account_number = 'A-13' AND misc_image = @p2",
                              id, text, id.ToString() & ".png"))
    End Sub

    <Fact>
    Public Sub AFileThatIsNoPictureIsNotTaken()
        Dim id = NewContact(Tag("Misc"))
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Miscellaneous.aspx")

        ' The same upload action is sent with a .txt file and no other fields; afterwards
        ' misc_image must still be NULL.
        user.PostFile(New Dictionary(Of String, String) From {{"__EVENTTARGET", "UploadDoc"}, {"__EVENTARGUMENT", ""}},
                     "fileUploaddocument", "notes.txt", Text.Encoding.ASCII.GetBytes("no picture"))

        Assert.Equal(0, Count("SELECT COUNT(*) FROM contact WHERE contact_id = @p0 AND misc_image IS NOT NULL", id))
    End Sub

    <Fact>
    Public Sub AFolderMovedIntoTheContactsDocumentsLeavesItsPlaceButTheirFolderDoesNotMoveIntoItself()
        Dim id = NewContact(Tag("Docs"))
        ' The contact's document folder is built from the preferences path, with backslashes
        ' turned into slashes, followed by Storage/Contact Docs/ and 'C' plus the contact id.
        Dim folder = Path.Combine(CStr(Exec("SELECT doc_link_path_win FROM preferences")).Replace("\", "/"), "Storage", "Contact Docs", "C" & id.ToString())
        ' A nested Old/Plans folder holding one file gives the move something to carry.
        Directory.CreateDirectory(Path.Combine(folder, "Old", "Plans"))
        File.WriteAllText(Path.Combine(folder, "Old", "Plans", "plan.txt"), "ground floor")
        Dim user = OpenContact(id)
        ' the new-document window's Save with Move Folder ticked: the path typed (hdnAttachmentDocPath) goes to the contact's folder
        Dim move = Sub(source As String)
                       ' The new-document window is reloaded before each save, so every post goes
                       ' back to a freshly served form.
                       user.Get("/DocumentManagement/NewContactDocument.aspx?Page=Contact")
                       user.Post(New Dictionary(Of String, String) From {
                           {"__EVENTTARGET", "Save_Attach_Document"}, {"__EVENTARGUMENT", ""}, {"hdnCallFrom", "Contact Document"},
                           {"hdnDocType", "AttachTab"}, {"rb_attachfolders", "Move Folder"}, {"hdnAttachmentDocPath", source}})
                   End Sub

        ' Moving Old/Plans puts it at the folder's top level as Plans, keeping its last name and
        ' its file, and removes it from Old.
        move(Path.Combine(folder, "Old", "Plans"))
        Assert.Equal("ground floor", File.ReadAllText(Path.Combine(folder, "Plans", "plan.txt")))
        Assert.False(Directory.Exists(Path.Combine(folder, "Old", "Plans")))
        ' the contact's folder itself typed: it is not moved into itself, and what it holds stays
        move(folder)
        ' Asking to move the folder into itself must change nothing: the file moved in the first
        ' step is still in place.
        Assert.True(File.Exists(Path.Combine(folder, "Plans", "plan.txt")))
    End Sub

    <Fact>
    Public Sub ContactMarkedInactiveLeavesTheUsersListAndComesBackWhenActive()
        Dim id = NewContact(Tag("Active"))
        Dim user = OpenContact(id)
        ' A user_contact row for Admin is added after the record is opened, so it exists when the
        ' flag changes.
        Exec("INSERT INTO user_contact (user_contact_id, contact_id, user_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), id, New Guid(AdminId))

        ' Going inactive answers 'true', sets clc_flag_active to 0 and removes every user_contact
        ' row of the contact, not only Admin's.
        Assert.Equal("true", SetActive(user, id, False))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM contact WHERE contact_id = @p0 AND clc_flag_active = 0", id))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM user_contact WHERE contact_id = @p0", id))

        ' Going active again restores a row for Admin in particular.
        Assert.Equal("true", SetActive(user, id, True))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM contact WHERE contact_id = @p0 AND clc_flag_active = 1", id))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM user_contact WHERE contact_id = @p0 AND user_id = @p1", id, New Guid(AdminId)))
    End Sub

    <Fact>
    Public Sub AContactThatIsNotThereIsNotMarked()
        Dim user As New WebUser()
        user.LogIn()

        ' A random id matches no contact, so the handler answers 'false'.
        Assert.Equal("false", SetActive(user, Guid.NewGuid(), False))
    End Sub

    <Fact>
    Public Sub ContactFoundInTheListIsAssignedToANote()
        Dim name = Tag("Findme")
        Dim id = NewContact(name)
        Dim note = Guid.NewGuid()
        ' The note is written straight into the table with no contact, so the only note_contact
        ' row checked later comes from the assign step.
        Exec("INSERT INTO note (note_id, note_comment, ol_client_id, create_date) VALUES (@p0, @p1, 1, @p2)", note, "note for " & name, Date.Now)
        Dim user As New WebUser()
        user.LogIn()
        ' the note window's btnContactSearch posts fp_AssignContacts(): the note is saved, the call comes back with the note's id
        user.Get("/Project/ProjectNotesDetailview.aspx?LogPage=Contact&noteID=" & note.ToString())
        ' Posting fp_AssignContacts() as the event target saves the note; the answer must hold a
        ' script that calls fp_AssignContacts with this note's id.
        user.Post(Fields("__EVENTTARGET", "fp_AssignContacts()", "txtComments", "note for " & name))
        Assert.Matches("CDATA\[\s*fp_AssignContacts\('" & note.ToString() & "'\)", user.Html)
        ' In assign mode the list receives the note's id as LogID and the page to return to as
        ' PName.
        user.Get("/Contact/ContactList.aspx?AssignContact=y&LogID=" & note.ToString() & "&PName=ProjectNotesDetailView.aspx")

        user.Post(New Dictionary(Of String, String) From {{"txtFinder", name}}, imageButton:="cmdFind")
        Assert.Contains(id.ToString(), user.Html)
        ' Regex.Match takes the first cmdAssign image button in the grid; the search by a freshly
        ' tagged name is what ties that row to this test's contact.
        Dim assign = Regex.Match(user.Html, "name=""(gridContacts\$[^""]*\$cmdAssign)""").Groups(1).Value
        user.Post(New Dictionary(Of String, String), imageButton:=assign)

        Assert.Equal(1, Count("SELECT COUNT(*) FROM note_contact WHERE note_id = @p0 AND contact_id = @p1", note, id))
        ' After the assign, the page's script reopens the note window at 1120 by 702 with the same
        ' note id, and the reopened note then shows the contact's name.
        Assert.Contains("_openAssignedWindows(' ../Project/ProjectNotesDetailView.aspx?noteID=" & note.ToString() & "',1120,702)", user.Html)
        Assert.Contains(name, user.Get("/Project/ProjectNotesDetailView.aspx?noteID=" & note.ToString()))
    End Sub

    <Fact>
    Public Sub FindingNoContactSaysSo()
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactList.aspx?List=FindAll")

        ' A fresh tag matches no contact, so the list shows its empty-result text.
        user.Post(New Dictionary(Of String, String) From {{"txtFinder", Tag("nobody")}}, imageButton:="cmdFind")

        Assert.Contains("Your search did not return any data.", user.Html)
    End Sub

    <Fact>
    Public Sub AContactWhoseUserHasATaskIsNotDeleted()
        Dim name = Tag("Tasked")
        Dim id = NewContact(name)
        Dim userId = Guid.NewGuid(), task = Guid.NewGuid()
        ' The contact is tied to a user through user_table, and that user gets a task through
        ' project_task_user; this chain is what the delete must be refused on.
        Exec("INSERT INTO user_table (user_id, contact_id, user_logon, ol_client_id) VALUES (@p0, @p1, @p2, 1)", userId, id, name)
        Exec("INSERT INTO project_task (project_task_id, ol_client_id) VALUES (@p0, 1)", task)
        Exec("INSERT INTO project_task_user (project_task_user_id, task_id, user_id, ol_client_id) VALUES (@p0, @p1, @p2, 1)", Guid.NewGuid(), task, userId)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactList.aspx?List=FindAll")
        user.Post(Fields("txtFinder", name), imageButton:="cmdFind")

        ' The delete button's name is read from the grid row of the searched contact and posted as
        ' an image button.
        user.Post(Fields(), imageButton:=Find(user.Html, "name=""(gridContacts\$[^""]*\$cmd_deleteContact)"""))

        Assert.Contains("This Contact has contributed Tasks to the system.", user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM contact WHERE contact_id = @p0", id))
    End Sub

    <Fact>
    Public Sub APaymentOnARetainerTransferIsNoRetainer()
        Dim id = NewContact(Tag("Payer"))
        Dim project = NewProject(Tag("RT"), id), trans = Guid.NewGuid()
        ' The transaction is on the contact's project with flag_payment_from_retainer 3 and one
        ' 'Payment' item of 100. The transactions tab must show this as a $100.00 payment and a
        ' $0.00 retainer.
        Exec("INSERT INTO transaction_table (trans_id, contact_id, project_id, flag_payment_from_retainer, trans_no, transaction_date, ol_client_id) VALUES (@p0, @p1, @p2, 3, 1, @p3, 1)", trans, id, project, Date.Today)
        Exec("INSERT INTO transaction_items (transaction_item_id, trans_id, project_id, trans_type, amount, ol_client_id) VALUES (@p0, @p1, @p2, 'Payment', 100, 1)", Guid.NewGuid(), trans, project)
        Dim user = OpenContact(id)

        user.Get("/Contact/Contact_Transaction.aspx")

        Assert.Equal("$100.00", Find(user.Html, "value=""([^""]*)"" name=""txtPayment"""))
        Assert.Equal("$0.00", Find(user.Html, "value=""([^""]*)"" name=""txtRetainer"""))
    End Sub

    ' ---- the calendar ----

    <Fact>
    Public Sub AppointmentSavedHasTheUserAndTheContactAsAttendees()
        Dim title = Tag("Appt")
        Dim contact = NewContact("Guest " & title)
        Dim project = NewProject(Tag("EP"), contact)
        ' a new event for a contact, as the calendar opens it when a contact is dropped on a day
        Dim user = OpenEvent("", "&ContactAttendee=" & contact.ToString())

        SaveNewEvent(user, title, AppointmentType, project, "03/10/2026")

        ' The event is found by name, type text, project and its 10:00 start on the saved day. A
        ' wrong day, time or project makes this lookup fail before the attendees are checked.
        Dim id = CInt(Exec("SELECT event_id FROM event WHERE name = @p0 AND event_type = 'Appointment' AND project_id = @p1 AND start_datetime = @p2", title, project, New Date(2026, 3, 10, 10, 0, 0)))
        ' The logged-in user and the contact passed through ContactAttendee must both be
        ' attendees.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND user_id = @p1", id, New Guid(AdminId)))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND contact_id = @p1", id, contact.ToString()))
    End Sub

    <Fact>
    Public Sub ProjectContactTickedOnTheEventBecomesAnAttendee()
        Dim title = Tag("Meeting")
        Dim contact = NewContact("Member " & title)
        Dim project = NewProject(Tag("MP"), contact)
        ' The event is first saved without attendees. The client contact of its project is what
        ' the grid offers afterwards.
        Dim user = OpenEvent()
        SaveNewEvent(user, title, AppointmentType, project, "03/12/2026")
        Dim id = CInt(Exec("SELECT event_id FROM event WHERE name = @p0", title))

        ' The saved event is reopened because the project contacts grid is read from that event's
        ' form.
        user = OpenEvent(id.ToString())
        ' The checkbox name is read from the grid; posting it as 'on' with LnkAssignProjectContact
        ' assigns that contact.
        Dim box = Regex.Match(user.Html, "name=""(gridProjectContacts\$[^""]*\$chkProjContact)""").Groups(1).Value
        user.Post(New Dictionary(Of String, String) From {{box, "on"}, {"__EVENTTARGET", "LnkAssignProjectContact"}, {"__EVENTARGUMENT", ""}})

        Assert.Contains("Member " & title, user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event_attendee WHERE event_id = @p0 AND contact_id = @p1", id, contact.ToString()))
    End Sub

    <Fact>
    Public Sub ToDoIsPendingUntilEditedAsDone()
        Dim title = Tag("ToDo")
        Dim project = NewProject(Tag("TP"), NewContact(Tag("Client")))
        Dim user = OpenEvent()
        SaveNewEvent(user, title, ToDoType, project, "03/11/2026")
        ' The lookup checks the new to-do's defaults: type text 'To Do', status 'Pending' and
        ' flag_progress_done 0.
        Dim id = CInt(Exec("SELECT event_id FROM event WHERE name = @p0 AND event_type = 'To Do' AND clc_eventstatus = 'Pending' AND flag_progress_done = 0", title))

        user = OpenEvent(id.ToString())
        Assert.Contains("value=""" & title & """", user.Html)
        ' its status shown where the page's script writes it
        Assert.Contains("document.getElementById('lnkStatus').innerHTML='Pending'", user.Html)
        Assert.Contains("id=""lnkStatus""", user.Html)
        ' One save both renames the to-do and ticks chkstatus; both changes must land, giving the
        ' new name, status 'Done' and flag 1.
        user.Post(New Dictionary(Of String, String) From {{"txtEventID", title & " done"}, {"chkstatus", "on"}, {"__EVENTTARGET", "lnkSave"}, {"__EVENTARGUMENT", ""}})

        Assert.Equal(1, Count("SELECT COUNT(*) FROM event WHERE event_id = @p0 AND name = @p1 AND clc_eventstatus = 'Done' AND flag_progress_done = 1", id, title & " done"))
    End Sub

    <Fact>
    Public Sub EventIsStoredWithTheHoursBetweenItsTimesAndAnAllDayOneWith24()
        Dim title = Tag("Hours")
        ' the hours fp_EventHours puts in txtHrs when the times are typed, or All day is ticked
        Dim save = Sub(name As String, day As String, start As String, finish As String, hours As String)
                       Dim user = OpenEvent()
                       ' Only the wiring of the script is checked here; since no script runs, the
                       ' test posts txtHrs itself.
                       Assert.Contains("onchange=""fp_EventHours();""", user.Html)
                       Dim form As New Dictionary(Of String, String) From {
                           {"txtEventID", name}, {"DDType", AppointmentType}, {"txtDate", day}, {"txtStartTime", start}, {"txtEndTime", finish},
                           {"txtHrs", hours}, {"__EVENTTARGET", "lnkSave"}, {"__EVENTARGUMENT", ""}}
                       ' ChkAllDay is sent only along with 24 hours, the value an all-day event
                       ' carries.
                       If hours = "24" Then form.Add("ChkAllDay", "on")
                       user.Post(form)
                   End Sub
        ' 9:00 AM to 11:30 AM is 2.5 hours. It must be stored as duration 2.5 with the typed start
        ' and end, and not as all day.
        save(title, "03/16/2026", "9:00 AM", "11:30 AM", "2.5")
        ' The all-day event, 12:00 AM to 12:00 AM with 24 hours, must be stored with duration 24
        ' and flag_all_day_event 1.
        save(title & " all day", "03/17/2026", "12:00 AM", "12:00 AM", "24")

        Assert.Equal(1, Count("SELECT COUNT(*) FROM event WHERE name = @p0 AND duration = 2.5 AND flag_all_day_event = 0 AND start_datetime = @p1 AND end_datetime = @p2",
                              title, New Date(2026, 3, 16, 9, 0, 0), New Date(2026, 3, 16, 11, 30, 0)))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event WHERE name = @p0 AND duration = 24 AND flag_all_day_event = 1", title & " all day"))
    End Sub

    ''' <summary>Opens the event's repeat window as its repeat link does, with the values the link hands it.</summary>
    Private Shared Sub OpenRepeatWindow(user As WebUser)
        ' The repeat link's call is searched after HTML decoding, so encoded quotes in the markup
        ' still match. Its five quoted arguments, groups 1 to 5, are the date, start time, end
        ' time, event id and recurrence id, in that order.
        Dim args = Regex.Match(Net.WebUtility.HtmlDecode(user.Html), "OpenRepeatEventPopUpWindow\('([^']*)','([^']*)','([^']*)','([^']*)','([^']*)'").Groups
        ' The date and times are escaped for the query string because they can hold slashes,
        ' spaces and colons.
        user.Get("/Cal/RepeatEvent.aspx?pEventID=" & args(4).Value & "&pRecurrenceID=" & args(5).Value &
                 "&pDate=" & Uri.EscapeDataString(args(1).Value) & "&pStartTime=" & Uri.EscapeDataString(args(2).Value) & "&pEndTime=" & Uri.EscapeDataString(args(3).Value))
    End Sub

    <Fact>
    Public Sub EventRepeatedFromItsRepeatWindowIsListedOnEachDay()
        Dim title = Tag("Weekly")
        Dim project = NewProject(Tag("RP"), NewContact(Tag("Client")))
        Dim user = OpenEvent()
        SaveNewEvent(user, title, AppointmentType, project, "03/16/2026")
        Dim id = CInt(Exec("SELECT event_id FROM event WHERE name = @p0", title))
        user = OpenEvent(id.ToString())
        OpenRepeatWindow(user)

        ' Frequency 7 with 3 occurrences, starting from the 10:00 to 11:00 event, should give
        ' occurrences on the saved day and 7 and 14 days later. Each must be tied to a recurrence
        ' row holding '7' and '3'.
        user.Post(New Dictionary(Of String, String) From {{"txtFrequency", "7"}, {"txtOccurrences", "3"}}, "cmdSave")

        For Each d In {16, 23, 30}
            Assert.Equal(1, Count("SELECT COUNT(*) FROM event E INNER JOIN event_recurrence R ON E.event_recurrence_id = R.event_recurrence_id " &
                                  "WHERE E.name = @p0 AND E.start_datetime = @p1 AND E.end_datetime = @p2 AND R.frequency = '7' AND R.number_of_occurrences = '3'",
                                  title, New Date(2026, 3, d, 10, 0, 0), New Date(2026, 3, d, 11, 0, 0)))
        Next
        ' The filter page is searched by name, with txtevent as the postback source. Each
        ' occurrence must appear as a row whose date cell, in month/day/year form without leading
        ' zeros, is followed by a cell holding the title.
        user.Get("/Cal/CalendarFilter.aspx")
        user.Post(New Dictionary(Of String, String) From {{"txtevent", title}, {"__EVENTTARGET", "txtevent"}, {"__EVENTARGUMENT", ""}})
        For Each d In {"3/16/2026", "3/23/2026", "3/30/2026"}
            Assert.Matches(">" & d & "[^<]*</td><td>" & title & "<", user.Html)
        Next
    End Sub

    <Fact>
    Public Sub RepeatWithoutANumberOfOccurrencesMakesNoSeries()
        Dim title = Tag("Once")
        Dim project = NewProject(Tag("RP"), NewContact(Tag("Client")))
        Dim user = OpenEvent()
        SaveNewEvent(user, title, AppointmentType, project, "03/17/2026")
        user = OpenEvent(CInt(Exec("SELECT event_id FROM event WHERE name = @p0", title)).ToString())
        OpenRepeatWindow(user)

        ' An empty occurrence count must be refused with the message, and the event keeps a NULL
        ' event_recurrence_id, so no series is made.
        user.Post(New Dictionary(Of String, String) From {{"txtFrequency", "1"}, {"txtOccurrences", ""}}, "cmdSave")

        Assert.Contains("Enter the days between occurrences", user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event WHERE name = @p0 AND event_recurrence_id IS NULL", title))
    End Sub

    ''' <summary>Opens the event on the event form and saves it under a new name, as a user edits it (each save
    ''' of an existing event writes the user's sync row of it), then opens the calendar's frame on it.</summary>
    Private Shared Function EditThenOpenCalendar(eventId As Integer) As WebUser
        Dim user = OpenEvent(eventId.ToString())
        user.Post(New Dictionary(Of String, String) From {{"txtEventID", "edited " & eventId}, {"__EVENTTARGET", "lnkSave"}, {"__EVENTARGUMENT", ""}})
        ' The name check shows the save went through before the calendar is opened on the event.
        Assert.Equal("edited " & eventId, Exec("SELECT name FROM event WHERE event_id = @p0", eventId).ToString())
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventID=" & eventId)
        Return user
    End Function

    <Fact>
    Public Sub DeletingAnEditedOccurrenceLeavesTheRestOfTheSeries()
        Dim name = Tag("Series")
        ' The middle one of three occurrences is edited and then deleted on its own.
        Dim ids = NewSeries(name, 3)
        Dim user = EditThenOpenCalendar(ids(1))

        ' cmdPnlDeleteCurrentEvent is posted with no other fields.
        user.Post(New Dictionary(Of String, String), "cmdPnlDeleteCurrentEvent")

        Assert.Equal(0, Count("SELECT COUNT(*) FROM event WHERE event_id = @p0", ids(1)))
        ' The edited occurrence was renamed, so counting the original name finds only the two
        ' untouched ones. The id check above is what shows the edited one is gone.
        Assert.Equal(2, Count("SELECT COUNT(*) FROM event WHERE name = @p0", name))
        ' A sync_deleted_items row must be left behind for the deleted occurrence.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM sync_deleted_items WHERE event_id = @p0", ids(1)))
    End Sub

    <Fact>
    Public Sub DeletingTheEditedSeriesRemovesEveryOccurrence()
        Dim ids = NewSeries(Tag("Series"), 3)
        ' The recurrence id is read before the first occurrence is edited, so the whole series can
        ' still be checked after the delete.
        Dim series = Exec("SELECT event_recurrence_id FROM event WHERE event_id = @p0", ids(0))
        Dim user = EditThenOpenCalendar(ids(0))

        user.Post(New Dictionary(Of String, String), "cmdPnlDeletewholeSeries")

        ' Deleting the series removes every event and the recurrence row, and leaves one
        ' sync_deleted_items row for each of the three events.
        Assert.Equal(0, Count("SELECT COUNT(*) FROM event WHERE event_recurrence_id = @p0", series))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM event_recurrence WHERE event_recurrence_id = @p0", series))
        Assert.Equal(3, Count("SELECT COUNT(*) FROM sync_deleted_items WHERE event_id IN (@p0, @p1, @p2)", ids(0), ids(1), ids(2)))
    End Sub

    <Fact>
    Public Sub TheCalendarsNewAndMyListOpenANewEventAndTheEventList()
        Dim ids = NewSeries(Tag("Listed"), 1)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=EventDetails&pEventID=" & ids(0))

        ' LnkNew, posted with only the event target, must reopen the frame on a blank Event
        ' Details tab, with hdnEventId rendered without a value.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "LnkNew"}})
        Assert.Contains("name=""hdnSelectedTab"" value=""EventDetails""", user.Html)
        Assert.Contains("name=""hdnEventId"" />", user.Html)

        ' lnkMyList lands on the event list, whose rows link back to the frame with an event id.
        user.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkMyList"}})
        Assert.EndsWith("/Cal/EventList.aspx?Page=Calendar", user.Url.ToString())
        Assert.Matches("href=""CalendarDetailView\.aspx\?SelectedTab=EventDetails&amp;pEventID=\d+""", user.Html)
    End Sub

    <Fact>
    Public Sub EventListFiltersByType()
        Dim name = Tag("Filtered")
        NewSeries(name, 1)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Cal/CalendarDetailView.aspx?Page=Calendar")
        user.Get("/Cal/CalendarFilter.aspx")

        ' With ddlType as the event target the list is filtered at once. The name is wrapped in
        ' '>' and '<' so that it matches a listed cell and not the value echoed in the filter box.
        user.Post(New Dictionary(Of String, String) From {{"txtevent", name}, {"ddlType", ToDoType}, {"__EVENTTARGET", "ddlType"}, {"__EVENTARGUMENT", ""}})
        Assert.DoesNotContain(">" & name & "<", user.Html)

        ' The same name with the appointment type lists the event.
        user.Post(New Dictionary(Of String, String) From {{"txtevent", name}, {"ddlType", AppointmentType}, {"__EVENTTARGET", "ddlType"}, {"__EVENTARGUMENT", ""}})
        Assert.Contains(">" & name & "<", user.Html)
    End Sub

    <Fact>
    Public Sub EventSearchByNameListsTheEvent()
        Dim name = Tag("Searched")
        NewSeries(name, 1)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Cal/CalendarEventSearch.aspx")

        ' btnsearch runs the search; the result must name the event and link to its detail view.
        user.Post(New Dictionary(Of String, String) From {{"txtname", name}}, "btnsearch")

        Assert.Contains(name, user.Html)
        Assert.Contains("CalendarDetailView.aspx?SelectedTab=EventDetails", user.Html)
    End Sub

    <Fact>
    Public Sub EventSearchExtendAddsToTheFoundEventsAndReduceTakesAway()
        ' The two names share the prefix but differ in the suffix, so each search matches only one
        ' of them.
        Dim first = Tag("Extended"), second = Tag("Extended")
        NewSeries(first, 1)
        NewSeries(second, 1)
        Dim user As New WebUser()
        user.LogIn()
        ' Every search starts from a fresh GET of the page, so the found set carried from one
        ' search to the next is held across requests outside the posted form.
        Dim search = Sub(name As String, button As String)
                         user.Get("/Cal/CalendarEventSearch.aspx")
                         user.Post(New Dictionary(Of String, String) From {{"txtname", name}}, button)
                     End Sub

        search(first, "btnsearch")
        Assert.Contains(first, user.Html)
        Assert.DoesNotContain(second, user.Html)

        ' btnextend adds the events found for the second name to those already found.
        search(second, "btnextend")
        Assert.Contains(first, user.Html)
        Assert.Contains(second, user.Html)

        ' btnreduce takes away the events found for the first name, leaving the second.
        search(first, "btnreduce")
        Assert.DoesNotContain(first, user.Html)
        Assert.Contains(second, user.Html)
    End Sub

End Class

''' <summary>
''' The sync helper's calls to Ajax/AOAjax.ashx (the actions of the Mac sync: synced items, deleted items).
''' </summary>
Public Class SyncTests

    ''' <summary>
    ''' The tests take this as the user_id of the Admin login that WebUser.LogIn uses by default, so
    ''' rows given this id belong to the signed-in user.
    ''' </summary>
    Const AdminId As String = "c1a5e2d4-3b6f-4a87-8d19-6e0f2b4c7a15"

    <Fact>
    Public Sub ClearingTheDeletedEventsLeavesOtherUsersAndTypesAlone()
        ' Three rows that each differ from the one that should go in one respect: the same user
        ' with another type, and the same type with another user.
        Dim mine = Guid.NewGuid(), contact = Guid.NewGuid(), other = Guid.NewGuid()
        Const row As String = "INSERT INTO sync_deleted_items (sync_deleted_item_id, user_id, item_type, ol_client_id) VALUES (@p0, @p1, @p2, 1)"
        Exec(row, mine, New Guid(AdminId), "Event")
        Exec(row, contact, New Guid(AdminId), "Contact")
        Exec(row, other, Guid.NewGuid(), "Event")
        Dim user As New WebUser()
        user.LogIn()
        ' Only the Admin's Event row matches both the user and the type asked for, so it is the
        ' only one that should be removed.
        user.Get("/Ajax/AOAjax.ashx?action=CLEARDELETEDITEMS&type=Events&syncApp=iCal")
        Const left As String = "SELECT COUNT(*) FROM sync_deleted_items WHERE sync_deleted_item_id=@p0"
        Assert.Equal(0, CInt(Exec(left, mine)))
        Assert.Equal(1, CInt(Exec(left, contact)))
        Assert.Equal(1, CInt(Exec(left, other)))
    End Sub

    <Fact>
    Public Sub AnEventSyncedWithATwentyFourHourTimeIsSaved()
        ' A name no other run uses, so the event row can be found by name in the shared database.
        Dim name = Unique("Site visit")
        Dim user As New WebUser()
        user.LogIn()
        ' ID, SyncID, ..., Subject (9), StartDate (10), EndDate (11), Duration, Body, FullDay, Attendees
        Dim row = String.Join("|<|", {"0", name, "", "", "", "", "", "", "", name, "12/17/2026 13:05:00", "12/17/2026 14:05:00", "60", "", "0", ""})
        ' The body is a line of column names, then each row after a "|^|", with its fields joined
        ' by "|<|"; the start time's hour 13 must be saved as that time of day.
        Dim sent = user.Client.PostAsync(WebBase & "/Ajax/AOAjax.ashx?action=FINALIZESYNC&type=Events&syncApp=iCal", New Net.Http.StringContent("ID,SyncID,Subject|^|" & row)).Result
        Assert.True(sent.IsSuccessStatusCode)
        Assert.Equal(New Date(2026, 12, 17, 13, 5, 0), Exec("SELECT start_datetime FROM event WHERE name=@p0", name))
    End Sub

    <Fact>
    Public Sub TheAttachmentsOfTwoSyncedEmailsAreListedApart()
        ' The mail rows name this project's number in their path after "Mail\Project Emails\", so
        ' the synced mails belong to it.
        Dim number = Unique("EM")
        Exec("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, @p1, @p1, 'Active', 1)", Guid.NewGuid(), number)
        Dim user As New WebUser()
        user.LogIn()
        ' ID, SyncID, Date, _, Path (4), _, attachment descriptions (6) and names (7), ..., From (14), _, Subject (16), To (17), Cc (18)
        Dim mail = Function(file As String) String.Join("|<|", {"0", Unique("S"), "12/17/2026 10:00:00 AM", "", "Mail\Project Emails\" & number & ":Name", "", file, file,
                                                             "", "", "", "", "", "", "me@example.test", "", "Subject", "boss@example.test", ""})
        Dim answer = user.Client.PostAsync(WebBase & "/Ajax/AOAjax.ashx?action=FINALIZESYNC&type=Emails&syncApp=AppleMail",
                                           New Net.Http.StringContent("ID,SyncID|^|" & mail("a1.pdf") & "|^|" & mail("a2.pdf"))).Result.Content.ReadAsStringAsync().Result
        ' The answer has one entry per attachment, separated by "^", with the file name before the
        ' first ";"; each mail's file must appear once and in order.
        Assert.Equal({"a1.pdf", "a2.pdf"}, answer.Split("^"c).Select(Function(a) a.Split(";"c)(0)))
    End Sub

    <Fact>
    Public Sub AnEventsAttachmentIsNotFiledUnderTheProjectOfTheEventBeforeIt()
        Dim number = Unique("EP"), file = Unique("plan") & ".pdf"
        Exec("INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@p0, @p1, @p1, 'Active', 1)", Guid.NewGuid(), number)
        Dim user As New WebUser()
        user.LogIn()
        ' ID, SyncID, ..., attachments path (5), descriptions (6) and names (7), _, Subject ("[number]:title" for a project's) (9), StartDate, EndDate, ...
        Dim ev = Function(subject As String, attachment As String) String.Join("|<|", {"0", Unique("E"), "", "", "", "x", attachment, attachment, "", subject,
                                                                                    "12/17/2026 10:00:00 AM", "12/17/2026 11:00:00 AM", "60", "", "0", ""})
        ' The first event names the project in brackets and has no attachment; the second names
        ' none and carries the file, so a project carried over from the row before would show up
        ' as a document_project link.
        user.Client.PostAsync(WebBase & "/Ajax/AOAjax.ashx?action=FINALIZESYNC&type=Events&syncApp=iCal",
                              New Net.Http.StringContent("ID,SyncID|^|" & ev("[" & number & "]:Site meeting", "") & "|^|" & ev("Call", file))).Result.EnsureSuccessStatusCode()
        ' Counts the links from the document with the file's name to the table put in {0}: one to
        ' its event and none to a project.
        Const links As String = "SELECT COUNT(*) FROM document d INNER JOIN {0} l ON l.document_id=d.document_id WHERE d.file_name=@p0"
        Assert.Equal(1, CInt(Exec(String.Format(links, "event_document"), file)))
        Assert.Equal(0, CInt(Exec(String.Format(links, "document_project"), file)))
    End Sub

End Class

''' <summary>
''' The contact record (Contact/ContactEdit.aspx) and its tabs through HTTP: a note and an event
''' added from the tabs, and the check the event tab makes before it adds one (an event needs a type).
''' </summary>
Public Class ContactCalendarTests

    ''' <summary>Puts a contact in AO2016 with a unique name and returns its id.</summary>
    Private Shared Function NewContact(name As String) As Guid
        Dim id = Guid.NewGuid()
        Using cn As New SqlConnection(Stack.ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand("INSERT INTO contact (contact_id, contact_name, last_name, clc_flag_active) VALUES (@id, @name, @name, 1)", cn)
            cmd.Parameters.AddWithValue("@id", id)
            cmd.Parameters.AddWithValue("@name", name)
            cmd.ExecuteNonQuery()
        End Using
        Return id
    End Function

    Private Shared Function Count(sql As String, id As Object, text As String) As Integer
        Using cn As New SqlConnection(Stack.ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@id", id)
            cmd.Parameters.AddWithValue("@text", text)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>Logs in and opens the contact's record, which hands the contact to its tabs.</summary>
    Private Shared Function OpenContact(id As Guid) As WebUser
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id.ToString())
        Return user
    End Function

    <Fact>
    Public Sub NoteAddedFromTheLogTabIsTheContacts()
        Dim tag = "note " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id = NewContact("Log " & tag)
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Log.aspx")

        user.Post(New Dictionary(Of String, String) From {{"txt_description_notes", tag}}, "bt_add")

        Assert.Contains(tag, user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM note N INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE NC.contact_id = @id AND N.note_comment = @text", id, tag))
    End Sub

    <Fact>
    Public Sub EventAddedFromTheEventsTabHasTheContactAsAttendee()
        Dim tag = "event " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id = NewContact("Event " & tag)
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Event.aspx")

        user.Post(New Dictionary(Of String, String) From {{"txt_title", tag}, {"txt_Type", "Appointment"}, {"txt_hrs", "2"}}, "bt_add")

        Assert.Contains(tag, user.Html)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM event E INNER JOIN event_attendee EA ON E.event_id = EA.event_id WHERE EA.contact_id = @id AND E.name = @text AND E.event_type = 'Appointment'", id.ToString(), tag))
    End Sub

    <Fact>
    Public Sub EventWithoutTypeIsNotAddedAndTheFormAsksForIt()
        Dim tag = "untyped " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id = NewContact("Event " & tag)
        Dim user = OpenContact(id)
        user.Get("/Contact/Contact_Event.aspx")

        user.Post(New Dictionary(Of String, String) From {{"txt_title", tag}, {"txt_Type", ""}}, "bt_add")

        Assert.Contains("name=""txt_Type""", user.Html)
        Assert.Equal(0, Count("SELECT COUNT(*) FROM event WHERE name = @text", id, tag))
    End Sub

End Class

Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Web
''' <summary>
''' Reads and writes calendar events in the event table. The write methods convert incoming times
''' from the session time zone to UTC, and getEvents converts stored times back when the TimeZoneID
''' session key is set. Each method opens and disposes its own SqlConnection.
''' </summary>
Public Class EventDAO
    ''' <summary>
    ''' Builds one SELECT whose filters come from session values and the start–end range, then maps
    ''' each grouped row to a CalendarEvent. The result is an empty list when nothing matches.
    ''' </summary>
    Public Function getEvents(ByVal start As DateTime, ByVal [end] As DateTime) As List(Of CalendarEvent)
        Dim eventsList As New List(Of CalendarEvent)

        Dim con As New SqlConnection(New Connection().ConnectionString())
        Dim query As String = String.Empty
        Dim cmd As New SqlCommand()

        ' Every column is wrapped in MAX because of the GROUP BY e.event_id below. The joins to
        ' project contacts and attendees repeat an event once per contact and attendee, and MAX
        ' collapses those copies back to one row. The GUID-like columns are cast to VARCHAR(40) so
        ' they come back as text.
        query = "SELECT MAX(e.event_id) AS event_id, MAX(e.event_type) AS event_type, MAX(CAST(e.event_type_id AS VARCHAR(40))) AS event_type_id, "
        query += " MAX(e.description) AS description, MAX(e.name) AS name, MAX(e.start_dateTime) AS start_dateTime,"
        query += " MAX(e.end_dateTime) AS end_dateTime, MAX(e.duration) AS duration, MAX(CAST(e.project_id AS VARCHAR(40))) AS project_id, "
        query += " MAX(e.flag_repeating_event) AS flag_repeating_event, MAX(CAST(e.user_ids AS VARCHAR(40))) AS user_ids, "
        query += " MAX(CAST(e.created_by_id AS VARCHAR(40))) AS created_by_id, MAX(e.flag_all_day_event) AS flag_all_day_event"
        query += " ,MAX(project_name) AS project_name, MAX(project_number) AS project_number"
        query += " FROM event e"
        ' The derived table joins project to project_contact, so a project with three contacts
        ' gives three rows for each event. It exposes contact_id and status for the calContacts
        ' and calStatus filters further down.
        query += " LEFT JOIN (SELECT project.project_id, project.project_name, project.project_number, project.status, project_contact.contact_id "
        query += " FROM project INNER JOIN project_contact ON project.project_id = project_contact.project_id) p ON e.project_id = p.project_id"
        query += " LEFT JOIN event_attendee ON e.event_id = event_attendee.event_id"
        ' Style 110 turns end_datetime into mm-dd-yyyy text, which drops the time part. An event
        ' ending at 17:30 on the last day of the range becomes midnight of that day and still
        ' passes "<= @end". The start side compares the full value against midnight of the first
        ' day.
        query += " WHERE E.ol_client_id = @ol_client_id AND start_dateTime >= @start AND CONVERT(DATETIME, CONVERT(VARCHAR(10), end_datetime, 110)) <=  @end "
        ' Session("gs_ol_client") must be present, because ToString is called on it unguarded.
        cmd.Parameters.AddWithValue("@ol_client_id", HttpContext.Current.Session("gs_ol_client").ToString())

        ' The character at index 7 of the CalenderSec session value decides whether the list is
        ' limited to events created by the current user ("0").
        If HttpContext.Current.Session("CalenderSec")(7) = "0" Then
            query &= " AND e.created_by_id=@created_by_id"
            cmd.Parameters.AddWithValue("@created_by_id", HttpContext.Current.Session("gs_user_id").ToString())
        End If

        ' eventstype is pasted into the SQL as text after "IN". It must already be a parenthesised
        ' SQL list, for example ('id1','id2').
        If Not HttpContext.Current.Session("eventstype") Is Nothing Then

            ' When the selected types include this id, the filter keeps events with no
            ' submittal_id and also linked events of the type id tested here. ISNULL maps a null
            ' submittal_id to the same constant, so null and that constant are treated alike.
            If HttpContext.Current.Session("eventstype").ToString().Contains("00000004-0000-0000-0000-000000000000") Then


                query &= " AND  ((ISNULL(E.submittal_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000')  "
                query &= " OR ((ISNULL(E.submittal_id,'00000000-0000-0000-0000-000000000000') <> '00000000-0000-0000-0000-000000000000' AND event_type_id = '00000002-0000-0000-0000-000000000000' )))"

            End If

            ' Applies the same rule to rfi_id when the selected types include this second id. The
            ' two blocks can both apply.
            If HttpContext.Current.Session("eventstype").ToString().Contains("00000005-0000-0000-0000-000000000000") Then

                query &= " AND  ((ISNULL(E.rfi_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000')  "
                query &= " OR ((ISNULL(E.rfi_id,'00000000-0000-0000-0000-000000000000') <> '00000000-0000-0000-0000-000000000000' AND event_type_id = '00000002-0000-0000-0000-000000000000' )))"

            End If

            query += " AND e.event_type_id IN " & HttpContext.Current.Session("eventstype")

        Else

            ' With no type selection in the session, both the submittal and the rfi restrictions
            ' are always added.
            query &= " AND  ((ISNULL(E.submittal_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000')  "
            query &= " OR ((ISNULL(E.submittal_id,'00000000-0000-0000-0000-000000000000') <> '00000000-0000-0000-0000-000000000000' AND event_type_id = '00000002-0000-0000-0000-000000000000' ))) "
            query &= " AND  ((ISNULL(E.rfi_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000')  "
            query &= " OR ((ISNULL(E.rfi_id,'00000000-0000-0000-0000-000000000000') <> '00000000-0000-0000-0000-000000000000' AND event_type_id = '00000002-0000-0000-0000-000000000000' ))) "
        End If
        If Not HttpContext.Current.Session("calProjects") Is Nothing Then
            ' The bracket opened here is closed after the optional IS NULL test. That keeps the OR
            ' inside the project condition, so it cannot widen the client or date filters.
            query += "  AND (e.project_id IN " & HttpContext.Current.Session("calProjects")
            ' A list containing the all-zero id also brings in events that have no project at all.
            If HttpContext.Current.Session("calProjects").ToString.Contains("00000000-0000-0000-0000-000000000000") Then
                query += "  OR e.project_id IS NULL"
            End If
            query += " )"
        End If
        If Not HttpContext.Current.Session("calUsers") Is Nothing Then
            ' Filtering on event_attendee.user_id turns the LEFT JOIN into a match requirement, so
            ' events without attendees drop out when calUsers is set.
            query += "  AND event_attendee.user_id IN " & HttpContext.Current.Session("calUsers")
        End If
        If Not HttpContext.Current.Session("calContacts") Is Nothing Then
            ' calContacts and calStatus test columns of the derived project table, so events
            ' without a project are excluded whenever either filter is set.
            query += "  AND p.contact_id IN " & HttpContext.Current.Session("calContacts")
        End If
        If Not HttpContext.Current.Session("calStatus") Is Nothing Then
            query += "  AND p.status IN " & HttpContext.Current.Session("calStatus")
        End If
        query += " GROUP BY e.event_id"

        cmd.CommandText = query


        cmd.Connection = con

        ' These are added after the text is built; named parameters make their order irrelevant.
        ' Passing .Date strips the time of day, so both range ends fall at midnight.
        cmd.Parameters.AddWithValue("@start", start.Date)
        cmd.Parameters.AddWithValue("@end", [end].Date)

        ' The Using block disposes the connection, and with it the open reader, when the loop
        ' ends.
        Using con
            If con.State = ConnectionState.Closed Then
                con.Open()
            End If

            Dim rdr As SqlDataReader = cmd.ExecuteReader()
            While rdr.Read()
                Dim calEvent As New CalendarEvent()
                calEvent.id = CInt(rdr("event_id"))
                ' Appending "" turns a DBNull column into an empty string instead of raising an
                ' error.
                calEvent.title = rdr("name") & ""
                calEvent.description = rdr("description") & ""
                calEvent.start = CDate(IIf(IsDate(rdr("start_dateTime") & ""), CDate(rdr("start_dateTime")), ""))
                calEvent.end = CDate(IIf(IsDate(rdr("end_dateTime") & ""), CDate(rdr("end_dateTime")), ""))
                ' A null duration becomes "", which is not numeric, so Duration falls back to 0.
                calEvent.Duration = IIf(IsNumeric(rdr("duration") & ""), rdr("duration"), 0)
                calEvent.project_id = Convert.ToString(rdr("project_id") & "")

                ' An event with no project gets Guid.Empty as text, so project_id is never blank.
                If calEvent.project_id.Trim = "" Then
                    calEvent.project_id = Guid.Empty.ToString
                End If
                calEvent.project_Name = rdr("project_name") & ""
                calEvent.user_id = rdr("user_ids") & ""
                calEvent.created_by_id = rdr("created_by_id") & ""
                calEvent.project_No = rdr("project_number") & ""
                ' When event_type is null, the property keeps whatever value the new CalendarEvent
                ' starts with.
                If Not rdr("event_type") Is DBNull.Value Then
                    calEvent.event_type = CStr(rdr("event_type"))
                End If
                calEvent.event_type_id = Convert.ToString(rdr("event_type_id") & "")
                calEvent.alldayflag_chktype = rdr("flag_all_day_event") & ""
                ' Both session keys are used together: TimeZoneID only switches the conversion on,
                ' and the TimeZone object does the conversion. The stored values are read as UTC
                ' and shifted into the user's zone.
                If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                    calEvent.start = TimeZoneInfo.ConvertTimeFromUtc(calEvent.start, CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
                    calEvent.end = TimeZoneInfo.ConvertTimeFromUtc(calEvent.end, CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
                End If
                ' Runs one extra query per event. The nested COALESCE builds a comma-separated
                ' list of clc_user_name; a null name leaves the list as it was instead of wiping
                ' it.
                calEvent.event_attendees = gf_ExecuteQueryScalar("DECLARE @AOVar NVARCHAR(MAX) SELECT @AOVar = COALESCE(COALESCE(@AOVar + ', ', '') + clc_user_name, @AOVar) FROM event_attendee WHERE event_id = " & calEvent.id & " SELECT @AOVar", clsEvents.Connection())
                eventsList.Add(calEvent)
            End While
        End Using

        Return eventsList
    End Function

    ''' <summary>
    ''' Rewrites an event's descriptive fields but not its times. projectname is expected as
    ''' "number|name". For example "P-100| Tower" stores number "P-100" and name "Tower". Without a
    ''' "|" the whole string becomes the number and the name is empty. IsUtc is set to -1 on every
    ''' update.
    ''' </summary>
    Public Shared Sub updateEvent(ByVal id As Integer, ByVal title As String, ByVal description As String, ByVal duration As Double, ByVal projectid As String, ByVal projectname As String, ByVal event_type As String, ByVal event_type_id As String, ByVal alldayflag_chktype As String)

        Dim projectNumer As String = String.Empty
        Dim project_names As String = String.Empty
        projectNumer = projectname.Split("|")(0)
        If (projectname.Split("|").Length > 1) Then
            project_names = projectname.Split("|")(1)

            ' Substring(1, …) drops the first character after the "|", so "| Tower" becomes
            ' "Tower". A one-character remainder becomes an empty name.
            If project_names.Length > 1 Then
                project_names = project_names.Substring(1, project_names.Length - 1)
            Else
                project_names = ""
            End If

        End If
        Dim con As New SqlConnection(New Connection().ConnectionString())
        Dim cmd As New SqlCommand("UPDATE event SET name=@title, description=@description,duration=@duration,project_id=@projectid,clc_project_name=@projectname,clc_project_number=@projectno,event_type=@event_type,event_type_id=@event_type_id, flag_all_day_event=@flag_all_day_event, all_day_event=@flag_all_day_event, IsUtc = -1 WHERE event_id=@event_id", con)
        cmd.Parameters.AddWithValue("@title", title)
        cmd.Parameters.AddWithValue("@description", description)
        cmd.Parameters.AddWithValue("@event_id", id)
        cmd.Parameters.AddWithValue("@duration", duration)
        cmd.Parameters.AddWithValue("@projectid", projectid)
        cmd.Parameters.AddWithValue("@projectname", project_names)
        cmd.Parameters.AddWithValue("@projectno", projectNumer)
        cmd.Parameters.AddWithValue("@event_type", event_type)
        cmd.Parameters.AddWithValue("@event_type_id", event_type_id)
        ' Only "on", in any case, sets the flag; Nothing and any other text give 0. The same value
        ' is written to both flag_all_day_event and all_day_event.
        If alldayflag_chktype <> Nothing AndAlso alldayflag_chktype.ToLower = "on" Then
            cmd.Parameters.AddWithValue("@flag_all_day_event", 1)
        Else
            cmd.Parameters.AddWithValue("@flag_all_day_event", 0)
        End If
        Using con
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Moves an event in time. When the session has a time zone, start and end are converted to UTC
    ''' first, so every derived column (times, event_date) is computed from the UTC values.
    ''' </summary>
    Public Shared Sub updateEventTime(ByVal id As Integer, ByVal start As DateTime, ByVal [end] As DateTime, ByVal duration As Double, ByVal alldayflag_chktype As String)
        If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
            start = TimeZoneInfo.ConvertTimeToUtc(start, CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
            [end] = TimeZoneInfo.ConvertTimeToUtc([end], CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
        End If
        ' In a culture whose "tt" pattern yields no AM/PM text, a suffix is appended by checking
        ' the value's default ToString output. This way start_time and end_time always carry a
        ' designator, for example "09:15 AM".
        Dim starttime As String = Format(start, "hh:mm tt")
        Dim endtime As String = Format([end], "hh:mm tt")
        ' The "d" pattern gives the culture's short date. gf_GetMeDate's result is later parsed by
        ' CDate for event_date, so it must be a date string the current culture can read.
        Dim startdate As String = Format(start, "d")
        If starttime.ToUpper.Contains("AM") = False And starttime.ToUpper.Contains("PM") = False Then
            If start.ToString.ToUpper.Contains("AM") Then
                starttime += "AM"
            Else
                starttime += "PM"
            End If
        End If
        If endtime.ToUpper.Contains("AM") = False And endtime.ToUpper.Contains("PM") = False Then
            If [end].ToString.ToUpper.Contains("AM") Then
                endtime += "AM"
            Else
                endtime += "PM"
            End If
        End If
        startdate = gf_GetMeDate(startdate)
        Dim con As New SqlConnection(New Connection().ConnectionString())
        Dim cmd As New SqlCommand("UPDATE event SET start_dateTime=@start_dateTime, end_dateTime=@end_dateTime,start_time=@st_time,end_time=@end_time,event_date=@event_date,duration=@duration, all_day_event=@flag_all_day_event, flag_all_day_event=@flag_all_day_event  WHERE event_id=@event_id", con)
        cmd.Parameters.AddWithValue("@start_dateTime", start)
        cmd.Parameters.AddWithValue("@end_dateTime", [end])
        cmd.Parameters.AddWithValue("@event_id", id)
        cmd.Parameters.AddWithValue("@st_time", Convert.ToString(starttime))
        cmd.Parameters.AddWithValue("@end_time", Convert.ToString(endtime))
        cmd.Parameters.AddWithValue("@event_date", CDate(startdate))
        cmd.Parameters.AddWithValue("@duration", duration)
        ' Unlike updateEvent, this method also accepts "1" as all-day, because it may receive the
        ' stored flag value.
        If alldayflag_chktype <> Nothing AndAlso (alldayflag_chktype.ToLower = "on" Or alldayflag_chktype = "1") Then
            cmd.Parameters.AddWithValue("@flag_all_day_event", 1)
        Else
            cmd.Parameters.AddWithValue("@flag_all_day_event", 0)
        End If
        Using con
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' With pOptSel "2" and a recurrence id on the event, the whole series is removed; otherwise
    ''' only this event is removed. The id is concatenated into SQL, so it is always an Integer
    ''' here.
    ''' </summary>
    Public Shared Sub deleteEvent(ByVal id As Integer, Optional pOptSel As String = "1")
        ' The series branch runs only when this lookup yields a non-empty recurrence id.
        Dim event_recurrence_id As String = gf_ExecuteQueryScalar("select event_recurrence_id from event where event_id=" & id & "", clsEvents.Connection)
        If pOptSel = "2" And event_recurrence_id <> "" Then
            ' gpAddIn_sync_deleted_items runs before any row is deleted, receiving the recurrence
            ' id with True for a series, or the event id with False for a single event.
            gpAddIn_sync_deleted_items(event_recurrence_id, True, "", False, False)
            ' The event rows are deleted last because every earlier statement finds its rows
            ' through "select event_id from event where event_recurrence_id". Removing the events
            ' first would make those subqueries empty and leave orphaned rows.
            gf_ExecuteQuery(clsEvents.Connection, "DELETE FROM user_sync_event where event_id in (select event_id from event where event_recurrence_id='" & event_recurrence_id & "')")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event_attendee where event_id IN (select event_id from event where event_recurrence_id='" & event_recurrence_id & "')")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event_recurrence where event_recurrence_id = '" & event_recurrence_id & "'")
            gf_ExecuteQuery(clsEvents.Connection, "delete from [event_document] where event_id IN (select event_id from event where event_recurrence_id='" & event_recurrence_id & "')")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event where event_recurrence_id = '" & event_recurrence_id & "'")
        Else
            gpAddIn_sync_deleted_items(id, False, "", False, False)
            ' Here the child rows are deleted by event_id directly, so deleting the event row
            ' first does not affect them.
            gf_ExecuteQuery(clsEvents.Connection, "delete from event where event_id=" & id & "")
            gf_ExecuteQuery(clsEvents.Connection, "delete from event_attendee where event_id=" & id & "")
            gf_ExecuteQuery(clsEvents.Connection, "delete from [event_document] where [event_id]=" & id & "")
            gf_ExecuteQuery(clsEvents.Connection, "DELETE FROM user_sync_event WHERE Event_id=" & id & "")
        End If
    End Sub


    ''' <summary>
    ''' Inserts a new event and returns its event_id. cevent.start and cevent.end are overwritten
    ''' with UTC values when the session has a time zone. project_Name uses the same "number|name"
    ''' format as updateEvent.
    ''' </summary>
    Public Shared Function addEvent(ByVal cevent As CalendarEvent) As Integer
        Dim projectNumer As String = String.Empty
        Dim project_names As String = String.Empty
        projectNumer = cevent.project_Name.Split("|")(0)
        If (cevent.project_Name.Split("|").Length > 1) Then
            project_names = cevent.project_Name.Split("|")(1)

            If project_names.Length > 1 Then
                project_names = project_names.Substring(1, project_names.Length - 1)
            Else
                project_names = ""
            End If

        End If

        If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
            cevent.start = TimeZoneInfo.ConvertTimeToUtc(cevent.start, CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
            cevent.end = TimeZoneInfo.ConvertTimeToUtc(cevent.end, CType(HttpContext.Current.Session("TimeZone"), TimeZoneInfo))
        End If

        Dim starttime As String = Format(cevent.start, "hh:mm tt")
        Dim endtime As String = Format(cevent.end, "hh:mm tt")
        Dim startdate As String = Format(cevent.start, "d")

        If starttime.ToUpper.Contains("AM") = False And starttime.ToUpper.Contains("PM") = False Then
            If cevent.start.ToString.ToUpper.Contains("AM") Then
                starttime += "AM"
            Else
                starttime += "PM"
            End If
        End If
        If endtime.ToUpper.Contains("AM") = False And endtime.ToUpper.Contains("PM") = False Then
            If cevent.end.ToString.ToUpper.Contains("AM") Then
                endtime += "AM"
            Else
                endtime += "PM"
            End If
        End If
        startdate = gf_GetMeDate(startdate)


        Dim con As New SqlConnection(New Connection().ConnectionString())
        ' Columns not taken from cevent get fixed values: no submittal or milestone id, not
        ' repeating, status "Pending", and IsUTC -1. @allday_type fills both all-day columns.
        Dim cmd As New SqlCommand("INSERT INTO event(name, description, start_dateTime, end_dateTime,project_id,event_type,flag_all_day_event,clc_project_name,clc_project_number,duration,user_ids,ol_client_id,event_type_id,start_time,end_time,event_date,rfi_id,create_date,submittal_id,modify_date,created_by_id,flag_repeating_event,flag_progress_done,clc_flag_outlook,clc_eventstatus,pref_milestone_id,all_day_event,GUIDevent_id, IsUTC) VALUES(@title, @description, @start_dateTime, @event_end, @projectid,@event_type,@allday_type,@project_name,@project_number,@duration,@userid,@olclient_id,@event_type_id,@st_time,@end_time,@event_date,@rfi_id,@create_date,@submittal_id,@modify_date,@created_by_id,@flag_repeating_event,@flag_progress_done,@clc_flag_outlook,@clc_eventstatus,@pref_milestone_id,@allday_type,@GUIDevent_id, -1)", con)
        cmd.Parameters.AddWithValue("@title", cevent.title)
        cmd.Parameters.AddWithValue("@description", cevent.description)
        cmd.Parameters.AddWithValue("@start_dateTime", cevent.start)
        cmd.Parameters.AddWithValue("@event_end", cevent.end)

        ' A blank project_id is stored as Guid.Empty, matching how getEvents reports events
        ' without a project.
        cmd.Parameters.AddWithValue("@projectid", If(cevent.project_id & "" <> "", cevent.project_id, Guid.Empty.ToString))
        cmd.Parameters.AddWithValue("@event_type", cevent.event_type)
        ' alldayflag_chktype must be numeric text here. "-1" and "1" both store 1, and "0" stores
        ' 0; "on" would fail in CInt.
        cmd.Parameters.AddWithValue("@allday_type", Math.Abs(CInt(cevent.alldayflag_chktype)))
        cmd.Parameters.AddWithValue("@project_name", project_names)
        cmd.Parameters.AddWithValue("@project_number", projectNumer)
        cmd.Parameters.AddWithValue("@duration", cevent.Duration)
        cmd.Parameters.AddWithValue("@userid", cevent.user_id)
        cmd.Parameters.AddWithValue("@olclient_id", cevent.ol_client_id)
        cmd.Parameters.AddWithValue("@event_type_id", cevent.event_type_id)
        cmd.Parameters.AddWithValue("@st_time", starttime)
        cmd.Parameters.AddWithValue("@end_time", endtime)
        cmd.Parameters.AddWithValue("@event_date", CDate(startdate))
        cmd.Parameters.AddWithValue("@rfi_id", cevent.rfi_id)
        ' The create and modify dates use the server's local clock, not the UTC conversion applied
        ' to the event times.
        cmd.Parameters.AddWithValue("@create_date", DateTime.Now)
        cmd.Parameters.AddWithValue("@submittal_id", Guid.Empty.ToString)
        cmd.Parameters.AddWithValue("@modify_date", DateTime.Now)
        cmd.Parameters.AddWithValue("@created_by_id", HttpContext.Current.Session("gs_user_id"))
        cmd.Parameters.AddWithValue("@flag_repeating_event", 0)
        cmd.Parameters.AddWithValue("@flag_progress_done", 0)
        cmd.Parameters.AddWithValue("@clc_flag_outlook", 0)
        cmd.Parameters.AddWithValue("@clc_eventstatus", "Pending")
        cmd.Parameters.AddWithValue("@pref_milestone_id", Guid.Empty.ToString)
        ' The fresh GUID is written with the row and then used to find it again, which is how the
        ' generated event_id is retrieved.
        Dim g As Guid = Guid.NewGuid()
        cmd.Parameters.AddWithValue("@GUIDevent_id", g)
        Dim int_event_id As Integer = 0
        Using con
            con.Open()

            cmd.ExecuteNonQuery()

            ' The lookup reuses the still-open connection inside the same Using block.
            cmd = New SqlCommand("SELECT event_id FROM event where GUIDevent_id=@GUIDevent_id ", con)
            cmd.Parameters.AddWithValue("@GUIDevent_id", g)
            int_event_id = cmd.ExecuteScalar()
        End Using
        Return int_event_id
    End Function

End Class

' Holds one calendar event's values in fields exposed as properties and writes them to the Event
' and Event_Recurrence tables through SqlDataAdapter and SqlCommandBuilder pairs on the session's
' "cnGlobal" connection. The constructor loads empty schemas for both tables so rows can be built
' with NewRow. SaveRecord then either inserts a row through InsertNewEntry or loads the existing
' row by id and edits it, through UpdateExistingEntry or, for repeating events,
' UpdateEventDetails. Dates and time strings are joined into Start_Datetime and End_Datetime and,
' when the session holds a TimeZoneID, converted to UTC before the adapter's Update sends them.
' Every fill appends to the one shared _dt_Events table, so the methods that read Rows(0) depend
' on which fill ran first on the instance.
Imports System.Data.SqlClient
Imports System.Web
Imports BQTimeLock2016Netx64
Imports Microsoft.VisualBasic.DateInterval
Imports Microsoft.VisualBasic.DateAndTime


Public Class clsEvents

    Dim _ProjectID As System.Guid
    Dim _Event_id As Long
    Dim _ol_client_id As Integer
    Dim _Event_type_id As System.Guid
    Dim _user_id As System.Guid
    Dim _EventDescription As String
    Dim _EventType As String
    Dim _Event_Title As String
    ''' <summary>
    ''' A set EventDate is what makes the insert and update paths build Start_Datetime and
    ''' End_Datetime from the date plus the time strings. When it is Nothing, those columns fall
    ''' back to the caller's strings or to DBNull.
    ''' </summary>
    Dim _EventDate As Date?
    Dim _StartDate As Date?
    Dim _EndDate As Date?
    ''' <summary>
    ''' Start and end times are kept as text and parsed with IsDate or CDate where they are used, so
    ''' any text CDate accepts in the current culture works.
    ''' </summary>
    Dim _EventStartTime As String
    Dim _EventEndTime As String
    Dim _create_date As Date?
    Dim _EventHrs As Double
    ''' <summary>
    ''' Three states: Nothing leaves flag_all_day_event untouched on update and stores 0 on insert.
    ''' </summary>
    Dim _EventAllDay As Boolean?
    Dim _ProjectNumber As String
    Dim _ProjectName As String
    Dim _IsEventRepeating As Boolean
    Dim _IsUpdateWholeEventSeries As Boolean
    Dim _flag_repeating_event As Integer
    Dim _csi_id As Integer
    Dim _all_day_event As Integer
    Dim _name As String
    Dim _flag_progress_done As Integer
    Dim _comments As String
    Dim _submital_id As System.Guid
    Dim _task_id As System.Guid
    Dim _duration As Double
    Dim _clc_contact_name As String
    Dim _clc_category As String
    Dim _project_type_display As String
    Dim _clc_eventstatus As String
    Dim _clc_project_name_full As String
    Dim _created_by_id As System.Guid
    Dim _clc_project_id As System.Guid
    Dim _clc_project_number As String
    Dim _clc_project_name As String
    Dim _clc_assigned_user As String
    Dim _clc_assigned_contact As String
    Dim _pref_milestone_id As System.Guid
    Dim _sort_order As Double
    Dim _submittal_id As System.Guid
    Dim _rfi_id As System.Guid
    Dim _progress_done_date As DateTime
    Dim _GUIDevent_id As System.Guid
    ''' <summary>
    ''' When True, UpdateExistingEntry writes Start_Datetime from EventDate alone, with no time,
    ''' even if EventStartTime is Nothing.
    ''' </summary>
    Dim _update_Start_DateTime_Anyways As Boolean
    Dim _IsUTC As Int16
    Dim _clc_flag_outlook As Int16
    ''' <summary>
    ''' This is the session connection itself, so every instance and caller in the request shares
    ''' it. Adapters open and close it as needed, but the direct SqlCommand calls in DeleteEntry and
    ''' UpdateEventDetails need it already open.
    ''' </summary>
    Dim _Connection As SqlConnection = Nothing
    ''' <summary>
    ''' _da_Events is replaced by SaveRecord and by each Get_EventsTable_Schema call. _cb_Events is
    ''' rebuilt with it, so the INSERT and UPDATE that Update sends come from whichever SELECT ran
    ''' last.
    ''' </summary>
    Public _da_Events As SqlDataAdapter = Nothing
    Public _ds_Events As DataSet = Nothing
    Public _dt_Events As DataTable = Nothing
    Public _cb_Events As SqlCommandBuilder = Nothing

    Property clc_flag_outlook() As Int16
        Get
            Return _clc_flag_outlook
        End Get
        Set(value As Int16)
            _clc_flag_outlook = value
        End Set
    End Property

    Public Sub New()

        ' Reading the session here means the class can only be built inside a web request that has
        ' session state.
        _Connection = Connection()
        _Connection = _Connection
        _ds_Events = New DataSet
        _dt_Events = New DataTable
        ' The WHERE 1=2 filter returns no rows but the full column list, so _dt_Events starts
        ' empty and NewRow has every Event column.
        Get_EventsTable_Schema("SELECT * FROM Event WHERE 1=2")

        _ds_Recurrence = New DataSet
        _dt_Recurrence = New DataTable
        ' Same trick for Event_Recurrence, giving InsertRecurrenceEntry a typed empty row to fill.
        Get_RecurrenceTable_Schema("SELECT * FROM Event_Recurrence WHERE 1=2")
    End Sub
    Property ProjectID() As System.Guid
        Get
            Return _ProjectID
        End Get
        Set(ByVal Value As System.Guid)
            _ProjectID = Value
        End Set
    End Property
    Property userid() As System.Guid
        Get
            Return _user_id
        End Get
        Set(ByVal Value As System.Guid)
            _user_id = Value
        End Set
    End Property

    Property ProjectName() As String
        Get
            Return _ProjectName
        End Get
        Set(ByVal Value As String)
            _ProjectName = Value
        End Set
    End Property

    Property ProjectNumber() As String
        Get
            Return _ProjectNumber
        End Get
        Set(ByVal Value As String)
            _ProjectNumber = Value
        End Set
    End Property

    Property Event_id() As Long
        Get
            Return _Event_id
        End Get
        Set(ByVal Value As Long)
            _Event_id = Value
        End Set
    End Property

    Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Property EventDescription() As String
        Get
            Return _EventDescription
        End Get
        Set(ByVal Value As String)
            _EventDescription = Value
        End Set
    End Property

    Property EventType() As String
        Get
            Return _EventType
        End Get
        Set(ByVal Value As String)
            _EventType = Value
        End Set
    End Property

    Property EventDate() As Date?
        Get
            Return _EventDate
        End Get
        Set(ByVal Value As Date?)
            _EventDate = Value
        End Set
    End Property

    Property StartDate() As Date?
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As Date?)
            _StartDate = Value
        End Set
    End Property

    Property EndDate() As Date?
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As Date?)
            _EndDate = Value
        End Set
    End Property




    Property EventStartTime() As String
        Get
            Return _EventStartTime
        End Get
        Set(ByVal Value As String)
            _EventStartTime = Value
        End Set
    End Property

    Property EventEndTime() As String
        Get
            Return _EventEndTime
        End Get
        Set(ByVal Value As String)
            _EventEndTime = Value
        End Set
    End Property


    Property EventHrs() As Double
        Get
            Return _EventHrs
        End Get
        Set(ByVal Value As Double)
            _EventHrs = Value
        End Set
    End Property


    Property EventAllDay() As Boolean?
        Get
            Return _EventAllDay
        End Get
        Set(ByVal Value As Boolean?)
            _EventAllDay = Value
        End Set

    End Property

    ''' <summary>
    ''' SaveRecord reads this to choose the repeating path (UpdateEventDetails) over a plain
    ''' UpdateExistingEntry. InsertNewEntry stores it as flag_repeating_event unless given an
    ''' explicit flag.
    ''' </summary>
    Property IsEventRepeating() As Boolean
        Get
            Return _IsEventRepeating
        End Get
        Set(ByVal Value As Boolean)
            _IsEventRepeating = Value
        End Set
    End Property
    ''' <summary>
    ''' Only read by UpdateEventDetails: True edits the loaded row in place, False replaces the
    ''' single occurrence with a new event.
    ''' </summary>
    Property IsUpdateWholeEventSeries() As Boolean
        Get
            Return _IsUpdateWholeEventSeries
        End Get
        Set(ByVal Value As Boolean)
            _IsUpdateWholeEventSeries = Value
        End Set
    End Property
    Property Event_Type_ID() As System.Guid
        Get
            Return _Event_type_id
        End Get
        Set(ByVal Value As System.Guid)
            _Event_type_id = Value
        End Set
    End Property

    Property Event_Title() As String
        Get
            Return _Event_Title
        End Get
        Set(ByVal Value As String)
            _Event_Title = Value
        End Set
    End Property

    Property create_date() As Date?
        Get
            Return _create_date
        End Get
        Set(ByVal Value As Date?)
            _create_date = Value
        End Set
    End Property

    Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property


    Property duration() As Double
        Get
            Return _duration
        End Get
        Set(ByVal Value As Double)
            _duration = Value
        End Set
    End Property

    Property created_by_id() As System.Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As System.Guid)
            _created_by_id = Value
        End Set
    End Property


    Property clc_project_name_full() As String
        Get
            Return _clc_project_name_full
        End Get
        Set(ByVal Value As String)
            _clc_project_name_full = Value
        End Set
    End Property

    Property clc_project_id() As System.Guid
        Get
            Return _clc_project_id
        End Get
        Set(ByVal Value As System.Guid)
            _clc_project_id = Value
        End Set
    End Property

    Property clc_eventstatus() As String
        Get
            Return _clc_eventstatus
        End Get
        Set(ByVal Value As String)
            _clc_eventstatus = Value
        End Set
    End Property

    Property clc_project_name() As String
        Get
            Return _clc_project_name
        End Get
        Set(ByVal Value As String)
            _clc_project_name = Value
        End Set
    End Property

    Property clc_contact_name() As String
        Get
            Return _clc_contact_name
        End Get
        Set(ByVal Value As String)
            _clc_contact_name = Value
        End Set
    End Property

    Property clc_category() As String
        Get
            Return _clc_category
        End Get
        Set(ByVal Value As String)
            _clc_category = Value
        End Set
    End Property

    Property project_type_display() As String
        Get
            Return _project_type_display
        End Get
        Set(ByVal Value As String)
            _project_type_display = Value
        End Set
    End Property

    Property clc_project_number() As String
        Get
            Return _clc_project_number
        End Get
        Set(ByVal Value As String)
            _clc_project_number = Value
        End Set
    End Property

    Property clc_assigned_user() As String
        Get
            Return _clc_assigned_user
        End Get
        Set(ByVal Value As String)
            _clc_assigned_user = Value
        End Set
    End Property

    Property clc_assigned_contact() As String
        Get
            Return _clc_assigned_contact
        End Get
        Set(ByVal Value As String)
            _clc_assigned_contact = Value
        End Set
    End Property

    Property pref_milestone_id() As System.Guid
        Get
            Return _pref_milestone_id
        End Get
        Set(ByVal Value As System.Guid)
            _pref_milestone_id = Value
        End Set
    End Property

    Property sort_order() As Double
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Double)
            _sort_order = Value
        End Set
    End Property

    Property modify_date() As Date?
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As Date?)
            _modify_date = Value
        End Set
    End Property

    Property submittal_id() As System.Guid
        Get
            Return _submittal_id
        End Get
        Set(ByVal Value As System.Guid)
            _submittal_id = Value
        End Set
    End Property

    Property rfi_id() As System.Guid
        Get
            Return _rfi_id
        End Get
        Set(ByVal Value As System.Guid)
            _rfi_id = Value
        End Set
    End Property

    Property task_id() As System.Guid
        Get
            Return _task_id
        End Get
        Set(ByVal Value As System.Guid)
            _task_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Only MarkProgressDone reads this, and it treats Date.MinValue (the unset default) and
    ''' Date.MaxValue as "nothing to save".
    ''' </summary>
    Property progress_done_date() As DateTime
        Get
            Return _progress_done_date
        End Get
        Set(ByVal Value As DateTime)
            _progress_done_date = Value
        End Set
    End Property
    Property flag_progress_done() As Integer
        Get
            Return _flag_progress_done
        End Get
        Set(ByVal Value As Integer)
            _flag_progress_done = Value
        End Set
    End Property
    Property GUIDevent_id() As System.Guid
        Get
            Return _GUIDevent_id
        End Get
        Set(ByVal Value As System.Guid)
            _GUIDevent_id = Value
        End Set
    End Property

    Property update_Start_DateTime_Anyways() As Boolean
        Get
            Return _update_Start_DateTime_Anyways
        End Get
        Set(ByVal Value As Boolean)
            _update_Start_DateTime_Anyways = Value
        End Set
    End Property

    Property IsUTC As Int16
        Get
            Return _IsUTC
        End Get
        Set(ByVal value As Int16)
            _IsUTC = value
        End Set
    End Property

    ''' <summary>
    ''' Despite the name, this fills _dt_Events with whatever rows sql returns, appending them to
    ''' rows already there. It then binds a fresh command builder, which derives INSERT, UPDATE and
    ''' DELETE from this SELECT. UPDATE and DELETE need the query to return the table's primary key.
    ''' </summary>
    Sub Get_EventsTable_Schema(ByVal sql As String)
        _da_Events = New SqlDataAdapter(sql, _Connection)
        _da_Events.Fill(_dt_Events)
        _cb_Events = New SqlCommandBuilder(_da_Events)

    End Sub

    ''' <summary>
    ''' Loads the event by id and sets only progress_done_date on it. The quote doubling keeps a
    ''' quote in pEveId from ending the literal.
    ''' </summary>
    Public Sub MarkProgressDone(ByVal pEveId As String)
        If _progress_done_date <> Date.MinValue AndAlso _progress_done_date <> Date.MaxValue Then
            Dim sql As String = "Select * From [event] Where event_id = '" & Replace(pEveId, "'", "''") & "'"
            Get_EventsTable_Schema(sql)
            ' Rows(0) is the first row the table holds, so this expects no earlier fill left rows
            ' behind. With no matching event, this line throws, and nothing here catches it.
            Dim _row As DataRow = _dt_Events.Rows(0)
            _row.BeginEdit()
            _row("progress_done_date") = _progress_done_date
            _row.EndEdit()
            _da_Events.Update(_dt_Events)
        End If
    End Sub


    Private _da_Recurrence As SqlDataAdapter = Nothing
    Private _ds_Recurrence As DataSet = Nothing
    Private _dt_Recurrence As DataTable = Nothing
    Private _cb_Recurrence As SqlCommandBuilder = Nothing
    Private Shared cnSrc As SqlConnection
    Private _modify_date As Date?
    Private Sub Get_RecurrenceTable_Schema(ByVal sql As String)
        _da_Recurrence = New SqlDataAdapter(sql, _Connection)
        _da_Recurrence.Fill(_dt_Recurrence)
        _cb_Recurrence = New SqlCommandBuilder(_da_Recurrence)
        ' OverwriteChanges makes the generated UPDATE and DELETE match on the primary key only, so
        ' a row changed by someone else since the fill is overwritten instead of raising a
        ' concurrency error.
        _cb_Recurrence.ConflictOption = ConflictOption.OverwriteChanges
    End Sub


    ''' <summary>
    ''' Returns whether the save went through. Concatenating with "" turns Nothing into "", so a
    ''' missing id goes straight to the insert path without querying.
    ''' </summary>
    Function SaveRecord(Optional ByVal pExistingEventID As Object = "", Optional ByVal pSelectedDate As String = "") As Boolean
        If pExistingEventID & "" <> "" AndAlso CheckExisting(pExistingEventID) Then
            _da_Events = New SqlDataAdapter("SELECT * FROM Event where Event_id = @Event_id;", _Connection)
            _da_Events.SelectCommand.Parameters.AddWithValue("@Event_id", pExistingEventID)
            ' This fill puts the stored row into _dt_Events, which the constructor left empty, so
            ' the update paths find it at Rows(0).
            _da_Events.Fill(_dt_Events)
            _cb_Events = New SqlCommandBuilder(_da_Events)

            If _IsEventRepeating Then
                UpdateEventDetails(pExistingEventID, pSelectedDate)
                ' The repeating path reports success whatever UpdateEventDetails did, because that
                ' method returns nothing.
                Return True
            Else
                If UpdateExistingEntry(pExistingEventID) Then
                    Return True
                Else
                    Return False
                End If
            End If

        Else
            Dim pGUID As String = ""
            ' 1111 is the sentinel InsertNewEntry takes as "use IsEventRepeating". A NewEventID of
            ' 0 tells it not to write the new row's Event_id back.
            Dim pModifiedFlag_repeating_event As Integer = 1111
            Dim pReturnedSavedGuid As Object = "1111"
            Dim vNewEventID As Int16 = 0
            If InsertNewEntry(pGUID, , , , , , pModifiedFlag_repeating_event, pReturnedSavedGuid, vNewEventID) Then
                Return True
            Else
                Return False
            End If


        End If


    End Function

    ''' <summary>
    ''' Returns the scalar event_id for the task. Any exception, including a missing session value,
    ''' yields String.Empty, so callers must treat "" as not found.
    ''' </summary>
    Public Function GetEventIdFromTaskId(ByVal pTaskId As String) As Object
        Dim sql As String
        sql = "SELECT event_id From [event] WHERE task_id = '" & Replace(pTaskId, "'", "''") & "'"
        Try
            Return gf_ExecuteQueryScalar(sql, CType(HttpContext.Current.Session(""), SqlConnection))
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Builds one new Event row from the properties. The pModified arguments are fallbacks used
    ''' only when EventDate or the time strings are absent. Any exception returns False.
    ''' </summary>
    Public Function InsertNewEntry(ByVal pGUID As String, Optional ByVal pModifiedEvent_date As String = Nothing, Optional ByVal pModifiedStart_Datetime As String = Nothing, Optional ByVal pModifiedEnd_Datetime As String = Nothing, Optional ByVal pModifiedStart_time As String = Nothing, Optional ByVal pModifiedEnd_time As String = Nothing, Optional ByVal pModifiedFlag_repeating_event As Int16 = 1111, Optional ByRef pReturnedSavedGuid As Object = "1111", Optional ByRef NewEventID As Int16 = 0) As Boolean

        Dim l_dr_Events As DataRow = _dt_Events.NewRow

        Try

            l_dr_Events("Event_id") = Event_id

            ' The id is written back only when the caller passes a nonzero NewEventID;
            ' UpdateEventDetails passes 1 for this. NewEventID is Int16, so an Event_id above
            ' 32767 throws, and the catch turns that into a False return.
            If NewEventID <> 0 Then
                NewEventID = l_dr_Events("Event_id")
            End If
            l_dr_Events("ol_client_id") = ol_client_id
            l_dr_Events("user_ids") = userid
            l_dr_Events("Project_id") = _ProjectID
            l_dr_Events("name") = Event_Title
            l_dr_Events("Event_Type") = EventType
            If EventDate IsNot Nothing Then
                ' Gives text like the short date of EventDate, a space, then "9:30 PM". If
                ' EventStartTime is not a valid time, only the date and a trailing space are
                ' stored, and the column's type decides how that text is read.
                l_dr_Events("Start_Datetime") = EventDate.Value.ToShortDateString & " " & If(IsDate(EventStartTime), CDate(EventStartTime).ToShortTimeString, "")
            ElseIf pModifiedStart_Datetime IsNot Nothing Then
                l_dr_Events("Start_Datetime") = pModifiedStart_Datetime & " " & If(IsDate(EventStartTime), CDate(EventStartTime).ToShortTimeString, "")
            Else
                l_dr_Events("Start_Datetime") = System.DBNull.Value
            End If

            If (EventDate IsNot Nothing OrElse pModifiedStart_Datetime IsNot Nothing) Then
                ' The test reads "TimeZoneID" but the conversion reads the TimeZoneInfo stored
                ' under "TimeZone", so a session must set both keys together. The entered value is
                ' treated as local to that zone and stored as UTC.
                If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then l_dr_Events("Start_Datetime") = TimeZoneInfo.ConvertTimeToUtc(l_dr_Events("Start_Datetime"), HttpContext.Current.Session("TimeZone"))
            End If


            If EventDate IsNot Nothing Then
                ' An end time earlier than the start means the event runs past midnight. Hours
                ' range from 0 to 23, so the difference, for example 22 - 2 = 20 for 10 PM to 2
                ' AM, floors to 0 when divided by 24. The end therefore always lands one day after
                ' EventDate.
                If EventStartTime IsNot Nothing AndAlso EventEndTime IsNot Nothing AndAlso CDate(EventStartTime) > CDate(EventEndTime) Then
                    Dim _DiffHours = CDate(EventStartTime).Hour - CDate(EventEndTime).Hour
                    _DiffHours = CInt(Math.Floor(_DiffHours / 24))

                    l_dr_Events("end_Datetime") = DateAdd(DateInterval.Day, _DiffHours + 1, _
                        EventDate.Value) & " " & EventEndTime
                Else
                    l_dr_Events("End_Datetime") = EventDate.Value.ToShortDateString & " " & If(IsDate(EventEndTime), CDate(EventEndTime).ToShortTimeString, "")
                End If

            ElseIf pModifiedEnd_Datetime IsNot Nothing Then
                l_dr_Events("End_Datetime") = pModifiedEnd_Datetime & " " & If(IsDate(EventEndTime), CDate(EventEndTime).ToShortTimeString, "")
            Else
                l_dr_Events("End_Datetime") = System.DBNull.Value
            End If

            If (EventDate IsNot Nothing OrElse pModifiedEnd_Datetime IsNot Nothing) Then
                If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then l_dr_Events("End_Datetime") = TimeZoneInfo.ConvertTimeToUtc(l_dr_Events("End_Datetime"), HttpContext.Current.Session("TimeZone"))
            End If


            ' Copied after the UTC step, so event_date holds the converted start, not the date as
            ' entered.
            l_dr_Events("event_date") = l_dr_Events("Start_Datetime")
            ' A blank or whitespace-only start time counts as absent, so pModifiedStart_time or
            ' DBNull is used instead.
            If (If(EventStartTime, "")).Trim <> "" Then
                l_dr_Events("Start_time") = EventStartTime
            ElseIf pModifiedStart_time IsNot Nothing Then
                l_dr_Events("Start_time") = pModifiedStart_time
            Else
                l_dr_Events("Start_time") = System.DBNull.Value
            End If

            If (If(EventEndTime, "")).Trim <> "" Then
                l_dr_Events("End_time") = EventEndTime
            ElseIf pModifiedEnd_time IsNot Nothing Then
                l_dr_Events("End_time") = pModifiedEnd_time
            Else
                l_dr_Events("End_time") = System.DBNull.Value
            End If

            ' With a time zone set, the time columns are re-derived from the converted datetimes
            ' in "hh:mm tt" form, for example "09:30 PM". That keeps Start_time consistent with
            ' Start_Datetime in UTC.
            If Not IsNothing(EventStartTime) AndAlso Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                l_dr_Events("Start_time") = Strings.Format(l_dr_Events("Start_Datetime"), "hh:mm tt")

            End If

            If Not IsNothing(EventEndTime) AndAlso Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                l_dr_Events("End_time") = Strings.Format(l_dr_Events("End_Datetime"), "hh:mm tt")

            End If

            ' CInt(True) is -1 in Visual Basic, so a repeating event stores -1 and a single one 0,
            ' unless the caller passed a flag other than 1111.
            l_dr_Events("flag_repeating_event") = IIf(pModifiedFlag_repeating_event = 1111, CInt(IsEventRepeating), pModifiedFlag_repeating_event)
            l_dr_Events("Duration") = EventHrs
            l_dr_Events("created_by_id") = created_by_id
            l_dr_Events("clc_Project_Name") = ProjectName
            l_dr_Events("clc_Project_Number") = ProjectNumber
            ' Two columns carry the all-day state: flag_all_day_event maps True to 1, and
            ' all_day_event uses Math.Abs to turn Visual Basic's -1 into 1. Both store 0 when
            ' EventAllDay is Nothing.
            l_dr_Events("flag_all_day_event") = If(EventAllDay.GetValueOrDefault(), 1, 0)
            l_dr_Events("all_day_event") = If(EventAllDay.HasValue, Math.Abs(CInt(EventAllDay.Value)), 0)
            l_dr_Events("event_type_id") = Event_Type_ID
            l_dr_Events("description") = EventDescription
            l_dr_Events("flag_progress_done") = flag_progress_done
            l_dr_Events("task_id") = task_id
            ' An unset create_date is sent as DBNull rather than a default date.
            l_dr_Events("create_date") = If(create_date.HasValue, create_date, DBNull.Value)
            l_dr_Events("clc_assigned_user") = clc_assigned_user
            l_dr_Events("clc_assigned_contact") = clc_assigned_contact
            l_dr_Events("clc_eventstatus") = clc_eventstatus
            l_dr_Events("pref_milestone_id") = pref_milestone_id
            l_dr_Events("submittal_id") = submittal_id
            l_dr_Events("rfi_id") = rfi_id
            ' modify_date is only assigned when set, so otherwise the column keeps whatever the
            ' new row holds for it.
            If Not IsNothing(modify_date) Then l_dr_Events("modify_date") = modify_date
            l_dr_Events("clc_flag_outlook") = clc_flag_outlook
            l_dr_Events("GUIDevent_id") = GUIDevent_id


            ' Special field to keep track if the system is suppose to auto convert to from utc to system time. Used only for Cal/Gantt Charts for now
            l_dr_Events("IsUTC") = CInt(True)

            ' Update sends every pending change in _dt_Events, not just this row, using the INSERT
            ' the current builder generated.
            _dt_Events.Rows.Add(l_dr_Events)
            _da_Events.Update(_dt_Events)
            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Adds one Event_Recurrence row with a new GUID and returns that id through pRecurrence_Id.
    ''' When pSaveOnlyIfChanged holds an existing recurrence id, it first compares against that row.
    ''' On return pSaveOnlyIfChanged is "" when saved or when nothing changed, and "Ask" when a
    ''' different pattern would touch Outlook-synced events.
    ''' </summary>
    Public Function InsertRecurrenceEntry(ByVal pPattern As String, _
                 ByVal pFrequency As String, ByVal pPatternType As String, _
                 ByVal pDays_of_week As String, ByVal pQualifier As String, _
                 ByVal pStart_datetime As String, ByVal pStop_datetime As String, _
                 ByVal pRangeType As String, ByVal pNumber_of_occurrences As String, _
                 ByVal pOccurrence_end_by As String, ByRef pRecurrence_Id As String, _
                 Optional ByVal pstart_time As String = "12:00 AM", _
                 Optional ByVal pend_time As String = "12:00 AM", Optional ByVal pDayofMonth As String = "", _
               Optional ByVal pMonthofYear As String = "", Optional ByRef pSaveOnlyIfChanged As String = "") As Boolean

        Dim l_dr_Events As DataRow = _dt_Recurrence.NewRow


        Try
            ' A fresh id on every call, so each saved pattern is a new row even when an older one
            ' exists.
            l_dr_Events("Event_recurrence_id") = System.Guid.NewGuid()

            l_dr_Events("pattern") = pPattern
            l_dr_Events("frequency") = pFrequency
            l_dr_Events("pattern_type") = pPatternType
            l_dr_Events("days_of_week") = pDays_of_week
            l_dr_Events("qualifier") = pQualifier
            l_dr_Events("start_datetime") = pStart_datetime
            l_dr_Events("stop_datetime") = pStop_datetime
            l_dr_Events("range_type") = pRangeType
            l_dr_Events("number_of_occurrences") = pNumber_of_occurrences
            l_dr_Events("occurrence_end_by") = pOccurrence_end_by

            ' Empty strings leave DayofMonth and MonthofYear as DBNull rather than storing "".
            If pDayofMonth <> "" Then l_dr_Events("DayofMonth") = pDayofMonth
            If pMonthofYear <> "" Then l_dr_Events("MonthofYear") = pMonthofYear

            If pSaveOnlyIfChanged <> "" Then
                'Check if user has only modified the single instance of a Recurring Meeting
                'If yes then dont change the recurence range for all the rest meetings
                'If no then change the recurence range for all the rest meetings
                Dim _dt As DataTable
                _dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT * FROM [event_recurrence] WHERE [event_recurrence_id] = '" + Replace(pSaveOnlyIfChanged, "'", "''") + "';")
                If _dt IsNot Nothing AndAlso _dt.Rows.Count > 0 Then
                    Dim SaveAll As Boolean = True
                    Dim _l_dr_Events As DataRow = l_dr_Events
                    ' Starts at index 1, so column 0 is never compared. Values are compared as
                    ' text, and DBNull & "" gives "", so a null and an empty string count as
                    ' equal.
                    For i As Integer = 1 To _l_dr_Events.Table.Columns.Count - 1
                        If (_l_dr_Events(i) & "" <> (_dt.Rows(0)(i) & "")) Then
                            'Current localRow value <> modified value in _dt.Rows(0) for this row to be saved
                            SaveAll = False
                            Exit For
                        End If
                    Next
                    If Not SaveAll Then
                        'Check if Event for the Event_recurrence_id pSaveOnlyIfChanged has been previously synced with Outlook
                        Dim _sql As String = "SELECT COUNT(*) FROM user_sync_event " & _
                            "INNER JOIN event ON user_sync_event.event_id = event.event_id"
                        _sql &= " WHERE event.event_recurrence_id = '" + Replace(pSaveOnlyIfChanged, "'", "''") + "' AND sync_id_outlook IS NOT NULL"
                        _sql = gf_ExecuteQueryScalar(_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        ' The count comes back as text; anything other than "" or "0" means at
                        ' least one event using this recurrence has an Outlook sync id.
                        If _sql & "" <> "" And _sql & "" <> "0" Then
                            pSaveOnlyIfChanged = "Ask"
                            Return False
                        Else
                            pSaveOnlyIfChanged = ""
                        End If
                    Else
                        ' Every compared column matched, so nothing is saved and False is returned
                        ' with pSaveOnlyIfChanged cleared. The caller can tell this from the "Ask"
                        ' case by the returned string.
                        pSaveOnlyIfChanged = ""
                        Return False
                    End If
                End If
            End If

            ' Set before the insert, so if Update throws, the caller gets False but pRecurrence_Id
            ' already holds the id of a row that was never saved.
            pRecurrence_Id = l_dr_Events("Event_recurrence_id").ToString()

            _dt_Recurrence.Rows.Add(l_dr_Events)
            _da_Recurrence.Update(_dt_Recurrence)
            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Tags the event with the recurrence id, loads it, and appends pNo_of_occurrences copies, each
    ''' pDaillyDayFrequency days after the last. With a frequency of 2 and 3 occurrences, copies
    ''' start 2, 4 and 6 days after the original, and their ends move the same way.
    ''' </summary>
    Public Sub GenerateEventOcurrences2(ByVal pEvent_id As Integer, ByVal ls_Recurrence_Id As String, ByVal pNo_of_occurrences As Integer, ByVal pDaillyDayFrequency As Integer, ByVal pRangeType As Integer, ByVal pEvent_StarDateTime As String, ByVal pEvent_EndDateTime As String)
        ' The braces wrap the GUID text in a form SQL Server accepts. This update runs before the
        ' fill, so the loaded row already carries the recurrence id.
        gf_ExecuteQuery(Connection, "update event set event_recurrence_id='{" & Replace(ls_Recurrence_Id, "'", "''") & "}' where event_id=" & pEvent_id & "")

        Dim sql As String = "SELECT * FROM Event WHERE event_id=" & pEvent_id & ""
        Get_EventsTable_Schema(sql)


        Dim pEvent_Start_TempDateTime As String = ""
        Dim pEvent_End_TempDateTime As String = ""
        Select Case pRangeType
            Case OccurrenceType.EndDate
                Dim date_diff As Integer = CInt(System.Math.Round((CDate(pEvent_EndDateTime) - CDate(pEvent_StarDateTime)).Days / pDaillyDayFrequency))
            Case OccurrenceType.EndAfter
            Case OccurrenceType.NoEndDate
        End Select

        For i As Integer = 0 To pNo_of_occurrences - 1
            Dim lDr_Events As DataRow = _dt_Events.NewRow
            ' Each copy starts as a full clone of Rows(0), so _dt_Events must hold the loaded
            ' event as its first row when this loop runs.
            lDr_Events.ItemArray = _dt_Events.Rows(0).ItemArray

            If pEvent_Start_TempDateTime = "" Then
                pEvent_Start_TempDateTime = lDr_Events("start_datetime")
            End If

            lDr_Events("start_datetime") = CDate(pEvent_Start_TempDateTime).AddDays(pDaillyDayFrequency)
            ' The offset is counted from the source row's end each time, hence the (i + 1)
            ' multiplier. The start instead steps from pEvent_Start_TempDateTime, which advances
            ' once per pass.
            lDr_Events("end_datetime") = CDate(lDr_Events("end_datetime")).AddDays(pDaillyDayFrequency * (i + 1))
            lDr_Events("event_date") = lDr_Events("start_datetime")
            lDr_Events("event_recurrence_id") = System.Guid.Parse(ls_Recurrence_Id)
            _dt_Events.Rows.Add(lDr_Events)
            pEvent_Start_TempDateTime = CDate(pEvent_Start_TempDateTime).AddDays(pDaillyDayFrequency)
        Next

        ' All copies are inserted in one Update call through the builder bound in
        ' Get_EventsTable_Schema.
        _da_Events.Update(_dt_Events)

    End Sub

    ''' <summary>
    ''' Edits Rows(0), the row SaveRecord loaded, and writes only properties that are set, with
    ''' exceptions. Guid, Double and Integer are value types, so IsNothing is False for them.
    ''' Project_id, event_type_id, flag_progress_done and clc_flag_outlook are therefore always
    ''' written, even as empty GUIDs or zeros.
    ''' </summary>
    Public Function UpdateExistingEntry(ByVal pGuid As String) As Boolean
        Dim l_dr_Events = _dt_Events.Rows(0)

        Try

            If Not IsNothing(_ProjectID) Then l_dr_Events("Project_id") = _ProjectID
            If Not IsNothing(Event_Title) Then l_dr_Events("name") = Event_Title
            If Not IsNothing(EventDescription) Then l_dr_Events("description") = EventDescription
            If Not IsNothing(EventType) Then l_dr_Events("Event_Type") = EventType
            If Not IsNothing(Event_Type_ID) Then l_dr_Events("event_type_id") = Event_Type_ID
            ' Unlike the other fields, an unset EventDate clears event_date to DBNull instead of
            ' leaving it unchanged.
            If Not IsNothing(EventDate) Then
                l_dr_Events("event_date") = EventDate
            Else
                l_dr_Events("event_date") = System.DBNull.Value
            End If


            If (Not IsNothing(EventDate) AndAlso Not IsNothing(EventStartTime)) Or update_Start_DateTime_Anyways Then
                ' Conversion failures here are swallowed, leaving Start_Datetime as it was, and
                ' the rest of the update continues. IIf evaluates both branches, so the joined
                ' text is built even when only the date is used.
                Try
                    l_dr_Events("Start_Datetime") = IIf(update_Start_DateTime_Anyways, EventDate, EventDate & " " & EventStartTime)
                    If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then l_dr_Events("Start_Datetime") = TimeZoneInfo.ConvertTimeToUtc(l_dr_Events("Start_Datetime"), HttpContext.Current.Session("TimeZone"))

                Catch ex As Exception

                End Try
            End If

            If Not IsNothing(EventDate) AndAlso Not IsNothing(EventEndTime) Then
                Try
                    If EventStartTime IsNot Nothing AndAlso EventEndTime IsNot Nothing AndAlso CDate(EventStartTime) > CDate(EventEndTime) Then
                        Dim _DiffHours = CDate(EventStartTime).Hour - CDate(EventEndTime).Hour
                        _DiffHours = CInt(Math.Floor(_DiffHours / 24))
                        ' Same overnight rule as InsertNewEntry: a start later than the end always
                        ' puts the end one day after EventDate.
                        l_dr_Events("end_Datetime") = DateAdd(DateInterval.Day, _DiffHours + 1, EventDate.Value) & " " & EventEndTime
                    Else
                        l_dr_Events("end_Datetime") = EventDate & " " & EventEndTime
                    End If

                    If Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then l_dr_Events("end_Datetime") = TimeZoneInfo.ConvertTimeToUtc(l_dr_Events("end_Datetime"), HttpContext.Current.Session("TimeZone"))
                Catch ex As Exception

                End Try
            End If

            If Not IsNothing(EventStartTime) Then
                l_dr_Events("Start_time") = EventStartTime
            End If

            If Not IsNothing(EventEndTime) Then
                l_dr_Events("End_time") = EventEndTime
            End If

            ' Here event_date is converted on its own, because this path sets it from EventDate,
            ' not from the converted start.
            If Not IsNothing(EventDate) AndAlso Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                l_dr_Events("event_date") = TimeZoneInfo.ConvertTimeToUtc(l_dr_Events("event_date"), HttpContext.Current.Session("TimeZone"))
            End If

            If Not IsNothing(EventStartTime) AndAlso Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                l_dr_Events("Start_time") = Strings.Format(l_dr_Events("Start_Datetime"), "hh:mm tt")

            End If

            If Not IsNothing(EventEndTime) AndAlso Not String.IsNullOrEmpty(HttpContext.Current.Session("TimeZoneID")) Then
                l_dr_Events("End_time") = Strings.Format(l_dr_Events("End_Datetime"), "hh:mm tt")
            End If

            If Not IsNothing(ProjectName) Then l_dr_Events("clc_Project_Name") = ProjectName
            If Not IsNothing(ProjectNumber) Then l_dr_Events("clc_Project_Number") = ProjectNumber
            ' Zero or negative hours leave Duration unchanged, so an existing duration cannot be
            ' cleared through this path.
            If Not IsNothing(EventHrs) AndAlso EventHrs > 0 Then l_dr_Events("Duration") = EventHrs
            ' The stored create_date passes through AOCulture.gf_ConvertToSystemDate, unlike the
            ' insert path, which stores it as given.
            If Not IsNothing(create_date) AndAlso create_date <> "#12:00:00 AM#" Then l_dr_Events("create_date") = AOCulture.gf_ConvertToSystemDate(create_date.Value)
            If Not IsNothing(clc_assigned_user) Then l_dr_Events("clc_assigned_user") = clc_assigned_user
            If Not IsNothing(clc_assigned_contact) Then l_dr_Events("clc_assigned_contact") = clc_assigned_contact
            If Not IsNothing(clc_eventstatus) Then l_dr_Events("clc_eventstatus") = clc_eventstatus
            If EventAllDay.HasValue Then
                l_dr_Events("flag_all_day_event") = If(EventAllDay.GetValueOrDefault(), 1, 0)
            End If
            If Not IsNothing(flag_progress_done) Then l_dr_Events("flag_progress_done") = _flag_progress_done
            If Not IsNothing(clc_flag_outlook) Then l_dr_Events("clc_flag_outlook") = clc_flag_outlook
            If Not IsNothing(modify_date) Then l_dr_Events("modify_date") = modify_date
            ' CInt(True) stores -1, the same value InsertNewEntry writes.
            l_dr_Events("IsUTC") = CInt(True)
            ' Sends the UPDATE generated from SaveRecord's SELECT by Event_id. A False return
            ' means some step above threw.
            _da_Events.Update(_dt_Events)
            Return True

        Catch ex As Exception
            Return False

        End Try



    End Function

    ''' <summary>
    ''' Removes attendees, the event, then its sync records, reusing one command and parameter.
    ''' There is no transaction, so an exception after the first statement leaves the earlier
    ''' deletions done and returns False.
    ''' </summary>
    Public Function DeleteEntry(ByVal pToDoID As Object) As Boolean
        Try
            Dim Cmd As New SqlClient.SqlCommand("DELETE FROM Event_Attendee WHERE Event_id=@Event_id", _Connection)
            Cmd.Parameters.AddWithValue("@Event_id", pToDoID.ToString)
            Cmd.ExecuteNonQuery()
            Cmd.CommandText = "DELETE FROM Event WHERE Event_id=@Event_id"
            Cmd.ExecuteNonQuery()
            Cmd.CommandText = "DELETE FROM user_sync_event WHERE Event_id=@Event_id"
            Cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes by the Event_id property and ignores whether the delete succeeded.
    ''' </summary>
    Public Sub Delete_Event()

        DeleteEntry(Event_id)

    End Sub



    ''' <summary>
    ''' True when at least one Event row has this id. A query error also returns False, which sends
    ''' SaveRecord down the insert path.
    ''' </summary>
    Public Function CheckExisting(ByVal pToDoID As Object) As Boolean
        Dim l_da_Events As SqlDataAdapter = Nothing
        l_da_Events = New SqlDataAdapter("SELECT * FROM Event WHERE Event_id= @Event_id", _Connection)
        l_da_Events.SelectCommand.Parameters.AddWithValue("@Event_id", pToDoID)
        Dim l_dt_Events As DataTable = New DataTable

        Try
            l_da_Events.Fill(l_dt_Events)
            If l_dt_Events.Rows.Count <= 0 Then
                l_dt_Events = Nothing
                Return False
            Else
                l_dt_Events = Nothing
                Return True

            End If

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' For a whole series, edits the loaded row in place. For a single occurrence, it deletes the
    ''' event and its recurrence row, then inserts a standalone event from the current properties
    ''' with flag_repeating_event 0.
    ''' </summary>
    Private Sub UpdateEventDetails(Optional ByVal pExistingEventID As Object = "", Optional ByVal pSelectedDate As String = "")

        If _IsEventRepeating = True Then
            Dim l_sql As String
            Dim l_RecurrEventOption As Int16
            Dim pNxtEventID As Int16
            If _IsUpdateWholeEventSeries = True Then
                l_RecurrEventOption = 1 ' Series
            Else
                l_RecurrEventOption = 2 ' Occur
            End If

            If l_RecurrEventOption = 1 Then
                UpdateExistingEntry(pExistingEventID)
                Return
                ' Do the Update Existing Event Method. 
                ' eventually we might have to update all the other related rows, so there is room for that
            ElseIf l_RecurrEventOption = 2 Then


                pNxtEventID = 1

                ' The recurrence row is found by joining through the event, so it must be deleted
                ' while the event row still exists. That is why this runs before the event delete.
                l_sql = "Delete event_recurrence From event E INNER JOIN event_recurrence ER " & _
                    "ON E.event_recurrence_id = ER.event_recurrence_id where E.event_id=@Event_id"

                Using Cmd As New SqlCommand(l_sql, Connection)
                    Cmd.Parameters.AddWithValue("@Event_id", pExistingEventID)
                    Cmd.ExecuteNonQuery()

                    l_sql = "Delete From event Where event_id=@Event_id"

                    Cmd.CommandText = l_sql
                    Cmd.ExecuteNonQuery()
                End Using
                ' pSelectedDate only supplies the date strings when EventDate is Nothing, because
                ' InsertNewEntry prefers EventDate. Passing pNxtEventID = 1 makes InsertNewEntry
                ' write the new row's Event_id back into it.
                InsertNewEntry("", pSelectedDate, pSelectedDate, pSelectedDate, Nothing, Nothing, 0, , pNxtEventID)

                l_sql = "UPDATE user_sync_event SET event_id = '" & pNxtEventID & "' WHERE event_id = " & pExistingEventID & ""


            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns the SqlConnection kept in the session under "cnGlobal", or Nothing if the key holds
    ''' nothing. Outside a web request, HttpContext.Current is Nothing and this throws.
    ''' </summary>
    Public Shared Function Connection() As SqlConnection

        Return CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
    End Function

    Public Shared Sub CloseConnection(Optional ByVal pcnSrc As SqlConnection = Nothing)
    End Sub

    ''' <summary>
    ''' Returns a Date when CDate can parse the value in the current culture, and otherwise hands
    ''' back the input unchanged, so callers get either type.
    ''' </summary>
    Public Function CCDatedd(ByVal ndate As Object) As Object
        Dim ci As New System.Globalization.CultureInfo("en-US", True)

        Try
            CCDatedd = CDate(ndate)
        Catch ex As Exception
            CCDatedd = ndate
        End Try

    End Function


End Class

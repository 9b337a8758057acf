Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Lists, filters, adds and deletes calendar events for the contact held in Session("ContactId").
''' On first load it restores the saved grid sort, fills the grid and the filter drop-downs, and
''' caches project and event-type lookup tables in session for the client-side type-ahead boxes
''' wired up in PreRender. Every filter change, page change, sort, add and delete ends in
''' fp_fillgrid, which rebuilds the event query from the current filters, ViewState("OrderBy") and
''' the permission flags in Session("SecContact"). Sorting writes a "column|class|order" string to
''' the user's settings, and fp_getGridSortOrder reads it back on the next first load.
''' </summary>
Public Class Contact_Event
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Scratch SQL text shared by the lookup, filter and add methods. Each one assigns it fresh
    ''' before use, and fp_fillgrid declares its own local of the same name instead.
    ''' </summary>
    Dim ls_sql As String = ""

    Private Sub Contact_Event_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' A session whose stored ID no longer matches the current session ID is treated as
        ' expired. The time-out message is written and Response.End stops the request, so nothing
        ' below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Product flavor and mode are exposed to client script as hidden fields.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Defaults, lookups and the saved sort are set only on the first request. Postbacks keep
        ' the control values and rely on the event handlers to refill the grid.
        If Not IsPostBack Then
            txt_hrs.Text = "1"

            ' The sort order must be restored before the first fill, because fp_fillgrid appends
            ' ViewState("OrderBy") to its query.
            fp_getGridSortOrder()
            ' On this first fill the filter drop-downs are not yet bound, so their selections are
            ' empty and only the default date range applies.
            fp_fillgrid()
            fp_FillEventFilters()

            fp_GetDatForAjaxSearch()
            fp_GetLogedUser()

            'Date & Time Controls
            If (Session("ClientDate") IsNot Nothing) Then
                ' The client's date from session is preferred over the server's date when it is
                ' known.
                date_Entry.Text = CStr(AOCulture.ApplyFormat(CStr(Session("ClientDate")), AOCulture.Format.AODate))
            Else
                date_Entry.Text = CStr(AOCulture.ApplyFormat(CStr(DateTime.Today), AOCulture.Format.AODate))
            End If

            ' set default time as current time
            If (Session("ClientDate") IsNot Nothing) Then
                ' The start time defaults to the client clock when known, else the server time of
                ' day. Both use the 12-hour "hh:mm tt" form that bt_add later passes through
                ' CDate.
                txt_Start.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
            Else
                txt_Start.Text = TimeOfDay.ToString("hh:mm tt")
            End If
            ' create user_object_access record.
            AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Contacts, "Contact_Event", CStr(Session("Contactid")))

        End If

        ' Add date/time formats to date/time controls. 
        AOCulture.gf_AddDateFormatInfo(Me)

        ' The format is stripped from the two filter boxes on every request and reapplied in
        ' PreRender, so handlers that run in between, including fp_fillgrid's Date.TryParse, see
        ' the stripped text.
        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, EventFilter_FromDate, EventFilter_ToDate)


    End Sub

    ''' <summary>
    ''' The Assigned-to box always shows the logged-in user and cannot be edited; bt_add copies its
    ''' text into the new event.
    ''' </summary>
    Private Sub fp_GetLogedUser()

        txt_assignedto.Text = Session("UserName").ToString
        txt_assignedto.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Builds session tables for the type-ahead lists. Each row is a single ID string whose parts
    ''' are joined by " |. ". Project_ajax puts the project number first and Projectname_ajax puts
    ''' the name first, both with the project id in the middle. Both are limited to active projects
    ''' where the current user is an active member. The session keys match the names
    ''' fp_AddAttributes passes to GetItems.
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()

        ls_sql = "SELECT p.project_number + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' + p.project_name as ID From Project "
        ls_sql += " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString & "' "
        ls_sql += " AND pm.flag_active=1 ;"
        Session("Project_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)

        ls_sql = "SELECT p.project_name + ' |. ' + CAST(p.project_id AS VARCHAR(100)) + ' |. ' + p.project_number as ID From Project "
        ls_sql += " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString & "' "
        ls_sql += " AND pm.flag_active=1 ;"
        Session("Projectname_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)

        ' Event types arrive in sort_order as "name |. id". When no type id is posted, bt_add
        ' takes the first row and keeps the text after the last space, so "Meeting |. <id>" yields
        ' "<id>".
        ls_sql = "SELECT name + ' |. ' + CAST(event_type_id AS VARCHAR(100)) as ID FROM event_type order by sort_order;"
        Session("dt_eventtype") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)

    End Sub

    ''' <summary>
    ''' Binds the type, assigned-user and project filter drop-downs. Each gets a blank first item,
    ''' and fp_fillgrid treats a blank value as no filter.
    ''' </summary>
    Private Sub fp_FillEventFilters()
        ls_sql = "SELECT name, event_type_id FROM event_type order by sort_order;"
        Session("dt_typefilter") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)

        dd_typefilter.DataSource = CType(Session("dt_typefilter"), DataTable)
        dd_typefilter.DataValueField = "event_type_id"
        dd_typefilter.DataTextField = "name"
        dd_typefilter.DataBind()
        dd_typefilter.Items.Insert(CInt("0"), "")


        If Session("ContactId") IsNot Nothing Then

            ' Projects whose contact_id is this contact, formatted as "number:name |. " with
            ' nothing after the separator, are kept under Projectfilter_ajax.
            ls_sql = "SELECT project_number  + ':' + project_name + ' |. ' + '' as ID From Project "
            ls_sql += "WHERE contact_id='" & Session("ContactId").ToString & "';"
            Session("Projectfilter_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)

            ' Lists every user who is an attendee on any event, not only on this contact's events.
            ' The values are user ids, which fp_fillgrid matches against EA.user_id.
            ls_sql = " SELECT DISTINCT C.contact_name,EA2.user_id FROM	contact C,	[user_table] U, event_attendee EA2 WHERE C.contact_id = U.contact_id AND EA2.user_id = U.user_id ORDER BY C.contact_name ASC ;"
            Session("dd_Assigned") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)
            dd_Assigned.DataSource = CType(Session("dd_Assigned"), DataTable)
            dd_Assigned.DataValueField = "user_id"
            dd_Assigned.DataTextField = "contact_name"
            dd_Assigned.DataBind()
            dd_Assigned.Items.Insert(CInt("0"), "")


            ' Only projects of events where this contact is an attendee are listed. The not-null
            ' test drops events without a project, which the LEFT JOIN would otherwise return as
            ' blank rows.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project,P.project_id  FROM  [event] E LEFT JOIN  event_attendee EA 	" & _
                    "ON E.event_id = EA.event_id	LEFT JOIN project P ON E.project_id = P.project_id " & _
                     "WHERE EA.contact_id= '" & Session("ContactId").ToString & "'  AND P.Project_ID is not null"
            dd_Events_projectfilter.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Events_projectfilter.DataValueField = "project_id"
            dd_Events_projectfilter.DataTextField = "project"
            dd_Events_projectfilter.DataBind()
            dd_Events_projectfilter.Items.Insert(CInt("0"), "")

        End If

    End Sub

    ''' <summary>
    ''' PreRender runs after all postback handlers, so the date format and the client attributes are
    ''' applied to whatever the handlers left in the controls.
    ''' </summary>
    Private Sub Contact_Event_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, EventFilter_FromDate, EventFilter_ToDate)
        fp_AddAttributes()
    End Sub

    Protected Sub bt_add_Click(sender As Object, e As EventArgs) Handles bt_add.Click


        ' For the Basic flavor the type text is compared in upper case, so "rfi" is blocked as
        ' well; the alert is shown and nothing is saved.
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
            If (txt_Type.Text.ToUpper() = "SUBMITTAL" OrElse txt_Type.Text.ToUpper() = "RFI") Then
                Alert.Show("You cannot add \'Submittals\' and RFI\'s in the Basic version.")
                Exit Sub
            End If
        End If

        ' If any of the four required boxes is empty, nothing is saved and the client validation()
        ' function is run instead.
        If (date_Entry.Text = "") Or (txt_Start.Text = "") Or (txt_hrs.Text = "") Or (txt_Type.Text = "") Then
            ScriptManager.RegisterClientScriptBlock(Me, Me.GetType() _
            , key:="", script:="javascript: validation();" _
            , addScriptTags:=True)
        Else
            ' Create an Event record 
            If Session("ContactId") IsNot Nothing Then
                Dim oClsEvent As New clsEvents
                ' Only the text before the first space of Hidden_project is kept. It must parse as
                ' a GUID below, and an empty value leaves ProjectID unset.
                Dim ls_projectID As String = Hidden_project.Value.Split(" ")(0)
                Dim ls_EventTypeID As String = Hidden_Type.Value

                ' Event_id is set to the current highest event_id, or to 1 when the scalar comes
                ' back empty. The id actually stored is read back after the save through
                ' GUIDevent_id, not taken from this value.
                ls_sql = "Select Max(event_id) as maxeventid from event"
                Dim ls_maxeventid As String = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
                Dim ln_NewEVentId As Integer = 1

                Dim lb_success As Boolean = False

                With oClsEvent

                    If ls_maxeventid <> "" Then
                        .Event_id = CInt(ls_maxeventid)
                    Else
                        .Event_id = ln_NewEVentId
                    End If

                    .userid = Guid.Parse(CStr(Session("gs_user_id")))
                    .created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
                    .ol_client_id = CInt(Session("gs_ol_client").ToString)
                    .EventDate = AOCulture.gf_ConvertToSystemDate(date_Entry.Text.Trim)
                    ' The placeholder "Hrs" or a blank box counts as 0 hours. Any other text goes
                    ' through CDbl, so a non-numeric entry throws.
                    .EventHrs = CDbl(IIf((txt_hrs.Text.Trim = "Hrs" Or txt_hrs.Text.Trim = ""), 0, txt_hrs.Text.Trim))
                    ' The placeholder "Type" falls back to "Appointment". To Do and Milestone, in
                    ' any case, start with status Pending; other types set no status here.
                    If (Not txt_Type.Text.Trim = "Type") Then
                        .EventType = txt_Type.Text.Trim
                        If txt_Type.Text.Trim.ToUpper = "TO DO" Or txt_Type.Text.Trim.ToUpper = "MILESTONE" Then
                            .clc_eventstatus = "Pending"
                        End If
                    Else
                        .EventType = "Appointment"
                    End If
                    ' StartDate and EventDate both come from the same date box.
                    .StartDate = AOCulture.gf_ConvertToSystemDate(date_Entry.Text.Trim)
                    .EventStartTime = txt_Start.Text.Trim
                    ' The end time is the start time moved forward by the hours. For example,
                    ' "09:00 AM" with 1.5 hours gives 10:30 AM. A start text that CDate cannot
                    ' read throws here.
                    .EventEndTime = CStr(CDate(.EventStartTime).AddHours(.EventHrs))
                    .ProjectName = txt_Proj_Name.Text.Trim
                    .ProjectNumber = txt_project.Text.Trim
                    .clc_assigned_user = txt_assignedto.Text.Trim

                    If ls_projectID IsNot Nothing AndAlso (ls_projectID <> "") Then
                        .ProjectID = Guid.Parse(ls_projectID)
                    End If

                    ' The posted type id wins. Otherwise the first event type in dt_eventtype, the
                    ' one with the lowest sort_order, is used. If neither exists, Event_Type_ID
                    ' stays unset.
                    If ls_EventTypeID IsNot Nothing AndAlso (ls_EventTypeID <> "") Then
                        .Event_Type_ID = Guid.Parse(ls_EventTypeID)
                    ElseIf Session("dt_eventtype") IsNot Nothing Then
                        Dim dt As DataTable = CType(Session("dt_eventtype"), DataTable)
                        .Event_Type_ID = Guid.Parse(dt(0)(0).ToString.Split(" ").Last())
                    End If

                    ' create_date is taken in UTC, while modify_date uses server local time.
                    .create_date = (DateTime.UtcNow)
                    .modify_date = (DateTime.Now)
                    .Event_Title = txt_title.Text
                    .EventAllDay = False
                    ' The fresh GUID is the handle used after the save to find the event_id the
                    ' database assigned.
                    oClsEvent.GUIDevent_id = (Guid.NewGuid())
                    If .SaveRecord("", "") Then
                        lb_success = True
                    Else
                        lb_success = False
                    End If


                End With


                Dim oattendee As New clsEvent_Attendees
                Dim lnEventid As Integer
                ' Attendees are added only after a successful save. The creating user is added
                ' first as a "Team" attendee, then the page's contact unless that contact is the
                ' logged-in user.
                If lb_success Then
                    ' The event is looked up by its GUID to get the event_id that the attendee
                    ' rows must reference.
                    ls_sql = "select event_id from event where GUIDevent_id = '" & oClsEvent.GUIDevent_id.ToString & "';"
                    lnEventid = CInt(gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal")))
                    lnEventid = lnEventid

                oattendee.Event_id_Attendee = lnEventid
                oattendee.user_id_Attendee = CStr(HttpContext.Current.Session("gs_user_id"))
                oattendee.clc_user_name_Attendee = CStr(HttpContext.Current.Session("UserName"))
                oattendee.ol_client_id_Attendee = Session("gs_ol_client").ToString
                oattendee.Insert_AssignProjectContactstoAsAttendee("Team")

                ' Appending "" turns a null scalar into an empty string. A contact with no linked
                ' user therefore never matches the current user's id and is added as an attendee.
                Dim ls_AssignedToUserId As String = gf_ExecuteQueryScalar("SELECT User_ID From Contact WHERE Contact_ID='" & Session("ContactId").ToString & "';", HttpContext.Current.Session("cnGlobal")) & ""
                If HttpContext.Current.Session("gs_user_id").ToString <> ls_AssignedToUserId Then
                    Dim oattendee2 As New clsEvent_Attendees
                    oattendee2.Event_id_Attendee = lnEventid
                    oattendee2.contact_id_Attendee = Session("ContactId").ToString
                    ' The attendee's display name is the contact's name, with the same
                    ' null-to-empty handling.
                    oattendee2.clc_user_name_Attendee = gf_ExecuteQueryScalar("SELECT Contact_Name FROM Contact WHERE Contact_ID='" & Session("ContactId").ToString & "'", Session("cnGlobal")) & ""
                    oattendee2.Insert_AssignProjectContactstoAsAttendee("")
                End If
                End If

                ' The grid and filters are rebuilt so the new event shows. The title and project
                ' boxes are cleared, while date, start, hours and type keep their values for the
                ' next entry.
                fp_fillgrid()
                fp_FillEventFilters()
                txt_title.Text = ""
                txt_Proj_Name.Text = ""
                txt_project.Text = ""
                Hidden_project.Value = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the event query for the current contact: rows where the contact is an attendee, or
    ''' where the contact's linked user is. It then narrows them by date range, assigned user,
    ''' project, type and the access flag, and orders them by ViewState("OrderBy"). Nothing is bound
    ''' when Session("ContactId") is missing.
    ''' </summary>
    Private Sub fp_fillgrid()

        Dim ls_sql As String = ""


        If Session("ContactId") IsNot Nothing Then

            Dim lsUserId As String = ""

            lsUserId = gf_ExecuteQueryScalar("SELECT User_id FROM Contact WHERE Contact_ID='" & Session("ContactId").ToString & "'", Session("cnGlobal")) & ""

            ls_sql = "SELECT  E.Event_id, E.event_date  as [Date], E.start_datetime, E.duration, E.name as Title, "
            ls_sql += "P.project_number, P.project_name,"
            ls_sql += "C.Contact_Name as assigned_to,	E.event_type as Type , E.clc_eventstatus as status 	FROM  [event] E "
            ls_sql += "LEFT JOIN  event_attendee EA 	ON E.event_id = EA.event_id	LEFT JOIN project P "
            ls_sql += "ON E.project_id = P.project_id "
            ' The assigned_to column shows the contact linked to the event's creator, not the
            ' attendee.
            ls_sql += "LEFT JOIN Contact C ON C.User_id=E.Created_by_id "
            ' A contact with no linked user matches on contact_id alone; otherwise rows for the
            ' linked user qualify too.
            If (lsUserId.Trim = "") Then
                ls_sql += "WHERE EA.contact_id ='" & Session("ContactId").ToString & "'"
            Else
                ls_sql += "WHERE (EA.contact_id ='" & Session("ContactId").ToString & "'  OR EA.User_id='" & lsUserId & "')"
            End If

            ' A missing or unparseable from date becomes 200 years before today. A missing to date
            ' becomes 100 years ahead, and an unparseable one becomes 500 years before
            ' DateTime.MaxValue (year 9499), so a blank bound never narrows the range.
            Dim dtfromdate As Date
            Dim dtDodate As Date
            If Not String.IsNullOrEmpty(EventFilter_FromDate.Text) Then
                If (Date.TryParse(EventFilter_FromDate.Text, dtfromdate) = False) Then
                    dtfromdate = (DateTime.Now.AddYears(-200)).Date
                End If
            Else
                dtfromdate = (DateTime.Now.AddYears(-200)).Date
            End If

            If Not String.IsNullOrEmpty(EventFilter_ToDate.Text) Then
                If (Date.TryParse(EventFilter_ToDate.Text, dtDodate) = False) Then
                    dtDodate = (DateTime.MaxValue.AddYears(-500)).Date

                End If
            Else
                dtDodate = (DateTime.Now.AddYears(100)).Date
            End If

            ' The yyyyMMdd format with the invariant culture gives an eight-digit, year-first
            ' string. SQL Server reads it the same way whatever the session's date settings.
            ' BETWEEN includes both ends.
            ls_sql += " AND E.event_date BETWEEN '" & dtfromdate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & dtDodate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "'"

            ' type filter Assigned to filter 
            If dd_Assigned.SelectedItem IsNot Nothing Then
                If (dd_Assigned.SelectedItem.Value.Trim <> "") Then
                    ' Single quotes in the selected value are doubled before it goes into the
                    ' quoted SQL literal.
                    ls_sql += " AND	EA.user_id = '" & dd_Assigned.SelectedItem.Value.Replace("'", "''") & "' "
                End If
            End If

            If dd_Events_projectfilter.SelectedValue <> "" Then
                ls_sql += " AND P.project_id = '" & dd_Events_projectfilter.SelectedValue.Replace("'", "''") & "' "
            End If

            If dd_typefilter.SelectedValue <> "" Then
                ls_sql += " AND E.event_type_id = '" & dd_typefilter.SelectedValue.Replace("'", "''") & "' "
            End If

            ' check access 
            If Session("SecContact")(33).ToString <> "1" Then
                ' Unless flag 33 in Session("SecContact") is "1", only events where the logged-in
                ' user is an attendee remain.
                ls_sql += " AND EA.user_id = '" & Session("gs_user_id").ToString & "'"
            End If

            If Me.ViewState("OrderBy") IsNot Nothing Then
                ' OrderBy is set by the sort handler or restored from settings, for example
                ' "event_date" or "Title DESC".
                ls_sql += " ORDER BY  " & Me.ViewState("OrderBy") & ""
            End If
            Session("strSQL") = ls_sql

            grid_event.DataSource = Nothing

            ' The test reads Session("TimeZoneID"), while the conversion uses Session("TimeZone").
            ' Each row's Date and start_datetime are read as UTC and shifted to that zone, and the
            ' start is added as "hh:mm tt" text in a new Start_time column.
            If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
                ' The current page index is passed so that gf_GetDataTable returns the rows for
                ' the page being shown.
                Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, grid_event.PageIndex, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)
                dt.Columns.Add("Start_time")
                For irow As Integer = 0 To dt.Rows.Count - 1
                    dt.Rows(irow)("Date") = TimeZoneInfo.ConvertTimeFromUtc(CDate(dt.Rows(irow)("Date")), Session("TimeZone"))
                    dt.Rows(irow)("Start_time") = Convert.ToDateTime(TimeZoneInfo.ConvertTimeFromUtc(CDate(dt.Rows(irow)("start_datetime")), Session("TimeZone"))).ToString("hh:mm tt")
                Next
                grid_event.DataSource = dt
            Else
                grid_event.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, grid_event.PageIndex, Obj_PageCntrl:=AOPageControl, MaximumRecord:=CInt(Session("MaximumRecords")), cache:=True)
            End If
            grid_event.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' The three type-ahead boxes clear any text containing "[" and then call GetItems with the
    ''' session key of their lookup table. Browser autocomplete is turned off on them, and clicks on
    ''' the entry boxes run changeColor.
    ''' </summary>
    Private Sub fp_AddAttributes()

        txt_project.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax',false)")
        txt_project.Attributes.Add("autocomplete", "off")
        txt_project.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax',false);")

        txt_Proj_Name.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax',false)")
        txt_Proj_Name.Attributes.Add("autocomplete", "off")
        txt_Proj_Name.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax',false)")

        txt_Type.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'dt_eventtype',false)")
        txt_Type.Attributes.Add("autocomplete", "off")
        txt_Type.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'dt_eventtype',false)")

        txt_hrs.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_Type.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_project.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_Proj_Name.Attributes.Add("onclick", "javascript:changeColor(this);")

        ' Both links replace the parent window's location. The New link passes the current contact
        ' id as ContactAttendee.
        lnk_list.Attributes.Add("OnClick", "javascript: parent.window.location = '../Cal/EventList.aspx?Page=Calendar'")
        lnk_New.Attributes.Add("OnClick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&ContactAttendee=" & Session("ContactId") & "'")
    End Sub

    ''' <summary>
    ''' Paging only stores the new index and refills; fp_fillgrid passes PageIndex on to
    ''' gf_GetDataTable.
    ''' </summary>
    Private Sub grid_event_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grid_event.PageIndexChanging
        grid_event.PageIndex = e.NewPageIndex
        fp_fillgrid()
    End Sub

    Protected Sub grid_event_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_event.RowCommand
        ' Command Name DeleteEvent (Mono's GridView takes a "Delete" command's argument for a row index)
        If e.CommandName = "DeleteEvent" Then
            ' Deleting needs flags 31 and 32 both set to "1". This repeats on the server the check
            ' that RowDataBound applies to the button's client click.
            If Not (Session("SecContact")(31).ToString = "1" _
            And Session("SecContact")(32).ToString = "1") Then
                Exit Sub
            End If
            ' The command argument is used directly as the event_id, and a non-numeric argument
            ' makes CInt throw.
            Dim ln_index As Integer = CInt(e.CommandArgument)
            Dim ln_EventID As Integer = ln_index
            Dim oEventDelet As New clsEvents
            oEventDelet.Event_id = ln_EventID
            oEventDelet.Delete_Event()
            fp_fillgrid()
        End If

    End Sub

    Private Sub grid_event_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grid_event.RowDataBound

        'Foreach column, apply tooltip depending on sortexpression value
        If e.Row.RowType = DataControlRowType.Header Then
            ' Every header cell gets "Sort by <header text>" as its tooltip.
            For iColumn As Integer = 0 To grid_event.Columns.Count - 1
                e.Row.Cells(iColumn).ToolTip = "Sort by " & Me.grid_event.Columns(iColumn).HeaderText
            Next
        End If

        ' Each row that reaches this block must contain both cmd_delete and cmd_editEvent, because
        ' the CType results are used without a null check.
        If Not (e.Row.RowType = DataControlRowType.Footer _
            Or e.Row.RowType = DataControlRowType.Header _
            Or e.Row.RowType = DataControlRowType.Pager) Then

            'Delete
            If Session("SecContact")(31).ToString = "1" _
            And Session("SecContact")(32).ToString = "1" Then
                ' With both delete flags set, the confirm dialog lets the postback through only on
                ' OK. Without them, ShowSecurityMessage runs and "return false" blocks the
                ' postback.
                CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current event?');")
            Else
                CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Calendar');return false;")
            End If


            ' The edit link reads the event id from the text of cell 1, so that column must stay
            ' second and show the raw id.
            CType(e.Row.FindControl("cmd_editEvent"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", _
               "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & CStr(e.Row.Cells(1).Text()) & "'; return false;")

        End If

    End Sub

    ''' <summary>
    ''' Left empty; rows are removed through the DeleteEvent command in RowCommand.
    ''' </summary>
    Private Sub grid_event_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grid_event.RowDeleting

    End Sub
    ''' <summary>
    ''' Works out the new ORDER BY in two passes, saves it to the user's settings and refills the
    ''' grid.
    ''' </summary>
    Private Sub grid_event_Sorting(sender As Object, e As GridViewSortEventArgs) Handles grid_event.Sorting
        Dim ls_Attrib As String
        Dim ln_iColumn As Integer
        Dim ls_UserSecValue As String
        Dim ls_UserPath As String
        Dim ls_LastSortString As String

        ' First pass: clicking the same field as last time flips between ASC and DESC, while a
        ' newly clicked field starts with DESC.
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        ' Second pass, from column 1 on, so column 0's style never changes. The clicked column's
        ' header class sets the final order and overrides the first pass: NoSort or ASC becomes
        ' DESC, and DESC becomes ASC. All other sortable columns reset to NoSort. For example,
        ' clicking a column shown as gridHeaderSortDESC gives "<expr> ASC".
        For ln_iColumn = 1 To Me.grid_event.Columns.Count - 1
            If Me.grid_event.Columns(ln_iColumn).SortExpression <> "" Then
                If e.SortExpression = Me.grid_event.Columns(ln_iColumn).SortExpression Then
                    If Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_Attrib = CStr(ln_iColumn) & "|gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_Attrib = CStr(ln_iColumn) & "|gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderSortASC"
                        ls_Attrib = CStr(ln_iColumn) & "|gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    Else
                        ' An unrecognised class resets the column to NoSort, keeps the first-pass
                        ' order and leaves ls_Attrib unset.
                        Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else 'sortexpression doesn't match this column
                    Me.grid_event.Columns(ln_iColumn).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ls_UserSecValue = ""
        ' The settings path is per user. The saved value is "index|class|order", for example
        ' "4|gridHeaderSortDESC|Title DESC". When ls_Attrib is unset, the string starts with "|".
        ls_UserPath = "ContactEventSortOrder|" & Session("gs_user_Id").ToString
        ls_LastSortString = ls_Attrib & "|" & ViewState("OrderBy")

        gf_WriteSettings(ls_UserSecValue, ls_UserPath, ls_LastSortString)

        'refresh grid
        fp_fillgrid()
    End Sub

    ''' <summary>
    ''' All five filter controls share this handler, so any change refills the grid using the
    ''' current values of every filter.
    ''' </summary>
    Protected Sub EventFilter_FromDate_TextChanged(sender As Object, e As EventArgs) Handles EventFilter_FromDate.TextChanged, EventFilter_ToDate.TextChanged, dd_Events_projectfilter.SelectedIndexChanged, dd_Assigned.SelectedIndexChanged, dd_typefilter.SelectedIndexChanged
        fp_fillgrid()
    End Sub

    ''' <summary>
    ''' Only the two date boxes are cleared; the drop-down filters keep their selections.
    ''' </summary>
    Protected Sub clr_filter_Click(sender As Object, e As ImageClickEventArgs) Handles clr_filter.Click
        EventFilter_FromDate.Text = ""
        EventFilter_ToDate.Text = ""
        fp_fillgrid()
    End Sub

    ''' <summary>
    ''' Restores the saved sort. An empty setting gives "event_date" with SQL's default ascending
    ''' order. Otherwise part 2 becomes the ORDER BY, part 0 is the column index and part 1 is that
    ''' column's header class.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim lsUserSecValue As String = ""
            Dim lsUserPath As String = "ContactEventSortOrder|" + Session("gs_user_Id")
            Dim ls_LastSortString As String
            Dim ls_gridColumn As Integer

            'Sort order (string: userheader|userclasses|userorderby
            ls_LastSortString = gf_GetSettings(lsUserSecValue, lsUserPath, "", "String")

            If ls_LastSortString = "" Then
                Me.ViewState("OrderBy") = "event_date"
            Else
                ' OrderBy is set before the index is parsed. A saved string with an empty or bad
                ' index still restores the order, and the resulting exception is swallowed by the
                ' empty Catch, leaving the header styles unchanged.
                Me.ViewState("OrderBy") = ls_LastSortString.Split("|")(2)
                ls_gridColumn = CInt(ls_LastSortString.Split("|")(0))
                Me.grid_event.Columns(ls_gridColumn).HeaderStyle.CssClass = ls_LastSortString.Split("|")(1)
            End If

        Catch ex As Exception
        Finally

        End Try
    End Sub
End Class

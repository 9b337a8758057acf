Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture
Partial Public Class ProjectEvents
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") must equal the current SessionID; on a mismatch the time-out text is
        ' written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            If Not Page.IsPostBack Then
                ' The Calendar security string is cached in session. DeleteCommand and
                ' ItemDataBound read single characters from it by position, where "0" blocks an
                ' action.
                Session("CalenderSec") = gf_getSecurity(Security.SecModules.Calendar)
                ' The rows-per-page setting is stored per user, keyed by the grid ID and the user
                ' id. When nothing is saved yet, "25" is used.
                Dim ls_dt_id As String = "PROJECT_EVENTS_" + grid_event.ID + "_" & Session("gs_user_Id")
                ddlrowsno.SelectedValue = gf_GetSettings("", ls_dt_id, "25", "String")
                Dim ls_projectID As String = Session("pid").ToString()
                ' The filter dropdowns are filled before bindGrid because bindGrid reads their
                ' selections. fp_getGridSortOrder must also run first, since the
                ' ViewState("sortBy") it sets becomes the query's ORDER BY.
                Fill_dropdownListType()
                Fill_dropdownFilterAssignedContacts()
                Fill_dropdownFilterAssignedUsers()
                Fill_dropdownFilterStatus()
                fp_getGridSortOrder()
                bindGrid()
                If Session("ClientDate") IsNot Nothing Then
                    ' The entry date defaults to the client date kept in session, or to the server
                    ' date when there is none.
                    txt_date_Entry.Text = Session("ClientDate").Date
                Else
                    txt_date_Entry.Text = DateTime.Now.Date
                End If
                If Session("ClientDate") IsNot Nothing Then
                    ' "hh:mm tt" gives a 12-hour time with AM/PM, such as "02:30 PM".
                    txt_Start.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                Else
                    txt_Start.Text = TimeOfDay.ToString("hh:mm tt")
                End If
                Dim sb_query As String = ""

                ' Each ID value combines the contact name, the " |. " separator and the contact
                ' id. The table is stored under the session key that the client-side GetItems
                ' calls in fp_AddAttributes name, and it feeds the contact name autocomplete.
                sb_query = "SELECT contact_name + ' |. ' +  CAST(PC.contact_id AS VARCHAR(100))  as ID,C.Contact_Name  From project_contact PC inner join contact C on PC.contact_id=C.contact_id WHERE PC.project_id='" + ls_projectID + "';"

                Session("ProjectEvent_ContactName_ajax") = gf_GetDataTable(Session("cnGlobal"), sb_query, 0, 4, Session("MaximumRecords"), True)

                Dim dt As DataTable
                ' The project's default contact prefills the contact box. Its id goes into the
                ' hidden field, which bt_add_Click later uses as the contact attendee.
                sb_query = "SELECT TOP(1) contact_name, PC.contact_id FROM contact C INNER JOIN project_contact PC ON C.contact_id = PC.contact_id WHERE PC.project_id = '" & Session("pid") & "' AND PC.is_default = 1;"

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sb_query)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Me.txtcontactname.Text = dt.Rows(0).Item("contact_name")

                        Me.Hiddencontactname.Value = dt.Rows(0).Item("contact_id").ToString
                    End If
                End If
                ' The assigned-to box shows the logged-in user's name and is read-only, so events
                ' added here are assigned to the current user.
                sb_query = "SELECT clc_user_name FROM user_table where user_id='" + Session("gs_user_id").ToString + "';"
                txt_assignedto.Text = gf_ExecuteQueryScalar(sb_query, HttpContext.Current.Session("cnGlobal"))

                txt_assignedto.ReadOnly = True

            End If

            If Not Page.IsPostBack Then
                ' The page view is recorded once per first load, not on postbacks.
                gf_SaveUserPageView(Me, Security.SecModules.Projects, "ProjectEvents", Session("pid"))
            End If

        Catch ex As Exception

        End Try
        ' This sits outside the Try, so the date format info is added on every request, even when
        ' setup above failed.
        gf_AddDateFormatInfo(Me)
    End Sub
    'Function To bind Grid 
    Protected Sub bindGrid()
        Try

            ' The page size follows the rows-per-page dropdown, so that dropdown must hold a
            ' numeric value before binding.
            grid_event.PageSize = ddlrowsno.SelectedValue
            Dim ls_project As String = Session("pid").ToString()

            ' The derived table UC reduces each event's attendees to one username and one
            ' contactname. The later LEFT JOIN to event_attendee can repeat an event once per
            ' attendee, and DISTINCT collapses those rows again.
            Dim ls_query As String = "SELECT DISTINCT E.start_datetime as start_datetime, E.event_id,E.created_by_id,event_date,duration,E.end_datetime as endDateTime,"
            ls_query += " E.clc_duration,E.name, UC.contactname AS clc_assigned_contact, uc.username AS clc_assigned_user,E.event_type_id,E.event_type,E.clc_eventstatus "
            ls_query += " FROM [event] E LEFT JOIN ("
            ls_query += " SELECT a.event_id,a.username,b.contactname FROM ("
            ls_query += " (SELECT a.event_id, "
            ' With no user attendees the result is '[None]', with one it is that name, and with
            ' two or more it is '[Multiple]'. For example, an event with two user attendees lists
            ' '[Multiple]'.
            ls_query += " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS username"
            ls_query += " FROM event_attendee a LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT "
            ls_query += " NULL GROUP BY event_id) b"
            ls_query += " ON a.event_id = b.event_id"
            ls_query += " GROUP BY a.event_id) a"
            ls_query += " INNER JOIN "
            ls_query += " (SELECT a.event_id,"
            ls_query += " CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS contactname"
            ls_query += " FROM event_attendee a LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE contact_id IS "
            ls_query += " NOT NULL GROUP BY event_id) b"
            ls_query += " ON a.event_id = b.event_id"
            ls_query += " GROUP BY a.event_id) b"
            ls_query += " ON a.event_id = b.event_id)"
            ls_query += " ) UC ON E.event_id=UC.event_id"
            ' EA is joined so the user and contact filters below match an event when any one of
            ' its attendees matches.
            ls_query += " LEFT JOIN event_attendee EA ON E.event_id = EA.event_id "
            ls_query += " LEFT JOIN project P ON E.project_id = P.project_id "
            ' Rows are limited to the session's client and to the current project.
            ls_query += " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString() & "'"
            ls_query += " AND E.project_id="
            ls_query += "'" & ls_project & "'"
            ' Date filtering applies only when both boxes are filled; a single date is ignored.
            ' The dates are sent as unpadded year/month/day strings.
            If EventFilter_FromDate.Text <> String.Empty AndAlso EventFilter_ToDate.Text <> String.Empty Then
                Dim dt As Date = gf_ConvertToSystemDate(EventFilter_FromDate.Text)
                Dim stfromdate As String = Year(dt) & "/" & Month(dt) & "/" & Day(dt)
                Dim todate As Date = gf_ConvertToSystemDate(EventFilter_ToDate.Text)
                Dim sttodate As String = Year(todate) & "/" & Month(todate) & "/" & Day(todate)
                ' DATEADD(D, 0, DATEDIFF(D, 0, x)) strips the time of day. An event at any hour on
                ' the To date is therefore still inside the range.
                ls_query += " AND DATEADD(D, 0, DATEDIFF(D, 0, E.event_date)) BETWEEN '" + stfromdate + "' AND '" + sttodate + "'"
            End If
            ' A DropDownList's Text is its selected value, and the blank first item has an empty
            ' value, so the blank item means "no filter". Single quotes are doubled before the
            ' value is placed in the SQL literal.
            If ddl_FilterAssignedUser.Text <> "" Then
                ls_query += " AND EA.user_id = '" + ddl_FilterAssignedUser.SelectedItem.Value.Replace("'", "''") + "'"
            End If
            If ddl_FilterAssignedContact.Text <> "" Then
                ls_query += " and EA.contact_id = '" + ddl_FilterAssignedContact.SelectedItem.Value.Replace("'", "''") + "'"
            End If
            If dd_typefilter.Text <> "" Then
                ls_query += " AND E.event_type_id = '" + dd_typefilter.SelectedItem.Value.Replace("'", "''") + "'"
            End If
            If dd_Statusfilter.Text <> "" Then
                ' Status is matched by item text. This equals the value because
                ' Fill_dropdownFilterStatus binds both text and value to clc_eventstatus.
                ls_query += " AND E.clc_eventstatus = '" + dd_Statusfilter.SelectedItem.Text.Replace("'", "''") + "'"
            End If
            ' sortBy is a SQL fragment set by fp_getGridSortOrder or fp_Sort, such as
            ' "E.start_datetime" or an expression followed by ASC or DESC.
            If Not ViewState("sortBy") Is Nothing Then
                ls_query += " ORDER BY  " & ViewState("sortBy") & ""
            End If

            ' When a time zone id is in session, the UTC values are shifted to
            ' Session("TimeZone"). Two string columns are added holding the 12-hour start and end
            ' times. event_date is overwritten in place, so the grid shows local dates.
            If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
                Dim dt As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_query)
                dt.Columns.Add("start_datetime_timeonly")
                dt.Columns.Add("end_datetime")
                For i As Integer = 0 To dt.Rows.Count - 1
                    dt.Rows(i)("event_date") = TimeZoneInfo.ConvertTimeFromUtc(dt.Rows(i)("event_date"), Session("TimeZone"))
                    dt.Rows(i)("start_datetime_timeonly") = Convert.ToDateTime(TimeZoneInfo.ConvertTimeFromUtc(dt.Rows(i)("start_datetime"), Session("TimeZone"))).ToString("hh:mm tt")
                    dt.Rows(i)("end_datetime") = Convert.ToDateTime(TimeZoneInfo.ConvertTimeFromUtc(dt.Rows(i)("endDatetime"), Session("TimeZone"))).ToString("hh:mm tt")


                Next
                grid_event.DataSource = dt
            Else
                grid_event.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_query)
            End If

            grid_event.DataBind()

        Catch ex As Exception
            ' On failure the grid steps back one page and binds again before rethrowing. A
            ' DataGrid refuses a CurrentPageIndex past its last page, which happens, for example,
            ' after deleting the only row on the final page.
            grid_event.CurrentPageIndex = grid_event.CurrentPageIndex - 1
            grid_event.DataBind()
            Throw ex
        End Try
    End Sub
    'Fill Assign Contact drop down list
    Private Sub Fill_dropdownFilterAssignedContacts()
        Try
            Dim ls_projectID As String = Session("pid").ToString()
            ' The list holds only contacts who attend events of this project with ol_client_id 1,
            ' the value the add methods save. A blank item is inserted at index 0 after binding so
            ' the filter starts unset.
            Dim ls_query As String = "SELECT DISTINCT C.contact_name, EA.contact_id FROM event_attendee EA " & _
                        "INNER JOIN contact C ON EA.contact_id = C.contact_id " & _
                        "INNER JOIN [event] E ON EA.event_id = E.event_id " & _
                        "WHERE E.project_id = '" + ls_projectID + "' AND E.ol_client_id = 1 AND EA.contact_id IS NOT NULL ORDER BY C.contact_name ASC;"

            Dim dtContacts As New DataTable
            dtContacts = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_query)
            ddl_FilterAssignedContact.DataSource = dtContacts
            ddl_FilterAssignedContact.DataTextField = "contact_name"
            ddl_FilterAssignedContact.DataValueField = "contact_id"
            ddl_FilterAssignedContact.DataBind()
            ddl_FilterAssignedContact.Items.Insert(0, New ListItem(" ", String.Empty))
        Catch ex As Exception

        End Try
    End Sub
    'Fill Assign Users drop down list
    Private Sub Fill_dropdownFilterAssignedUsers()
        Try
            Dim ls_projectID As String = Session("pid").ToString()
            ' The list holds users attending this project's events, shown by the name of the
            ' contact linked to each user and valued by user_id.
            Dim ls_query As String = "SELECT DISTINCT C.contact_name,U.user_id FROM event_attendee EA " & _
                         "INNER JOIN [user_table] U ON EA.user_id = U.user_id " & _
                         "INNER JOIN contact C ON U.contact_id = C.contact_id " & _
                         "WHERE EA.event_id IN (SELECT E.event_id FROM [event] E WHERE E.project_id = '" + ls_projectID + "' AND E.ol_client_id = 1)ORDER BY C.contact_name ASC"

            Dim dtUsers As New DataTable
            dtUsers = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_query)
            ddl_FilterAssignedUser.DataSource = dtUsers
            ddl_FilterAssignedUser.DataTextField = "contact_name"
            ddl_FilterAssignedUser.DataValueField = "user_id"
            ddl_FilterAssignedUser.DataBind()
            ddl_FilterAssignedUser.Items.Insert(0, New ListItem(" ", String.Empty))
        Catch ex As Exception

        End Try
    End Sub
    'Fill Status of project event 
    Private Sub Fill_dropdownFilterStatus()
        Try
            Dim ls_projectID As String = Session("pid").ToString()
            ' Statuses are read from all events, not only the current project's.
            Dim ls_query As String = "SELECT DISTINCT clc_eventstatus  from event WHERE clc_eventstatus IS NOT null OR clc_eventstatus <>' ';"

            Dim dtstatus As New DataTable
            dtstatus = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_query)
            dd_Statusfilter.DataSource = dtstatus
            dd_Statusfilter.DataTextField = "clc_eventstatus"
            dd_Statusfilter.DataValueField = "clc_eventstatus"
            dd_Statusfilter.DataBind()
            dd_Statusfilter.Items.Insert(0, New ListItem(" ", String.Empty))
        Catch ex As Exception

        End Try
    End Sub
    'Grid Delete Command
    Private Sub grid_event_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid_event.DeleteCommand
        Try
            'Delete record, if the user's Calendar rights allow it (as ItemDataBound shows them)
            Dim lg_userid As New Guid
            ' Cell 12 holds the event creator's id. An empty cell, which a DataGrid renders as
            ' "&nbsp;", leaves Guid.Empty, which never equals the session user, so such a row
            ' counts as someone else's event.
            If e.Item.Cells(12).Text <> "" And e.Item.Cells(12).Text <> "&nbsp;" Then lg_userid = Guid.Parse(e.Item.Cells(12).Text)
            ' Position 1 of the security string gates deleting your own events and position 2
            ' gates deleting others'. A "0" there ends the handler silently. This repeats the
            ' ItemDataBound check on the server, so a forged postback still cannot delete.
            If ((Session("CalenderSec")(1) = "0") And (lg_userid.ToString = Session("gs_user_id").ToString)) Or ((Session("CalenderSec")(2) = "0") And (lg_userid.ToString <> Session("gs_user_id").ToString)) Then Exit Sub
            Dim obj_event As New clsEvents
            ' Cell 2 holds the integer event id.
            obj_event.DeleteEntry(e.Item.Cells(2).Text)
            'Rebinf Grid
            bindGrid()
            ' The contact filter is rebuilt because the deleted event may have been the last one
            ' for a contact.
            Fill_dropdownFilterAssignedContacts()
        Catch ex As Exception

        End Try
    End Sub
    'Grid Item Created
    Private Sub grid_event_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_event.ItemCreated
        ' ItemCreated fires for every item, including items rebuilt from view state. On requests
        ' that bind, ItemDataBound runs afterwards and replaces these header tooltips with "Sort
        ' by" text.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(1).ToolTip = "Date"
            e.Item.Cells(3).ToolTip = "Time"
        End If
    End Sub

    'Grid Item Data bound
    Private Sub grid_event_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_event.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then

            'Loop all columns to add the Header Tooltips
            Dim i As Integer
            ' Header cell i is paired with grid column i, so the cells and columns must line up
            ' one to one.
            For i = 0 To grid_event.Columns.Count - 1
                Dim ls_tooltip As String = "Sort by " & grid_event.Columns(i).HeaderText
                e.Item.Cells(i).ToolTip = ls_tooltip
            Next
        End If
        If Not (e.Item.ItemType = ListItemType.Header Or e.Item.ItemType = ListItemType.Footer) Then
            'Truncate Long Text
            Dim li_eventid As Integer
            Dim lg_userid As New Guid
            ' Cell 2 must hold an integer. CInt throws otherwise, and the value is embedded in the
            ' edit link below.
            li_eventid = CInt(e.Item.Cells(2).Text)
            ' Long values are cut with ".." appended, and the full text is kept in the tooltip.
            ' The limits are 18, 15 and 12 characters, so a 20-character value in cell 6 shows its
            ' first 18 characters plus "..".
            If e.Item.Cells(6).Text.Length > 18 Then
                e.Item.Cells(6).ToolTip = e.Item.Cells(6).Text
                e.Item.Cells(6).Text = e.Item.Cells(6).Text.Substring(0, 18) & ".."
            End If
            If e.Item.Cells(7).Text.Length > 15 Then
                e.Item.Cells(7).ToolTip = e.Item.Cells(7).Text

                e.Item.Cells(7).Text = e.Item.Cells(7).Text.Substring(0, 15) & ".."
            End If
            If e.Item.Cells(8).Text.Length > 12 Then
                e.Item.Cells(8).ToolTip = e.Item.Cells(8).Text
                e.Item.Cells(8).Text = e.Item.Cells(8).Text.Substring(0, 12) & ".."
            End If
            If e.Item.Cells(12).Text <> "" And e.Item.Cells(12).Text <> "&nbsp;" Then
                lg_userid = Guid.Parse(e.Item.Cells(12).Text)

            End If
            ' The same rule as grid_event_DeleteCommand decides which script is attached, so the
            ' client and the server agree. Both scripts return false to stop the postback: the
            ' blocked case always does, and the confirm dialog does when the user cancels.
            If (((Session("CalenderSec")(1) = "0") And (lg_userid.ToString = Session("gs_user_id").ToString)) Or ((Session("CalenderSec")(2) = "0") And (lg_userid.ToString <> Session("gs_user_id").ToString))) Then
                'Add client side script to compare if delete can be done if yes then show confirmation else abort
                CType(e.Item.FindControl("cmd_deleteEvent"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Events ','Calendar');return false;")
            Else
                'Add client side script to compare if delete can be done if yes then show confirmation else abort
                CType(e.Item.FindControl("cmd_deleteEvent"), ImageButton).Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this link?');")
            End If


            ' Positions 5 and 6 of the security string gate editing your own and others' events.
            ' When editing is allowed, the button sends the parent window to the calendar detail
            ' view for this event id instead of posting back.
            If ((Session("CalenderSec")(5) = "0") And (lg_userid.ToString = Session("gs_user_id").ToString)) Or ((Session("CalenderSec")(6) = "0") And (lg_userid.ToString <> Session("gs_user_id").ToString)) Then

                CType(e.Item.FindControl("cmd_EditEvent"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit Events ','Calender');return false;")
            Else

                CType(e.Item.FindControl("cmd_EditEvent"), ImageButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & li_eventid & "'; return false;")
            End If

        End If

    End Sub
    'Grid Page index Changed
    Private Sub grid_event_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid_event.PageIndexChanged
        'Set new page number
        grid_event.CurrentPageIndex = e.NewPageIndex
        'Rebind Grid
        bindGrid()
    End Sub
    'Button add click
    Protected Sub bt_add_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bt_add.Click
        ' Every failure in the add path is swallowed, so a failed save leaves the grid unchanged
        ' with no message.
        Try
            'Check if Basic version Then disable to add Submittals
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                ' In the Basic flavor, types whose text is Submittal or RFI, compared
                ' case-insensitively, are refused before anything is saved.
                If ddlType.SelectedItem.Text.ToUpper = "SUBMITTAL" OrElse ddlType.SelectedItem.Text.ToUpper = "RFI" Then
                    Alert.Show("You cannot add \'Submittals\' and RFI\'s in the Basic version.")
                    Exit Sub
                End If
            End If

            Dim ls_project As String = Session("pid").ToString()
            Dim obj_event As New clsEvents
            With obj_event
                .EventDate = gf_ConvertToSystemDate(txt_date_Entry.Text)
                .create_date = gf_ConvertToSystemDate(DateTime.Now)
                .EventHrs = txt_hrs.Text ' Hours
                .name = txt_title.Text
                .Event_Title = txt_title.Text
                ' Guid.Parse throws on the blank first item's empty value, so with no type chosen
                ' nothing is saved and the catch hides it.
                .Event_Type_ID = Guid.Parse(ddlType.SelectedItem.Value)
                .EventStartTime = txt_Start.Text


                'set missing required fields which prevent proper page load
                Dim d As Date = gf_ConvertToSystemDate(txt_date_Entry.Text) & " " & txt_Start.Text
                ' The end time is the start date and time plus the hours box, which can be
                ' fractional. For example, 09:30 AM plus "1.5" gives 11:00 AM. TimeValue keeps
                ' only the time of day, so an event running past midnight gets an end time earlier
                ' than its start.
                Dim d2 As Date = d.AddHours(txt_hrs.Text)
                .EventEndTime = TimeValue(d2)

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .EventType = ddlType.SelectedItem.Text
                .StartDate = gf_ConvertToSystemDate(txt_date_Entry.Text)
                .clc_contact_name = txtcontactname.Text
                .ProjectID = Guid.Parse(ls_project)
                .ProjectNumber = Session("pnum").ToString()
                .ProjectName = Session("pname").ToString()
                .duration = txt_hrs.Text 'Duration
                .userid = Guid.Parse(Session("gs_user_id"))
                .clc_assigned_user = txt_assignedto.Text
                .clc_assigned_contact = txtcontactname.Text


                ' Only these two fixed type ids receive the "Pending" status; other types are
                ' saved without one.
                If ddlType.SelectedItem.Value = "00000001-0000-0000-0000-000000000000" Or ddlType.SelectedItem.Value = "00000002-0000-0000-0000-000000000000" Then
                    .clc_eventstatus = "Pending"
                End If
                .EventAllDay = False
                .ol_client_id = 1

                ' A new GUID is saved with the record so the integer event_id the database assigns
                ' can be looked up right after SaveRecord.
                .GUIDevent_id = Guid.NewGuid()
                .SaveRecord("", "")

                'Insert reords in EventAttendees
                Dim obj_eventAttendees As New clsEvent_Attendees
                Dim sb_query As String = ""
                sb_query = "select event_id from event where GUIDevent_id = '" + obj_event.GUIDevent_id.ToString() + "';"
                ' This returns the event_id of the row just saved, found by its GUID.
                obj_eventAttendees.Event_id_Attendee = CInt(gf_ExecuteQueryScalar(sb_query, HttpContext.Current.Session("cnGlobal")))
                ' The contact id comes from the hidden field, which is set from the default
                ' contact or by the client-side autocomplete.
                obj_eventAttendees.contact_id_Attendee = Hiddencontactname.Value
                obj_eventAttendees.ol_client_id_Attendee = 1
                obj_eventAttendees.clc_user_name_Attendee = txtcontactname.Text
                obj_eventAttendees.Event_id_Attendee = obj_eventAttendees.Event_id_Attendee
                obj_eventAttendees.ol_client_id_Attendee = 1
                obj_eventAttendees.clc_user_name_Attendee = txtcontactname.Text
                'get Ids of attendees and Insert Records in Contact Attendee
                obj_eventAttendees.Insert_AssignProjectContactstoAsAttendee("")


                ' Insert values for Team
                Dim obj_eventTeamAttendees As New clsEvent_Attendees()
                obj_eventTeamAttendees.Event_id_Attendee = obj_eventAttendees.Event_id_Attendee
                obj_eventTeamAttendees.ol_client_id_Attendee = 1
                obj_eventTeamAttendees.clc_user_name_Attendee = txt_assignedto.Text
                ' The user attendee is the logged-in user, named from the read-only assigned-to
                ' box.
                obj_eventTeamAttendees.user_id_Attendee = Session("gs_user_id")
                obj_eventTeamAttendees.Insert_AssignProjectContactstoAsAttendee("Team")
            End With
            ' The grid is refreshed before the inputs are cleared. The contact filter is rebuilt
            ' so the new attendee contact can be chosen.
            bindGrid()
            clearCtrls()
            Fill_dropdownFilterAssignedContacts()

        Catch ex As Exception
        End Try
    End Sub
    Private Sub clearCtrls()
        txt_title.Text = ""
        ' Setting a DropDownList's Text selects the item with that value, which here is the blank
        ' first item.
        ddlType.Text = ""
    End Sub
    'Fill Event Type drop down
    Private Sub Fill_dropdownListType()
        Try
            Dim ls_projectID As String = Session("pid").ToString()
            'Fill Event types
            Dim lsb_query As String = "SELECT event_type_id,name FROM event_type ORDER BY name"
            Dim dt_EventTypes As New DataTable
            dt_EventTypes = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsb_query)
            ddlType.DataSource = dt_EventTypes
            ddlType.DataTextField = "name"
            ddlType.DataValueField = "event_type_id"
            ddlType.DataBind()

            'Fill Event types
            dd_typefilter.DataSource = dt_EventTypes
            dd_typefilter.DataTextField = "name"
            dd_typefilter.DataValueField = "event_type_id"
            dd_typefilter.DataBind()
            dd_typefilter.Items.Insert(0, New ListItem(" ", String.Empty))
            ddlType.Items.Insert(0, New ListItem(" ", String.Empty))
        Catch ex As Exception
            ' Unlike the other fill methods, this one rethrows. Page_Load's catch then swallows
            ' the error, so the rest of first-load setup, including bindGrid, is skipped.
            Throw ex
        End Try
    End Sub
    Private Sub fp_AddAttributes()
        'Add attributes To Contact Name Textbox
        txtcontactname.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectEvent_ContactName_ajax',false)")
        txtcontactname.Attributes.Add("autocomplete", "off")

        txtcontactname.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectEvent_ContactName_ajax',false);")
        'Add attribute to List
        lnkcmdlist.Attributes.Add("onclick", "javascript:parent.window.location = '../Cal/EventList.aspx?SelectedTab=EventList&Page=Calendar'; return false;")
    End Sub
    ''' <summary>
    ''' PreRender runs on every request after the postback event handlers, so the date format and
    ''' the client attributes are applied to the final state of the controls.
    ''' </summary>
    Private Sub ProjectEvents_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        gf_ApplyFormat(Format.AODate, txt_date_Entry) 'apply the current user preferred locale date time format to the Text control
        fp_AddAttributes()
    End Sub
    Protected Sub grid_event_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grid_event.SelectedIndexChanged

    End Sub
#Region "Sort"
    Private Sub grid_event_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid_event.SortCommand
        fp_Sort(e)
    End Sub
    ''' <summary>
    ''' A repeat click on the same field flips the direction, and a new field starts DESC. The
    ''' header loop below can then overwrite sortBy based on the column's current CSS class, so that
    ''' class finally decides the direction.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        'Take the last sort field from ViewState
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            'if its the same as current just reverse order
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortBy") = e.SortExpression.ToString & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        'Sort The Columns Accordingly

        Dim li_index As Integer
        Dim str_newValue As String
        Dim ls_sortStyle As String
        Dim ls_value As String
        ' The loop starts at index 1, so column 0 never takes part in sorting styles.
        For li_index = 1 To grid_event.Columns.Count - 1

            If grid_event.Columns(li_index).SortExpression <> "" Then
                'most wanted column to sort
                If e.SortExpression = grid_event.Columns(li_index).SortExpression Then
                    'Get Style
                    If grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        'Avoid values null or ""
                        grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ' str_newValue is "index|class", such as "3|gridHeaderSortDESC". Together
                        ' with sortBy it is saved as "index|class|sortBy", which
                        ' fp_getGridSortOrder splits back into these three parts.
                        str_newValue = li_index & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString & " DESC"

                    ElseIf grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        'Avoid values null or ""
                        grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        str_newValue = li_index & "|gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString & " DESC"

                    ElseIf grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        'Avoid values null or ""
                        grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderSortASC"
                        str_newValue = li_index & "|gridHeaderSortASC"
                        ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                    Else
                        ' A header with any other class is reset to NoSort, and the sortBy chosen
                        ' above is kept.
                        grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    'Avoid values null or ""
                    grid_event.Columns(li_index).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        'fields to store column to sort
        ls_sortStyle = "ProjectEventSortOrder|" & Session("gs_user_Id").ToString
        'Get value saved
        ls_value = str_newValue & "|" & ViewState("sortBy")
        'Save record
        gf_WriteSettings("", ls_sortStyle, ls_value)

        'Rebind grid
        bindGrid()
    End Sub
#End Region
    Private Sub grid_event_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid_event.UpdateCommand

    End Sub

    ''' <summary>
    ''' Both date boxes share this handler. A change to either rebinds the grid, but filtering only
    ''' applies once both are filled.
    ''' </summary>
    Protected Sub EventFilter_ToDate_TextChanged(sender As Object, e As EventArgs) Handles EventFilter_ToDate.TextChanged, EventFilter_FromDate.TextChanged
        bindGrid()
    End Sub
    Protected Sub ddl_FilterAssignedUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_FilterAssignedUser.SelectedIndexChanged
        bindGrid()
    End Sub

    Protected Sub ddl_FilterAssignedContact_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_FilterAssignedContact.SelectedIndexChanged
        bindGrid()
    End Sub
    Protected Sub dd_typefilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_typefilter.SelectedIndexChanged
        bindGrid()
    End Sub
    Protected Sub dd_Statusfilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_Statusfilter.SelectedIndexChanged
        bindGrid()
    End Sub

    ''' <summary>
    ''' This creates a one-hour Appointment for the current project, then sends the parent window to
    ''' that event's detail view for editing.
    ''' </summary>
    Protected Sub lnknew_Click(sender As Object, e As EventArgs) Handles lnknew.Click
        fp_CreateNewEventForCalendar()
    End Sub
    Private Sub fp_CreateNewEventForCalendar()
        Try
            Dim ls_project As String = Session("pid").ToString()
            Dim obj_event As New clsEvents
            obj_event.GUIDevent_id = Guid.NewGuid()
            'In Project Based Environment If any new event is created from Project Detail Page, Project ID Will be consider as current Working project ID
            If Session("ClientDate") IsNot Nothing Then
                ' The event date comes from the client date in session when available, otherwise
                ' from the server clock.
                obj_event.EventDate = gf_ConvertToSystemDate(Session("ClientDate"))
            Else
                obj_event.EventDate = gf_ConvertToSystemDate(DateTime.Now)
            End If

            obj_event.create_date = DateTime.Now
            obj_event.Event_Title = txt_title.Text
            ' A fixed type id is paired with the type name "Appointment".
            obj_event.Event_Type_ID = Guid.Parse("00000003-0000-0000-0000-000000000000")
            obj_event.EventType = "Appointment"
            obj_event.StartDate = DateTime.Now
            obj_event.EventStartTime = TimeOfDay
            ' The end time is one hour after the current server time of day, matching EventHrs and
            ' duration of 1.
            obj_event.EventEndTime = TimeOfDay.AddHours(1)
            obj_event.EventHrs = 1
            obj_event.EventAllDay = False
            obj_event.IsEventRepeating = False
            obj_event.clc_contact_name = Session("pname").ToString()
            obj_event.clc_project_number = Session("pnum").ToString()
            obj_event.ProjectID = Guid.Parse(ls_project)
            obj_event.ProjectNumber = Session("pnum").ToString()
            obj_event.ProjectName = Session("pname").ToString()
            obj_event.duration = 1
            obj_event.userid = Guid.Parse(Session("gs_user_id"))
            obj_event.ol_client_id = 1

            obj_event.SaveRecord("", "")


            Dim oCeAttendees As New clsEvent_Attendees
            Dim ls_query As String = ""

            ls_query = "SELECT event_id  FROM event where GUIDevent_id='" + obj_event.GUIDevent_id.ToString() + "'"
            ' The integer event id is found through the GUID saved with the record, the same
            ' lookup bt_add_Click uses.
            oCeAttendees.Event_id_Attendee = gf_ExecuteQueryScalar(ls_query, HttpContext.Current.Session("cnGlobal"))

            obj_event.ol_client_id = Session("gs_ol_client")

            oCeAttendees.user_id_Attendee = Session("gs_user_id")
            oCeAttendees.clc_user_name_Attendee = txt_assignedto.Text
            ' Only the current user is added as an attendee, through the "Team" insert; no contact
            ' attendee is created here.
            oCeAttendees.Insert_AssignProjectContactstoAsAttendee("Team")

            ' The startup script runs after the partial or full postback and sends the parent
            ' window to the new event's detail view.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Event", "javascript:parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & oCeAttendees.Event_id_Attendee.ToString() & "'", True)
            obj_event = Nothing
            Dim ls_projectID As String = Session("pid")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This runs on every request after the click handlers. bt_add_Click has already read the typed
    ''' date, and the box is then reset to the client date, or today, in the user's date format.
    ''' </summary>
    Private Sub bt_add_PreRender(sender As Object, e As EventArgs) Handles bt_add.PreRender

        If Session("ClientDate") IsNot Nothing Then
            Me.txt_date_Entry.Text = ApplyFormat(Session("ClientDate").Date, Format.AODate)
        Else
            Me.txt_date_Entry.Text = ApplyFormat(Date.Today, Format.AODate)
        End If


    End Sub
    ''' <summary>
    ''' The saved sort value has the form "index|class|sortBy". With no saved value, sorting falls
    ''' back to E.start_datetime, and any parse failure is swallowed, leaving whatever sortBy was
    ''' already set.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim ls_default As String = ""
            Dim ls_sortStyle As String = "ProjectEventSortOrder|" + Session("gs_user_Id")
            Dim ls_sortOrder As String = gf_GetSettings(ls_default, ls_sortStyle, "", "String")

            If ls_sortOrder = "" Then
                ViewState("sortBy") = "E.start_datetime"
            Else
                ViewState("sortBy") = ls_sortOrder.Split("|")(2)
                Dim Li_index As Integer = ls_sortOrder.Split("|")(0)
                ' The stored header class is restored on the stored column, so fp_Sort's next
                ' click toggles from the saved direction.
                grid_event.Columns(Li_index).HeaderStyle.CssClass = ls_sortOrder.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The item text is saved, and Page_Load later restores it through SelectedValue, so each
    ''' item's text must equal its value.
    ''' </summary>
    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        Dim ls_dt_id As String = "PROJECT_EVENTS_" + grid_event.ID + "_" & Session("gs_user_Id")
        Dim ls_dt_value As String = ddlrowsno.SelectedItem.Text

        gf_WriteSettings("", ls_dt_id, ls_dt_value)
        'bind grid
        bindGrid()
    End Sub
End Class

Imports System.Data.SqlClient
Imports BCS.Core.Clean.Text
Imports System.Data
Partial Public Class EventDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared, so one value serves every request and user of this page in the application. Only
    ''' fp_GetEventDetailsInGrid reads it, to choose ascending or descending order. Nothing in this
    ''' class assigns it, so it keeps its default False and that sort is descending.
    ''' </summary>
    Private Shared toggle As Boolean
    ''' <summary>
    ''' Column name that fp_GetEventDetailsInGrid sorts its view on. It must match one of the
    ''' columns that method adds to its table, or setting the view's Sort fails.
    ''' </summary>
    Dim sortfield As String = "Description"

    Dim objEvents As clsEvents
    Private duration As TimeSpan
    ''' <summary>
    ''' Creator of the event named by pEventID, read in Page_Load on every request. Page_PreRender
    ''' compares it with the session user to decide whether to lock the form. An empty value means
    ''' there is no event, and that skips the lock.
    ''' </summary>
    Private fsEventCreatedUserID As String = ""
    ''' <summary>
    ''' Holds the table that fp_FillDetails loaded. It is an instance field, so it lives only for
    ''' the request that filled it and is Nothing on later postbacks.
    ''' </summary>
    Private tblEventDetails As DataTable = Nothing

    ''' <summary>
    ''' This method will be executed automatically when page processing begins
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e" type="EventArgs"></param>
    ''' <remarks>
    ''' </remarks>


    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The session must hold its own SessionID under "ID". When it does not, the timeout text
        ' is written and Response.End stops the request, so nothing after this block runs for an
        ' expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Copies the session mode into a hidden field so client script can read it on every
        ' request.
        hdnAOMode.Value = Session("Mode")

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' The creator id is fetched before any rendering so that the permission check can end the
        ' request early. ff_SqlEventID turns a non-numeric pEventID into -1, so the SQL text stays
        ' a plain number.
        If Not Request.Params("pEventID") Is Nothing AndAlso Request.Params("pEventID").ToString().Trim <> "" Then
            fsEventCreatedUserID = gf_ExecuteQueryScalar("SELECT created_by_id FROM event WHERE event_id = " & ff_SqlEventID(Request.Params("pEventID")) & ";", Session("cnGlobal"))

            ' CalenderSec is read by position, and the character "0" denies a right. Going by the
            ' messages, slot 9 covers viewing other users' events and slot 8 covers the user's own
            ' events. And (not AndAlso) evaluates both sides, and the creator id is compared as
            ' text with the session user id.
            If Session("CalenderSec")(9) = "0" And Session("gs_user_id").ToString() & "" <> fsEventCreatedUserID Then
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert Message", "<script language=Javascript> ShowSecurityMessage('View Event Details (others)', 'Calendar') </script>")
                Response.Write("You do not have following security permission 'View Event Details (others)'. Please contact your System Administrator")
                Response.End()
            ElseIf Session("CalenderSec")(8) = "0" And Session("gs_user_id").ToString() & "" = fsEventCreatedUserID Then
                Response.Write("You do not have following security permission 'View Event Details (personal)'. Please contact your System Administrator")
                Response.End()
            End If

        Else
            ' With no event id the creator is empty, so Page_PreRender never applies the read-only
            ' lock to a new event.
            fsEventCreatedUserID = String.Empty
        End If
        'AOCulture Date/Time handling
        AOCulture.gf_AddDateFormatInfo(Me)
        ' Paired with gf_ApplyFormat in Page_PreRender, which runs only when pFinalCall is True,
        ' so txtDate is handled in one form during server processing and in the culture format
        ' when rendered.
        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtDate)

        'Rev 4-4-2014 Repeating event logic
        hdnRepeating.Value = gf_ExecuteQueryScalar("SELECT event_recurrence_id FROM event WHERE event_id = " & ff_SqlEventID(Request.Params("pEventID")) & ";", Session("cnGlobal"))

        ' First-request setup: permission flags for client script, the dropdown lists, optional
        ' preselection and, for an existing event, loading its details and the attendee grids.
        If Not IsPostBack Then

            'for outlook sync
            If InStr(HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT"), "Mac OS X") Then
                ' When the browser's user agent contains the marker checked here, the check box
                ' caption is replaced by the client name stored for this user in
                ' user_sync_options. The local fs_SQL is reused to hold that query result.
                Dim fs_SQL As String
                fs_SQL = "SELECT mac_events_client FROM [user_sync_options] WHERE user_id = '" & Session("gs_User_ID") & "';"
                fs_SQL = gf_ExecuteQueryScalar(fs_SQL, Session("cnGlobal"))
                chkOutlook.Text = fs_SQL
            End If

            ' Slot 0 of CalenderSec governs assigning other users. The hidden field passes it to
            ' client script as the text "true" or "false".
            If Session("CalenderSec")(0) = "0" Then
                hdnChkassignuser.Value = "false"
            Else
                hdnChkassignuser.Value = "true"
            End If

            'Delete Attendee Permission
            If Session("CalenderSec")(3) = "0" Then
                ' Slot 3 is the same delete-attendee right that gridEventAttendee_ItemDataBound
                ' and gridEventAttendee_DeleteCommand check on the server.
                HiddenDeleteAttendee.Value = "false"
            Else
                HiddenDeleteAttendee.Value = "true"
            End If

            ' The stored setting falls back to CStr(False), that is "False", so CBool gives False
            ' for a user with no saved value.
            chkActiveOnly.Checked = CBool(gf_GetSettings(Session("gs_user_id").ToString, "ACTIVE_EVENT_FLAG", CStr(False), "String"))

            ' Both dropdowns are filled before fp_FillDetails runs, because that method selects
            ' values in them and casts DDType.DataSource back to a DataTable. That source is set
            ' only in the request that binds it.
            fp_FillDropDowns(DDProjectID)

            fp_FillDropDowns(DDType)

            If Request.QueryString("pEventType") IsNot Nothing AndAlso Request.QueryString("pEventType") <> "" Then
                ' The type is matched by its visible text. An unknown text makes FindByText return
                ' Nothing, IndexOf then gives -1, and that clears the selection. The handler is
                ' then called directly, with Nothing arguments, to set the status label for the
                ' chosen type.
                DDType.SelectedIndex = DDType.Items.IndexOf(DDType.Items.FindByText(Request.QueryString("pEventType")))
                DDType_SelectedIndexChanged(Nothing, Nothing)
            End If
            PopulateValueListWithTimes()

            AssignSampleDataToDocs()

            fp_fillAssignedDocuments()

            fp_AttachJavascriptAttributes()

            ' The Mode value steers lnkSave_Click and Page_PreRender. "New" means the event is not
            ' saved yet. "Edit" or "Update" means an existing event, and any value other than
            ' "New" takes the update path in lnkSave_Click.
            ViewState("Mode") = "New"

            LnkRepeatEvent.Enabled = False

            If Not Request.Params("pEventID") Is Nothing AndAlso Request.Params("pEventID").ToString.Trim <> "" Then
                ViewState("Mode") = "Edit"
                ' Mode is set to "Edit" before this call, but hdnEventId is filled only at the end
                ' of fp_FillDetails.
                fp_FillDetails(Request.Params("pEventID"))

                If (chkActiveOnly.Checked = True) And (hdnEventId.Value <> String.Empty) And (DDProjectID.SelectedValue <> String.Empty) Then
                    ' The first fill of the project list ran before Mode and hdnEventId were set.
                    ' Refilling now lets the Edit-mode clause in fp_FillDropDowns add the event's
                    ' own project even when that project is not active.
                    fp_FillDropDowns(DDProjectID)
                End If

                ' Stored as the sanitised number text. Every later query, the attendee handlers
                ' and the save path build their SQL from this ViewState value.
                ViewState("sEventID") = ff_SqlEventID(Request.Params("pEventID"))

                LnkRepeatEvent.Enabled = True
                ' Needs sEventID and the project selection already set, since the three grid
                ' queries filter on both.
                Assign_DatasourcesToAssignGrids()

            End If

        Else
            ' Status stays Nothing when the box is ticked and the type is neither To Do, Milestone
            ' nor Appointment. restoreStatus then concatenates Nothing, which writes an empty
            ' label. Example: ticked with "Milestone" gives "Achieved"; unticked with "To Do"
            ' gives "Pending".
            Dim Status As String

            ' Lets client script post back with the source name "BindDocumentGrid" to ask for the
            ' document grid to be rebuilt.
            If Request.Form(postEventSourceID).Trim() = "BindDocumentGrid" Then
                fp_fillAssignedDocuments()
            End If

            If chkstatus.Checked Then

                If DDType.SelectedItem.Text = "To Do" Then
                    Status = "Done"
                End If
                If DDType.SelectedItem.Text = "Milestone" Then
                    Status = "Achieved"
                End If

                If DDType.SelectedItem.Text = "Appointment" Then
                    Status = ""

                    ' Appointments carry no status, so the check box is hidden and restoreStatus
                    ' is not called. restoreStatus would make it visible again.
                    chkstatus.Visible = False
                Else
                    Call restoreStatus(Status)
                End If
            Else

                If DDType.SelectedItem.Text = "Appointment" Then
                    Status = ""
                    chkstatus.Visible = False
                Else
                    Status = "Pending"
                    chkstatus.Visible = True
                    Call restoreStatus(Status)
                End If

            End If


        End If
        'This is a hack to show the message in read only mode
        txtHrs.Attributes.Add("readonly", "readonly")

        ' Runs on every request. Page_PreRender later enables this link again for a saved event,
        ' but because its OnClick was removed here, PreRender adds the security-message handler
        ' instead of the search redirect.
        If Session("CalenderSec")(0) = "0" Then
            LnkAssignOthersC.Enabled = False
            LnkAssignOthersC.Attributes.Remove("OnClick")
        End If

        If Not Page.IsPostBack Then
            ' The page view is logged once per page open. For a new event sEventID has not been
            ' set yet, so the id passed is empty.
            Call AOCulture.gf_SaveUserPageView(Me, Security.SecModules.Calendar, "EventDetails", ViewState("sEventID"))
        End If
    End Sub

    ''' <summary>
    ''' Any exception from the download is ignored, so a failed download leaves the page running
    ''' with no message.
    ''' </summary>
    Private Sub downLoadFile(filename As String)
        Try
            Call Document.gf_DownloadFile(Me, filename, "")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Cuts to maxLength-3 characters and appends " ...", so the result is maxLength+1 characters
    ''' long. Example: "Hello World" with maxLength 8 gives "Hello ...". A maxLength below 3 makes
    ''' Substring throw, and a Nothing strText fails on .Length.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String

        Dim strOutput As String

        If strText.Length > maxLength Then
            strOutput = strText.Substring(0, maxLength - 3) + " ..."
        Else
            strOutput = strText

        End If

        Return strOutput

    End Function

    'Returns the event id as a whole number for use in SQL, or -1 when it is not one
    Private Function ff_SqlEventID(ByVal pEventID As Object) As String
        ' Trims before parsing. Examples: " 42 " gives "42"; "42;x", an empty value or Nothing
        ' give "-1". The result is always a bare integer, so callers can put it into SQL with or
        ' without quotes.
        Dim liEventID As Integer
        If pEventID IsNot Nothing AndAlso Integer.TryParse(pEventID.ToString().Trim(), liEventID) Then
            Return CStr(liEventID)
        End If
        Return "-1"
    End Function

    'Returns a value for use as a query string parameter inside a quoted script string
    Private Function ff_ScriptUrlParam(ByVal pValue As Object) As String
        If pValue Is Nothing Then Return ""
        ' URL encoding runs first so the value is a valid query parameter; JavaScript escaping
        ' runs second so the result can sit inside the single-quoted strings of the onclick
        ' scripts. Example: "a b'c" becomes "a+b%27c", which then has nothing left for the script
        ' escape.
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(pValue.ToString()))
    End Function

    ''' <summary>
    ''' Rebuilds the attendee, project contact and project team grids from sEventID and DDProjectID,
    ''' then resets the slip link. Handlers call it after every attendee change. fp_SetSlipAttribute
    ''' must come last because it counts the freshly bound attendee rows.
    ''' </summary>
    Private Sub Assign_DatasourcesToAssignGrids()

        'Assign Attendee Grid DataSouce
        Dim tblteaminfo As DataTable
        Dim fsSQL As String

        ' One output row per attendee. The TBL join yields one row for each of that user's other
        ' events, and the MAX aggregates collapse those rows. clc_event_conflict is 1 when this
        ' event's start or end falls inside any such range. Example: this event runs 10:00-11:00
        ' and another runs 10:30-12:00, so the end 11:00 lies inside and the flag is 1. Another
        ' event at 10:15-10:45 has neither bound inside, so it gives 0.
        fsSQL = "Select event_attendee_id, " _
                & "MAX(clc_user_name) AS clc_user_name, " _
                & "MAX(EA.description) AS description, " _
                & "MAX(CONVERT(VARCHAR(50), CASE WHEN EA.user_id IS NOT NULL AND EA.user_id <> '00000000-0000-0000-0000-000000000000' THEN C.contact_id ELSE EA.contact_id END)) AS linkContact, " _
                & "MAX(CONVERT(VARCHAR(50),EA.user_id)) AS user_id, " _
                & "MAX(CASE WHEN EA.user_id IS NOT NULL AND EA.user_id <> '00000000-0000-0000-0000-000000000000' THEN 'UserID' ELSE 'ContactType' END) as IDType, " _
                & "MAX(CASE WHEN (E.start_datetime >= TBL.start_datetime AND E.start_datetime <= TBL.end_datetime) OR (E.end_datetime >= TBL.start_datetime AND E.end_datetime <= TBL.end_datetime) THEN 1 ELSE 0 END) AS clc_event_conflict " _
                & " FROM event_attendee EA" _
                & " LEFT JOIN event E ON E.event_id = EA.event_id" _
                & " Left Join (SELECT USER_ID, start_datetime, end_datetime FROM event E" _
                & " LEFT JOIN event_attendee EA ON E.event_id = EA.event_id" _
                & " WHERE "
        If ViewState("sEventID") & "" = "" Then
            ' Without an event id the subquery condition becomes 1=2, which returns no rows but
            ' keeps the SQL valid.
            fsSQL = fsSQL & " 1=2"
        Else
            fsSQL = fsSQL + (" E.event_id <> " & ViewState("sEventID"))
        End If
        fsSQL = fsSQL + ") TBL ON TBL.user_id = EA.user_id" _
                & " LEFT JOIN contact C ON EA.user_id = C.user_id " _
                & " WHERE "
        If ViewState("sEventID") & "" = "" Then
            ' Likewise the outer filter becomes 1=2, so an unsaved event binds an empty attendee
            ' grid.
            fsSQL = fsSQL & " 1=2"
        Else
            fsSQL = fsSQL + (" EA.event_id = " & ViewState("sEventID"))
        End If
        fsSQL = fsSQL + " GROUP BY event_attendee_id"

        tblteaminfo = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fsSQL)

        'Bind the DataSource to the grid
        gridEventAttendee.DataSource = tblteaminfo
        gridEventAttendee.DataBind()


        'Assign Project Contacts Grid DataSouce

        Dim tblprojcontacts As DataTable
        ' EAID is not null when the contact attends directly, or through the user linked to it.
        ' The UNION also removes duplicate ids, so each contact joins at most once.
        ' gridProjectContacts_ItemDataBound reads that column to tick the row.
        fsSQL = "SELECT c.contact_id as contact_id," + _
              "c.contact_name as contact_name, c.clc_contact_name_display ," + _
              "pc.contact_role as contact_role, EAID"
        fsSQL = fsSQL + " from contact c inner join project_contact pc on c.contact_id=pc.contact_id " + _
                        " LEFT JOIN ("

        'loading attendee
        fsSQL = fsSQL + " SELECT [contact_id] AS EAID FROM [event_attendee]"

        ' An empty event id is replaced by -1 so the WHERE clause stays a valid comparison.
        fsSQL = fsSQL + (" WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID")))
        'contact from user
        fsSQL = fsSQL + _
                        " UNION " + _
                        " SELECT contact.[contact_id] AS EAID FROM [event_attendee] INNER JOIN contact ON event_attendee.user_id = contact.user_id "
        fsSQL = fsSQL + (" WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID")))

        'add condition
        fsSQL = fsSQL + " ) EA ON c.contact_id =  EA.EAID"
        fsSQL = fsSQL + " where "
        ' No project chosen gives 1=2 and an empty grid. SQL Server accepts a GUID literal wrapped
        ' in braces, which is why the value is wrapped in { }.
        If DDProjectID.SelectedValue & "" = "" Then
            fsSQL = fsSQL + " 1=2 "
        Else
            fsSQL = fsSQL + "project_id='{" & DDProjectID.SelectedValue & "}'"
        End If
        fsSQL = fsSQL + ";"

        tblprojcontacts = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fsSQL)

        gridProjectContacts.DataSource = tblprojcontacts
        gridProjectContacts.DataBind()

        'Assign Team Members Grid DataSouce
        Dim tblproject_team As DataTable
        Dim fsSQL1 As String
        ' DISTINCT collapses repeats from the contact join. EAID is not null when the user attends
        ' directly, or through a contact linked to the user. gridteam_projects_ItemDataBound
        ' checks it to tick the team member.
        fsSQL1 = "select distinct ut.user_id,ut.user_logon,ut.project_default,pm.member_role,pm.project_id as ID, contact.contact_id, EAID  from " _
                   & " project_member pm " _
                   & " inner join user_table ut on ut.user_id=pm.user_id LEFT JOIN contact on ut.user_id = contact.user_id "
        fsSQL1 = fsSQL1 + " LEFT JOIN ("
        'load user attendee
        fsSQL1 = fsSQL1 + " SELECT [user_id] AS EAID FROM [event_attendee]"

        fsSQL1 = fsSQL1 + (" WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID")))
        'contact from user
        fsSQL1 = fsSQL1 + _
                        " UNION " + _
                        " SELECT contact.[user_id] AS EAID FROM [event_attendee] INNER JOIN contact ON event_attendee.contact_id = contact.contact_id "
        fsSQL1 = fsSQL1 + (" WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID")))

        fsSQL1 = fsSQL1 + " ) EA ON ut.user_id =  EA.EAID"

        fsSQL1 = fsSQL1 + " where "
        If DDProjectID.SelectedValue & "" = "" Then
            fsSQL1 = fsSQL1 + " 1=2 "
        Else
            fsSQL1 = fsSQL1 + " pm.project_id='{" & DDProjectID.SelectedValue & "}'"
        End If

        fsSQL1 = fsSQL1 & ";"

        tblproject_team = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), fsSQL1)

        gridteam_projects.DataSource = tblproject_team
        gridteam_projects.DataBind()

        fp_SetSlipAttribute()

    End Sub


    'Rev 3-23-2013 Highlighting conflicting events
    Private Sub fp_checkConflict(ByVal tbl As Object)
        Dim checkTable As DataTable
        Dim ltblEvent As DataTable
        Dim ldt_SDT As DateTime
        Dim ldt_EDT As DateTime
        Try

            'Check to make sure the table is available
            checkTable = New DataTable
            ltblEvent = New DataTable
            checkTable = CType(tbl, DataTable)
            Dim strCount As String = String.Empty

            Dim fs_SQL As String
            ' Holds the attendee column to filter on. It is switched per row between user_id and
            ' contact_id.
            Dim fs_datefield = " ea.contact_id "
            'Check the current user's event dates so we can find conflicts
            fs_SQL = "select MIN(start_datetime) AS SDT, MAX(end_datetime) AS EDT FROM event e inner join event_attendee ea on ea.event_id=e.event_id where ea.user_id ='" & Session("gs_user_id").ToString() & "'"
            'Connect to the DB
            Dim cn As SqlConnection = clsEvents.Connection()
            ltblEvent = gf_GetDataTable2(cn, fs_SQL)

            If ltblEvent Is Nothing Then Return

            'Get the start date 
            ldt_SDT = IIf(ltblEvent.Rows(0)("SDT").ToString = "", Now(), ltblEvent.Rows(0)("SDT").ToString)
            'Get the  end date
            ldt_EDT = IIf(ltblEvent.Rows(0)("EDT").ToString = "", Now(), ltblEvent.Rows(0)("EDT").ToString)

            fs_SQL = "SELECT " _
                   & " project_id, clc_project_number, clc_project_name, name, event_type_id, event_type, event_date, start_dateTime, end_datetime, created_by_id,"
            fs_SQL = fs_SQL _
                & "start_time, end_time, all_day_event, (select COUNT(*) from user_sync_event usc where  usc.event_id=event.event_id and usc.user_id='" _
                & Session("gs_user_id").ToString()
            fs_SQL = fs_SQL & "' and usc.flag_for_search=1) as flag_sync, flag_all_day_event," _
                & "flag_repeating_event,flag_progress_done,clc_flag_outlook,clc_eventstatus, " _
                & "duration, description, rfi_id, submittal_id " _
                & " FROM event WHERE event_id = " & ff_SqlEventID(Request.Params("pEventID"))
            cn = clsEvents.Connection()
            ltblEvent = gf_GetDataTable2(cn, fs_SQL)

            ' An unknown or -1 event id returns no row, and the method ends without touching the
            ' table.
            If ltblEvent.Rows.Count = 0 Then Exit Sub

            If Not ltblEvent Is Nothing Then
                Dim ldt_EventDate As DateTime
                DateTime.TryParse(ltblEvent(0)("event_date").ToString, ldt_EventDate)
                Dim ldt_StartDate As DateTime
                DateTime.TryParse(ltblEvent(0)("start_datetime").ToString, ldt_StartDate)

                Dim ldt_EndDate As DateTime
                DateTime.TryParse(ltblEvent(0)("end_datetime").ToString, ldt_EndDate)

                For Each dr In checkTable.Rows
                    strCount = String.Empty

                    ' IDType comes from the attendee query and tells whether linkContact holds a
                    ' user id or a contact id.
                    If (dr("IDType").ToString() = "UserID") Then
                        fs_datefield = " ea.user_id "
                    Else
                        fs_datefield = " ea.contact_id "
                    End If

                    Dim contactguid As Guid
                    ' Only rows whose linkContact parses as a Guid are checked. The parsed value
                    ' is written back in canonical form, and other rows keep their flag.
                    If Guid.TryParse(dr("linkcontact").ToString(), contactguid) Then
                        'Query the DB to se if the event_date we are checking is within in the current user's SDT and EDT
                        fs_SQL = "select count(*) from event e inner join event_attendee ea on ea.event_id=e.event_id where " & fs_datefield & "='" & contactguid.ToString() & "' and (e.start_datetime>='" & ldt_SDT & "' or e.end_datetime<='" & ldt_EDT & "')"
                        strCount = gf_ExecuteQueryScalar(fs_SQL, Session("cnGlobal"))  'execute the query and pull the count

                        ' A non-numeric scalar result leaves the flag as it was. A count of
                        ' exactly 1 also leaves it unchanged.
                        If IsNumeric(strCount) Then
                            'If count is greater than 1 then the date falls within the user's date range
                            If Integer.Parse(strCount) > 1 Then dr("clc_event_conflict") = "1"
                        End If
                    End If
                Next
            End If
            Return

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Chooses what a click on LnkCreateSlip does. It alerts when there are no attendees or no
    ''' saved date. Otherwise it counts attendees who are members of the selected project's team: 0
    ''' or 1 opens the slip window directly, and more than 1 opens the confirmation dialog whose
    ''' buttons call cmdAll_Click. Example: three team members attending give "3", so the dialog is
    ''' used.
    ''' </summary>
    Private Sub fp_SetSlipAttribute()
        If gridEventAttendee.Items.Count = 0 Then
            LnkCreateSlip.Attributes.Add("OnClick", "javascript: alert('There are no project team members assigned to this event.');  return false;")
            Exit Sub
        ElseIf txtDate.Text.Trim = "" Then
            LnkCreateSlip.Attributes.Add("OnClick", "javascript: alert('Please save date first.');  return false;")
            Exit Sub
        End If

        Dim fsSQL As String

        fsSQL = "SELECT count(event_attendee.user_id) FROM event_attendee, project_member"
        ' The SQL text is built first but runs only when sEventID is set. fsSQL is then reused to
        ' hold the count, or "" for an unsaved event.
        fsSQL = fsSQL + (" WHERE project_member.project_id = '" & DDProjectID.SelectedValue & "' AND event_attendee.event_id = " & ViewState("sEventID") & " AND event_attendee.user_id = project_member.user_id;")

        If ViewState("sEventID") & "" <> "" Then
            fsSQL = gf_ExecuteQueryScalar(fsSQL, Session("cnGlobal"))
        Else
            fsSQL = ""
        End If

        If fsSQL = "" Or fsSQL = "0" Or fsSQL = "1" Then
            LnkCreateSlip.Attributes.Add("OnClick", "javascript: " & ff_SlipWindowScript("") & " return false;")
        Else
            LnkCreateSlip.Attributes.Add("OnClick", "javascript: ShowConfirmationDialog(this);  return false;")
        End If
    End Sub
    'Opens the slip window for the event's attendees; pChooseMember ",True" makes it ask for one team member
    Private Function ff_SlipWindowScript(ByVal pChooseMember As String) As String
        ' The arguments parameter is the project id, the event id and the optional flag. Example:
        ' project P, event 58, choose-one gives "P,58,True". sEventID must be set, since it is
        ' concatenated directly.
        Return "var Nwnd= window.open('../Cal/CalendarSlips.aspx?arguments=" + DDProjectID.SelectedValue + "," + ViewState("sEventID") + pChooseMember + "','calenderslipDailogue','status=0,top=120,left=70,toolbar=0,width=630,height=350,scrollbars=0,resizable=0');Nwnd.focus();"
    End Function

    'The create-slip dialog (pnlCS) that LnkCreateSlip opens when more than one team member attends:
    'All makes a slip for every attendee, One for the team member chosen in the slip window
    Protected Sub cmdAll_Click(sender As Object, e As EventArgs) Handles cmdAll.Click, cmdOne.Click
        ' Both buttons share this handler. Comparing the sender with cmdOne decides whether
        ' ",True" is passed to the slip window.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "slip", ff_SlipWindowScript(If(sender Is cmdOne, ",True", "")), True)
    End Sub

    ''' <summary>
    ''' Ticks the check box (ChkBxName) in each row of the second grid whose text box (firstcellID)
    ''' matches an attendee's txtclc_user_name. The two branches differ only in which grid drives
    ''' the outer loop, and the ticks set are the same either way. Boxes are only ticked, never
    ''' cleared, and a failed FindControl or cast stops the scan silently.
    ''' </summary>
    Private Sub fp_CheckAssigned(ByVal pgridAttendee As DataGrid, ByVal pgridOtherThanAttendee As DataGrid, ByVal ChkBxName As String, ByVal firstcellID As String)
        Try
            Dim i, j As Integer

            If pgridAttendee.Items.Count > pgridOtherThanAttendee.Items.Count Then
                For i = 0 To pgridAttendee.Items.Count - 1
                    If pgridOtherThanAttendee.Items.Count > 0 Then
                        For j = 0 To pgridOtherThanAttendee.Items.Count - 1
                            If CType(pgridAttendee.Items(i).FindControl("txtclc_user_name"), TextBox).Text = CType(pgridOtherThanAttendee.Items(j).FindControl(firstcellID), TextBox).Text Then
                                CType(pgridOtherThanAttendee.Items(j).FindControl(ChkBxName), CheckBox).Checked = True
                            End If

                        Next
                    End If

                Next

            Else
                For i = 0 To pgridOtherThanAttendee.Items.Count - 1
                    If pgridAttendee.Items.Count > 0 Then
                        For j = 0 To pgridAttendee.Items.Count - 1
                            If CType(pgridAttendee.Items(j).FindControl("txtclc_user_name"), TextBox).Text = CType(pgridOtherThanAttendee.Items(i).FindControl(firstcellID), TextBox).Text Then
                                CType(pgridOtherThanAttendee.Items(i).FindControl(ChkBxName), CheckBox).Checked = True
                            End If
                        Next
                    End If

                Next

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Changing the start or end time or the all-day box calls the client function fp_EventHours. A
    ''' project change calls OnChangeProjectID.
    ''' </summary>
    Private Sub fp_AttachJavascriptAttributes()

        DDProjectID.Attributes.Add("onchange", "javascript:OnChangeProjectID('1');")
        txtStartTime.Attributes.Add("onchange", "fp_EventHours();")
        txtEndTime.Attributes.Add("onchange", "fp_EventHours();")
        ChkAllDay.Attributes.Add("onclick", "fp_EventHours();")
    End Sub
    ''' <summary>
    ''' Loads one event row, fills the form controls from it, keeps the table in tblEventDetails and
    ''' registers the client Save() call. Precondition: DDType must already be bound in this
    ''' request, because its DataSource is cast back to a DataTable.
    ''' </summary>
    Private Sub fp_FillDetails(ByVal pEventID As Object)

        Dim fsSQL As String
        Dim tbldetails As DataTable
        fsSQL = "SELECT  project_id,"
        fsSQL = fsSQL + "clc_project_number,"
        fsSQL = fsSQL + "clc_project_name,"
        fsSQL = fsSQL + "name,"
        fsSQL = fsSQL + "event_type_id,"
        fsSQL = fsSQL + "event_type,"
        fsSQL = fsSQL + "event_date,"
        fsSQL = fsSQL + "start_dateTime,"
        fsSQL = fsSQL + "end_datetime,"
        fsSQL = fsSQL + "created_by_id,"
        fsSQL = fsSQL + "start_time,"
        fsSQL = fsSQL + "end_time,"
        fsSQL = fsSQL + "all_day_event,"

        ' flag_sync counts this user's user_sync_event rows flagged for search. The form later
        ' ticks chkOutlook only when this count is exactly "1".
        fsSQL = fsSQL + " (select COUNT(*) from user_sync_event usc where  usc.event_id=event.event_id and usc.user_id='" & Session("gs_user_id").ToString & "' and usc.flag_for_search=1) as flag_sync, "

        fsSQL = fsSQL + "flag_all_day_event,flag_repeating_event,flag_progress_done,clc_flag_outlook,clc_eventstatus,"
        fsSQL = fsSQL + "duration,"
        fsSQL = fsSQL + "description "
        fsSQL = fsSQL + " ,rfi_id, submittal_id "
        fsSQL = fsSQL + " FROM event "
        fsSQL = fsSQL + (" WHERE event_id = " & ff_SqlEventID(pEventID) & "")
        tbldetails = gf_GetDataTable2(clsEvents.Connection(), fsSQL)
        ' An unknown id leaves every control as Page_Load set it.
        If tbldetails.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Both project dropdowns use project_id as the item value, so one id selects the matching
        ' item in each list.
        DDProjectID.SelectedValue = tbldetails.Rows(0)("project_id").ToString
        ddProjectName.SelectedValue = tbldetails.Rows(0)("project_id").ToString
        tblEventDetails = tbldetails

        ' DDType omits the Submittal and RFI types. When the event's type is missing from the
        ' list, it is looked up in the full event_type table and appended, or appended with empty
        ' text, so the FindByValue call below finds an item.
        Dim dr() As DataRow = CType(DDType.DataSource, DataTable).Select("event_type_id = '" & tbldetails.Rows(0)("event_type_id").ToString & "'")
        If dr Is Nothing OrElse dr.Length = 0 Then
            dr = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "SELECT event_type_id,name FROM event_type;").Select("event_type_id = '" & tbldetails.Rows(0)("event_type_id").ToString & "'")
            If dr IsNot Nothing AndAlso dr.Length > 0 Then
                Dim objItem As New System.Web.UI.WebControls.ListItem(dr(0)("name").ToString, dr(0)("event_type_id").ToString)
                DDType.Items.Add(objItem)
            Else
                Dim objItem As New System.Web.UI.WebControls.ListItem("", tbldetails.Rows(0)("event_type_id").ToString)
                DDType.Items.Add(objItem)
            End If
        End If

        ' The DBNull test must come first because casting DBNull to Guid throws. An RFI link takes
        ' precedence when both ids are set.
        If tbldetails.Rows(0)("rfi_id") IsNot DBNull.Value AndAlso CType(tbldetails.Rows(0)("rfi_id"), Guid) <> Guid.Empty Then
            lnkViewSubmittal.Style.Add("display", "block")
            lnkViewSubmittal.Text = "View RFI"
            lnkViewSubmittal.ToolTip = "View the RFI for this event"
            lnkViewSubmittal.Attributes.Add("onclick", "window.open('../Project/ProjectRFIDetailview.aspx?LogPage=Events&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&EventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&RFI_ID=" & tbldetails.Rows(0)("rfi_id").ToString & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")
        ElseIf tbldetails.Rows(0)("submittal_id") IsNot DBNull.Value AndAlso CType(tbldetails.Rows(0)("submittal_id"), Guid) <> Guid.Empty Then
            lnkViewSubmittal.Style.Add("display", "block")
            lnkViewSubmittal.Text = "View Submittal"
            lnkViewSubmittal.ToolTip = "View the Submittal for this event"
            lnkViewSubmittal.Attributes.Add("onclick", "window.open('../Project/ProjectSubmittalDetailview.aspx?LogPage=Events&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&EventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&submittalID=" & tbldetails.Rows(0)("submittal_id").ToString & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');")
        End If

        ' A DropDownList may have only one selected item, so the current item is cleared before
        ' the event's type is selected. Otherwise rendering fails.
        DDType.SelectedItem.Selected = False
        DDType.Items.FindByValue(tbldetails.Rows(0)("event_type_id").ToString).Selected = True
        txtEventID.Text = tbldetails.Rows(0)("name").ToString

        ' event_date only decides whether a date is shown; the text comes from start_datetime.
        ' When the session has a time zone id, the stored value is treated as UTC and converted
        ' with the TimeZoneInfo kept in Session("TimeZone"), so both session entries must be set
        ' together. "d" is the current culture's short date.
        If tbldetails.Rows(0)("event_date").ToString <> "" Then
            If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
                'for display the date in client time zone
                Dim startdate_crrTimeZone As DateTime
                startdate_crrTimeZone = System.TimeZoneInfo.ConvertTimeFromUtc(CType(tbldetails.Rows(0)("start_datetime"), DateTime), CType(Session("TimeZone"), TimeZoneInfo))
                txtDate.Text = Format(CDate(startdate_crrTimeZone.ToString), "d")
            Else
                txtDate.Text = Format(CDate(tbldetails.Rows(0)("start_datetime").ToString), "d")
            End If
        End If

        If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
            'for display the time in client time zone
            If tbldetails.Rows(0)("start_time").ToString <> "" Then
                ' Overwrites the in-memory start_time and end_time with the converted full
                ' date-times so that the formatting below shows local times. The database is not
                ' changed. Example: 14:00 UTC in a zone at UTC-5 is shown as "09:00 AM".
                tbldetails.Rows(0)("start_time") = System.TimeZoneInfo.ConvertTimeFromUtc(Convert.ToDateTime(tbldetails.Rows(0)("start_datetime")), CType(Session("TimeZone"), TimeZoneInfo))
            End If
            If tbldetails.Rows(0)("end_time").ToString <> "" Then
                tbldetails.Rows(0)("end_time") = System.TimeZoneInfo.ConvertTimeFromUtc(Convert.ToDateTime(tbldetails.Rows(0)("end_datetime")), CType(Session("TimeZone"), TimeZoneInfo))
            End If
        End If

        If tbldetails.Rows(0)("start_time").ToString <> "" Then
            txtStartTime.Text = Format(CDate(tbldetails.Rows(0)("start_time").ToString), "hh:mm tt")
        End If

        If tbldetails.Rows(0)("end_time").ToString <> "" Then
            txtEndTime.Text = Format(CDate(tbldetails.Rows(0)("end_time").ToString), "hh:mm tt")
        End If

        ' Appending "" turns a DBNull duration into an empty text box.
        txtHrs.Text = tbldetails.Rows(0)("duration") & ""

        ' All-day events make both time boxes read-only on the client. Other events remove that
        ' attribute in case it was set earlier.
        If tbldetails.Rows(0)("flag_all_day_event") & "" = "1" Then
            ChkAllDay.Checked = True
            txtStartTime.Attributes.Add("readonly", "true")
            txtEndTime.Attributes.Add("readonly", "true")
        Else
            ChkAllDay.Checked = False
            txtStartTime.Attributes.Remove("readonly")
            txtEndTime.Attributes.Remove("readonly")
        End If

        If tbldetails.Rows(0)("flag_sync") & "" = "1" Then
            chkOutlook.Checked = True
        Else
            chkOutlook.Checked = False
        End If


        If tbldetails.Rows(0)("flag_repeating_event") & "" = "1" Then
            ' Client script reads this hidden flag as "1&" for a repeating event and "0&"
            ' otherwise.
            hdnchkflag.Value = "1&"
        Else
            hdnchkflag.Value = "0&"
        End If

        If tbldetails.Rows(0)("flag_progress_done") & "" = "1" Then

            chkstatus.Checked = True

        Else
            chkstatus.Checked = False

        End If

        hdnSavedEvent_id.Value = pEventID.ToString
        ' Types other than the one whose id is given here, Submittal and RFI show the check box
        ' and their stored status. Submittal and RFI keep their stored status in ViewState for
        ' DDType_SelectedIndexChanged and display only "Pending" or nothing. The remaining type
        ' leaves the check box as it was.
        If tbldetails.Rows(0)("event_type_id").ToString() & "" <> "00000003-0000-0000-0000-000000000000" And DDType.SelectedItem.Text <> "Submittal" And DDType.SelectedItem.Text <> "RFI" Then
            chkstatus.Visible = True
            restoreStatus(tbldetails.Rows(0)("clc_eventstatus").ToString)

        ElseIf DDType.SelectedItem.Text = "Submittal" Or DDType.SelectedItem.Text = "RFI" Then
            ViewState("SUBRFIclc_eventstatus") = tbldetails.Rows(0)("clc_eventstatus").ToString
            If (ViewState("SUBRFIclc_eventstatus") & "" = "" Or ViewState("SUBRFIclc_eventstatus") = "Pending") Then
                restoreStatus("Pending")
            Else
                restoreStatus("")
            End If


            chkstatus.Visible = False
        End If

        txtDescription.Text = tbldetails.Rows(0)("description") & ""
        hdnuserid.Value = tbldetails.Rows(0)("created_by_id").ToString
        ' Setting hdnEventId here is what lets the refill in Page_Load add the event's own project
        ' to an active-only list.
        hdnEventId.Value = pEventID
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "key", "Save()", True)



    End Sub

    ''' <summary>
    ''' Fills a dropdown chosen by its control ID; any other ID returns at once. For projects,
    ''' DDProjectID (sorted by number) and ddProjectName (sorted by name) are bound from one view
    ''' and each gets a blank first item. For types, DDType is bound to the table itself and its
    ''' first item is selected.
    ''' </summary>
    Private Sub fp_FillDropDowns(ByVal pDropDown As DropDownList)
        Dim strSQL As String = String.Empty
        Dim dt As DataTable
        Dim dView As DataView
        Dim strTextField As String = String.Empty
        Dim strValueField As String = String.Empty
        Select Case pDropDown.ID
            Case "DDProjectID"
                ''Code for Getting Default Project

                If chkActiveOnly.Checked Then
                    strSQL = "SELECT project_id, project_number, project_name FROM Project WHERE status = 'Active'"
                    ' In edit mode with a known event, the event's own project is OR-ed into the
                    ' active-only filter so an inactive project stays selectable. An empty result
                    ' or the empty Guid adds nothing.
                    If ViewState("Mode") IsNot Nothing AndAlso ViewState("Mode").ToString().ToUpper() = "EDIT" AndAlso hdnEventId.Value <> String.Empty Then
                        Dim eventProjectID As String = "SELECT project_id FROM [event] WHERE event_id = '" & ff_SqlEventID(hdnEventId.Value) & "'"
                        eventProjectID = gf_ExecuteQueryScalar(eventProjectID, clsEvents.Connection)

                        If eventProjectID <> Guid.Empty.ToString() And eventProjectID <> String.Empty Then
                            strSQL = strSQL & " OR project_id = '" & eventProjectID & "'"
                        End If
                    End If

                Else
                    strSQL = "SELECT project_id, project_number, project_name FROM Project"
                End If

                strTextField = "project_number"
                strValueField = "project_id"
                ddProjectName.DataTextField = "project_name"
                ddProjectName.DataValueField = "project_id"
            Case "DDType"
                strSQL = "SELECT event_type_id, name FROM event_type WHERE name not in ('Submittal', 'RFI') order by sort_order"
                strTextField = "name"
                strValueField = "event_type_id"
            Case Else
                Exit Sub
        End Select
        dt = gf_GetDataTable2(clsEvents.Connection(), strSQL)
        dView = New DataView(dt)
        pDropDown.DataTextField = strTextField
        pDropDown.DataValueField = strValueField

        If pDropDown.ID = "DDProjectID" Then
            ' DataBind copies the items at bind time, so re-sorting the same view for the second
            ' list does not reorder the first.
            dView.Sort = "project_number ASC"
            pDropDown.DataSource = dView
            pDropDown.DataBind()

            dView.Sort = "project_name ASC"
            ddProjectName.DataSource = dView
            ddProjectName.DataBind()

            ' The blank item at index 0 means no project. lnkSave_Click saves a blank selection as
            ' Guid.Empty for a new event.
            pDropDown.Items.Insert(0, "")
            ddProjectName.Items.Insert(0, "")
        Else

            ' DDType is bound to the DataTable itself rather than a view, because fp_FillDetails
            ' casts its DataSource back to DataTable.
            pDropDown.DataSource = dt
            pDropDown.DataBind()

            pDropDown.SelectedIndex = 0
        End If

    End Sub
    'Fill Assigned Documents
    Private Sub fp_fillAssignedDocuments()

        Dim strSQL As String = ""

        ' Lists only active, non-folder documents linked through event_document. When the query
        ' returns no rows the grid is left as it was.
        If Request.QueryString("pEventID") IsNot Nothing Then
            strSQL = "SELECT ed.event_document_id,  d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon " _
                    & ", d.title as 'Title', d.description as 'Description'" _
                    & ",d.file_unc_path,d.clc_project_number, d.clc_project_name, "

            strSQL = strSQL & "d.clc_file_type ,d.document_date as 'Date', d.created_by_id " _
                  & "FROM document d " _
                  & "LEFT JOIN document_project b ON  d.document_id = b.document_id " _
                  & "LEFT JOIN event_document ed  ON  d.document_id= ed.document_id "

            strSQL = strSQL & "WHERE  ed.event_id = '" & ff_SqlEventID(Request.QueryString("pEventID")) & "' " _
             & "and d.document_status = 'Active' and (d.is_folder is null or d.is_folder=0);"


            Dim dtDoc As DataTable = New DataTable
            dtDoc = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

            If Not dtDoc Is Nothing AndAlso dtDoc.Rows.Count > 0 Then
                grid_Documents.DataSource = dtDoc
                grid_Documents.DataBind()
            End If
        End If

    End Sub

    Private Sub PopulateValueListWithTimes()


    End Sub

    Private Sub AssignSampleDataToDocs()


    End Sub

    Protected Sub ImageBtnSave_Click(sender As Object, e As ImageClickEventArgs) Handles ImageBtnSave.Click

        ' The image button and the link share one save path; the arguments are not used there.
        lnkSave_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' This method saves data returned from the GUI model to the database
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e" type="EventArgs"></param>
    ''' <remarks>
    ''' This method will execute saverecord method in clsEvents class
    ''' </remarks>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click

        'Clear
        hdnBufferState.Value = 0

        'event object declaration
        Dim newEvent As New clsEvents
        ' Captured before the save changes Mode to "Update", so the closing message still knows
        ' whether the event was new.
        Dim lb_NewMode As Boolean = (ViewState("Mode") = "New")

        If ViewState("Mode") = "New" Then

            'Populate  properties from UI components
            With newEvent
                Dim strCount As String

                ' The proposed id is MAX(event_id) plus one, for example 57 gives 58. An empty
                ' result is set to 1 first, giving 2. After saving, the stored id is read back by
                ' GUIDevent_id rather than taken from this value.
                strCount = gf_ExecuteQueryScalar("Select MAX(event_id) FROM event", clsEvents.Connection)

                If strCount.Trim = "" Then
                    strCount = 1
                End If

                Dim lds_Event_Id As Integer
                lds_Event_Id = CInt(strCount) + 1


                .Event_id = lds_Event_Id

                ' A blank project selection saves as Guid.Empty.
                If DDProjectID.SelectedValue <> "" Then
                    .ProjectID = Guid.Parse(DDProjectID.SelectedValue)
                Else
                    .ProjectID = Guid.Empty
                End If

                .ol_client_id = Session("gs_ol_client")
                .userid = Guid.Parse(Session("gs_user_id"))
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .Event_Title = Me.txtEventID.Text

                ' The description is capped at 1000 characters, and the inner If turns a Nothing
                ' text into "" before its length is read.
                .EventDescription = If((If(Me.txtDescription.Text, "")).Length > 1000, Me.txtDescription.Text.Substring(0, 1000), Me.txtDescription.Text)

                'New Event window - Type is not updated
                .EventType = Me.DDType.SelectedItem.Text

                .flag_progress_done = If(chkstatus.Checked = True, 1, 0)

                ' Ticked To Do maps to "Done" and ticked Milestone to "Achieved"; unticked maps to
                ' "Pending". A ticked box on any other type leaves clc_eventstatus unassigned
                ' here.
                If chkstatus.Checked Then

                    If DDType.SelectedItem.Text = "To Do" Then
                        .clc_eventstatus = "Done"
                    End If
                    If DDType.SelectedItem.Text = "Milestone" Then
                        .clc_eventstatus = "Achieved"
                    End If
                Else
                    .clc_eventstatus = "Pending"
                End If

                ' Ordinary types show the check box and label. Submittal and RFI are forced back
                ' to "Pending" when the mapping gave "Done", "Achieved" or an empty status.
                ' Anything else, such as Appointment, saves an empty status.
                If DDType.SelectedItem.Text <> "Appointment" And DDType.SelectedItem.Text <> "Submittal" And DDType.SelectedItem.Text <> "RFI" Then
                    chkstatus.Visible = True
                    Call restoreStatus(.clc_eventstatus)
                ElseIf DDType.SelectedItem.Text = "Submittal" Or DDType.SelectedItem.Text = "RFI" Then
                    If .clc_eventstatus = "Done" Or .clc_eventstatus = "Achieved" Or .clc_eventstatus = "" Then
                        .clc_eventstatus = "Pending"
                    End If
                Else
                    .clc_eventstatus = ""
                End If

                .EventDate = DateTime.Now

                ' TryParse writes its result back through the EventDate property, parsing with the
                ' current culture.
                Call DateTime.TryParse(txtDate.Text, .EventDate)

                .EventStartTime = Me.txtStartTime.Text
                .EventEndTime = Me.txtEndTime.Text

                ' CDbl throws on text that is not numeric. An empty hours box saves 0.
                If txtHrs.Text <> "" Then
                    .EventHrs = CDbl(txtHrs.Text)
                Else
                    .EventHrs = 0
                End If
                .EventAllDay = Me.ChkAllDay.Checked
                .ProjectName = ddProjectName.SelectedItem.Text
                .ProjectNumber = DDProjectID.SelectedItem.Text
                .IsEventRepeating = False
                ' An empty type value leaves Event_Type_ID unset on the object.
                If DDType.SelectedValue & "" <> "" Then .Event_Type_ID = Guid.Parse(DDType.SelectedValue)
                'Rev 7-10-2013 Setting to the get the current time for create date and modify date
                .create_date = DateTime.Now
                .modify_date = DateTime.Now

                .clc_flag_outlook = If(chkOutlook.Checked = True, 1, 0)

                'Rev 10-1-2013
                .GUIDevent_id = Guid.NewGuid()

                'Save the data 
                If .SaveRecord("", "") Then
                    hdnSavedEvent_id.Value = .Event_id
                    ViewState("sEventID") = gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & newEvent.GUIDevent_id.ToString() & "';", clsEvents.Connection)
                    ' From here on the page is in update mode, so the next save takes the else
                    ' branch.
                    ViewState("Mode") = "Update"
                    hdnEventId.Value = ViewState("sEventID").ToString()
                    LnkRepeatEvent.Enabled = True
                Else
                    Exit Sub
                End If
            End With

            'WE should save the attendee values  as well
            Dim lobj_EventAttendee As New clsEvent_Attendees
            'Get the project team assigned automatically
            lobj_EventAttendee.Event_id_Attendee = CInt(ViewState("sEventID").ToString())
            lobj_EventAttendee.user_id_Attendee = System.Web.HttpContext.Current.Session("gs_user_id")
            lobj_EventAttendee.clc_user_name_Attendee = System.Web.HttpContext.Current.Session("UserName")
            'this function  adds the team members and contact attendees automatically
            lobj_EventAttendee.Insert_AssignProjectContactstoAsAttendee("Team")

            'if we drag and drop a contact event the attendee should be automatically added
            If Request.QueryString("ContactAttendee") IsNot Nothing AndAlso Request.QueryString("ContactAttendee") <> "" Then
                Dim lobj_EventAttendee1 As New clsEvent_Attendees

                lobj_EventAttendee1.Event_id_Attendee = CInt(ViewState("sEventID").ToString())
                lobj_EventAttendee1.contact_id_Attendee = Request.QueryString("ContactAttendee")
                lobj_EventAttendee1.clc_user_name_Attendee = gf_ExecuteQueryScalar("SELECT Contact_Name FROM Contact WHERE Contact_ID='" & Request.QueryString("ContactAttendee").Replace("'", "''") & "'", Session("cnGlobal")) & ""
                lobj_EventAttendee1.Insert_AssignProjectContactstoAsAttendee("")
            End If
            'Add the Event_id to the event list
            If Session("EventListIDs") & "" <> "" Then
                Session("EventListIDs") += "|." & ViewState("sEventID").ToString()
            Else
                Session("EventListIDs") = ViewState("sEventID").ToString()
            End If

            'Reload the calendar page and the current event details page
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refreshparent", "window.close; window.parent.location ='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & ViewState("sEventID").ToString() & "&Page=Calendar';", True)
        Else
            With newEvent
                ' When no project is selected, ProjectID is left at whatever clsEvents holds by
                ' default.
                If DDProjectID.SelectedValue IsNot Nothing AndAlso DDProjectID.SelectedValue <> "" Then
                    .ProjectID = Guid.Parse(DDProjectID.SelectedValue)
                End If
                .Event_Title = Me.txtEventID.Text
                .EventDescription = If((If(Me.txtDescription.Text, "")).Length > 1000, Me.txtDescription.Text.Substring(0, 1000), Me.txtDescription.Text)

                .EventType = Me.DDType.SelectedItem.Text
                .EventDate = DateTime.Now

                Call DateTime.TryParse(txtDate.Text, .EventDate)

                .EventStartTime = Me.txtStartTime.Text
                .EventEndTime = Me.txtEndTime.Text

                If Me.txtHrs.Text <> "" Then
                    .EventHrs = CDbl(txtHrs.Text)
                Else
                    .EventHrs = 0
                End If
                .EventAllDay = Me.ChkAllDay.Checked

                ' Same status mapping as for a new event, except that Submittal and RFI also end
                ' with an empty status in this branch.
                If chkstatus.Checked Then

                    If Me.DDType.SelectedItem.Text = "To Do" Then
                        .clc_eventstatus = "Done"
                    End If
                    If Me.DDType.SelectedItem.Text = "Milestone" Then
                        .clc_eventstatus = "Achieved"
                    End If

                Else
                    .clc_eventstatus = "Pending"
                End If

                If DDType.SelectedItem.Text <> "Appointment" And DDType.SelectedItem.Text <> "Submittal" And DDType.SelectedItem.Text <> "RFI" Then
                    chkstatus.Visible = True
                    Call restoreStatus(.clc_eventstatus)

                Else
                    .clc_eventstatus = ""

                End If
                .flag_progress_done = If(chkstatus.Checked = True, 1, 0)

                .ProjectName = ddProjectName.SelectedItem.Text
                .ProjectNumber = DDProjectID.SelectedItem.Text
                'Rev 7-10-2013 Setting the modify date to the current time
                .modify_date = DateTime.Now


                '*hdnRepeating.vaue has a number when the event is repeating
                If IsNothing(hdnRepeating.Value) Or hdnRepeating.Value = "" Or hdnRepeating.Value = "0" Then
                    .IsEventRepeating = False
                Else
                    .IsEventRepeating = True
                End If

                If DDType.SelectedValue <> "" Then .Event_Type_ID = Guid.Parse(DDType.SelectedValue)

                If .IsEventRepeating = True Then
                    .IsUpdateWholeEventSeries = True
                Else
                    .IsUpdateWholeEventSeries = False
                End If

                .clc_flag_outlook = If(chkOutlook.Checked = True, 1, 0)

                ' The selected date from the request goes to SaveRecord with the event id. A
                ' failed save ends the method before the sync and grid refresh.
                If Not .SaveRecord(ViewState("sEventID").ToString(), Request.Params("pSelectedDate")) Then Exit Sub

                hdnSavedEvent_id.Value = ViewState("sEventID").ToString()

                ' Calling the check box handler directly writes the sync option for this event and
                ' every event in its series.
                Call chkOutlook_CheckedChanged(Nothing, Nothing)

                'Rev 1-29-14 force update
                Call gf_ExecuteQuery(clsEvents.Connection(), "UPDATE event SET clc_flag_outlook = " & .clc_flag_outlook & " WHERE event_recurrence_id in (select event_recurrence_id from event where event_id=" & ViewState("sEventID").ToString() & ")")

                Call fp_SetSlipAttribute()

                Call Assign_DatasourcesToAssignGrids()

            End With
        End If

        ' lb_NewMode picks "saved" or "updated" for the client message function.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & If(lb_NewMode, "Event Saved Successfully.", "Event Updated Successfully.") & "','MID'); </script>")

    End Sub


    ''' <summary>
    ''' This method will return value from the object in VARCHAR
    ''' </summary>
    ''' <param name="objParam" type="Object"></param>
    ''' <returns type="Boolean">
    ''' False  - if Object is either Null or DBNull
    ''' The value as a Boolean - if Object is not DBNull (a flag bound to a check box)
    ''' </returns>
    ''' <remarks>
    ''' IsDBNULl checks if the object which is resulted from the table is null
    ''' </remarks>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        ' DBNull gives False. Other values go through VB's late-bound Boolean conversion, so 1 or
        ' "1" gives True and 0 or "0" gives False. Text such as "abc" throws inside and returns
        ' False.
        Try

            If IsDBNull(objParam) Then
                Return False
            Else
                Return objParam
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------
    ' Procedure Name: fp_GetEventDetailsInGrid  
    '
    ' Description: This procedure will get the event details from the database 
    '              based on value passed as argument (dDate) 

    ' Arguments: ldt_date

    ' Returns:  None
    '------------------------------------------------------------------------------
    Public Sub fp_GetEventDetailsInGrid(ByVal dDate As Date, Optional ByVal PageNumber As Integer = 0)

        Dim rspEvents As DataSet = New DataSet()
        Dim tblEvents As DataTable = Nothing
        Dim rowEvent As DataRow = Nothing
        Dim strSQL As String
        Dim rspTemp As SqlDataReader
        Dim ll_Temp() As Integer
        Dim llmaxValue As Integer

        Try
            ' A time-only VB date literal stands for the default Date value, so an unset dDate is
            ' replaced by today.
            If dDate = #12:00:00 AM# Then
                dDate = Today
            End If
        Catch

        End Try


        'Create a table to show events from all needed tables
        tblEvents = New DataTable
        tblEvents.Columns.Add("Description", Type.GetType("System.String"))
        tblEvents.Columns.Add("StartTime", Type.GetType("System.String"))
        tblEvents.Columns.Add("EndTime", Type.GetType("System.String"))
        tblEvents.Columns.Add("Busy", Type.GetType("System.Boolean"))
        tblEvents.Columns.Add("Repeated", Type.GetType("System.Boolean"))
        tblEvents.Columns.Add("CalendarDetailID", Type.GetType("System.String"))
        tblEvents.Columns.Add("StartDate", Type.GetType("System.DateTime"))
        tblEvents.Columns.Add("EndDate", Type.GetType("System.DateTime"))

        'Get the calendar events
        Dim lb_Recurring As Boolean = ff_getRecurringCalDetails(dDate, "abc", ll_Temp, CShort(0))

        Try

            'Get every calendar details record for each applicable event
            strSQL = "SELECT Event.*, " & _
                     " Events_Recurrence.Events_Recurrence_id " & _
                     "FROM Events " & _
                     "LEFT JOIN  Events_Recurrence " & _
                     "ON Events.Recurrence_id=Events_Recurrence.Recurrence_id "

            ' The comparison uses the date's OLE Automation number less 2, written as a plain
            ' number in the SQL.
            strSQL = strSQL & "Where Events.start_datetime=" & dDate.ToOADate() - CDbl(2)

            Dim lobjCommand As New SqlCommand(strSQL, clsEvents.Connection())

            rspTemp = lobjCommand.ExecuteReader()

            While rspTemp.Read()
                ' Repeated rows are skipped in this pass because the recurrence pass below adds
                ' them.
                If Not rspTemp("isRepeated") Then
                    'Added to table
                    rowEvent = tblEvents.NewRow
                    rowEvent.Item(0) = rspTemp("Description")
                    rowEvent.Item(1) = Format(rspTemp("StartTime"), "T")
                    rowEvent.Item(2) = Format(rspTemp("EndTime"), "T")
                    rowEvent.Item(3) = rspTemp("Busy")
                    rowEvent.Item(4) = rspTemp("isRepeated")
                    rowEvent.Item(5) = rspTemp("CalendarDetailID")
                    rowEvent.Item(6) = rspTemp("StartDate")
                    rowEvent.Item(7) = rspTemp("EndDate")
                    tblEvents.Rows.Add(rowEvent)
                End If
            End While

            rspTemp.Close()
            'Revision 7-11-07 TimeLok 8.9.1.9.0.0 Read not thrown properly
            If lb_Recurring Then
                'Add events' data to the table
                strSQL = "Select Events.*," & _
                         "Events_Recurrence.* " & _
                         "From Events,Events_Recurrence " & _
                         "Where Events.Event_id IN ("
                ' Builds a comma list from the ids. Example: {5, 9} gives "IN (5,9)"; the comma is
                ' left off after the last element.
                llmaxValue = UBound(ll_Temp)
                For llcounter As Integer = 0 To llmaxValue
                    strSQL = strSQL & ll_Temp(llcounter)
                    If llcounter <> UBound(ll_Temp) Then
                        strSQL = strSQL & ","
                    End If
                Next
                strSQL = strSQL & ") And Events_Recurrence.Event_Recurrence_id=Events.Event_Recurrence_id"

                Dim lobjCommand1 As New SqlCommand(strSQL, clsEvents.Connection())

                rspTemp = lobjCommand1.ExecuteReader()


                While rspTemp.Read()

                    rowEvent = tblEvents.NewRow
                    rowEvent.Item(0) = rspTemp("Description")
                    rowEvent.Item(1) = Format(rspTemp("StartTime"), "T")
                    rowEvent.Item(2) = Format(rspTemp("EndTime"), "T")
                    rowEvent.Item(3) = rspTemp("Busy")
                    rowEvent.Item(4) = rspTemp("isRepeated")
                    rowEvent.Item(5) = rspTemp("Event_id")
                    rowEvent.Item(6) = rspTemp("StartDate")
                    rowEvent.Item(7) = rspTemp("EndDate")
                    tblEvents.Rows.Add(rowEvent)

                End While

            End If

            'Rev 7-10-07 TimeLok 8.9.1.9.0.2 Read was not thrown correctly
            rspEvents = New DataSet()
            rspEvents.Tables.Add(tblEvents)

            'Get the interesting columns
            Dim dv As DataView = tblEvents.DefaultView

            ' Sorts only when a sort field is set. With toggle False the order is descending.
            If sortfield <> "" Then
                If toggle Then
                    dv.Sort = sortfield & " ASC"
                Else
                    dv.Sort = sortfield & " DESC"
                End If
            End If

            Exit Sub
        Catch ex As Exception
            Exit Sub
        Finally
            tblEvents = Nothing
            rowEvent = Nothing
            ' The reader is closed in Finally so that an exception while reading does not leave it
            ' open. Exceptions otherwise end the method quietly.
            If rspTemp IsNot Nothing Then rspTemp.Close()
        End Try

    End Sub



    '------------------------------------------------------------------------------
    ' Procedure Name: ff_getRecurringCalDetails()
    '
    ' Description: This function gets all the repeating calendar event details
    '              associated with the specified calendar.
    '
    ' Arguments: ldt_date
    '            ls_CalendarID
    '            pl_calID() - callculted result variable
    '            ps_busyOption -  in_progress (0), busy (1), free (2)
    '
    ' Returns:  calculated calendar IDs
    '------------------------------------------------------------------------------
    Public Function ff_getRecurringCalDetails(ByVal ldt_Date As Date, _
                                          ByVal ls_CalendarID As String, _
                                          ByRef pl_calID() As Integer, _
                                         Optional ByVal pBusyOption As Short = 0) As Boolean
        'String for SQL
        Dim ls_SQL As String
        ' Returns True when any repeating event covering ldt_Date matches its pattern on that
        ' date, and puts the matching ids into pl_calID.
        Dim lb_Condition As Boolean
        Dim ll_CalDetail As Short
        Dim ll_Frequency As Short
        Dim ll_DayDiff As Short
        Dim ll_value2 As Short
        Dim ll_Value3 As Short
        Dim ll_MonthCounter As Short
        Dim lb_Applied As Boolean = False
        'Counter
        ll_CalDetail = 0

        ls_SQL = "Select Event.*,Event_Recurrence.* " & _
                 "From Event,Event_Recurrence " & _
                 "Where Event.Start_datetime <= " & CStr(ldt_Date.ToOADate) & _
                 " And Event.end_datetime >= " & CStr(ldt_Date.ToOADate)
        ls_SQL = ls_SQL + " And Event.flag_repeating_event <> 0 And Event.Recurrence_id=Event_Recurrence.Recurrence_id "

        'Get recurring details associated with the defined calendar
        Dim ltable As DataTable
        Dim li_Row As Integer
        Dim lc_connection As SqlClient.SqlConnection = clsEvents.Connection
        ltable = gf_GetDataTable2(lc_connection, ls_SQL)
        'Revision 6-28-2007 TimeLk 8.9.1.9.0.0 Queries Repeating event
        For li_Row = 0 To (ltable.Rows.Count - 1)
            lb_Condition = False
            ' Daily with patternType 1: frequency 1 matches every day; otherwise the day count
            ' since the start must divide evenly. Comparing with False works because False
            ' converts to 0. Example: start on the 1st, date the 7th, frequency 3 gives 6 Mod 3 =
            ' 0, a match. Any other patternType matches Monday to Friday (Weekday 2-6). A
            ' frequency of 0 makes Mod throw.
            If ltable.Rows(li_Row).Item("pattern") = "Daily" Then
                If ltable.Rows(li_Row).Item("patternType") = 1 Then
                    ll_Frequency = Val(ltable.Rows(li_Row).Item("frequency"))
                    If ll_Frequency = 1 Then
                        lb_Condition = True
                    Else
                        ll_DayDiff = DateDiff(DateInterval.Day, CDate(ltable.Rows(li_Row).Item("start_datetime")), ldt_Date)
                        If (CShort(ll_DayDiff Mod ll_Frequency)) = False Then
                            lb_Condition = True
                        Else
                            lb_Condition = False
                        End If
                    End If
                Else
                    ll_Frequency = Weekday(ldt_Date)
                    If ll_Frequency <> 1 And ll_Frequency <> 7 Then
                        lb_Condition = True
                    Else
                        lb_Condition = False
                    End If
                End If
            ElseIf ltable.Rows(li_Row).Item("pattern") = "Weekly" Then
                ' The frequency is in weeks, so it is turned into days. A remainder below 7 means
                ' the date lies in an active week. Example: every 2 weeks gives 14, so day 15
                ' (remainder 1) is in an active week and day 8 is not. The day then matches when
                ' days_of_week has any character at the Weekday position; Mid gives "" only past
                ' the end of the string.
                ll_Frequency = Val(ltable.Rows(li_Row).Item("frequency"))
                ll_Frequency = ll_Frequency * 7
                ll_DayDiff = DateDiff(DateInterval.Day, CDate(ltable.Rows(li_Row).Item("start_datetime")), ldt_Date)
                If (CShort(ll_DayDiff Mod ll_Frequency)) < 7 Then
                    ll_DayDiff = Weekday(ldt_Date)
                    If Mid(ltable.Rows(li_Row).Item("days_of_week"), ll_DayDiff, 1) <> "" Then
                        lb_Condition = True
                    Else
                        lb_Condition = False
                    End If
                Else
                    lb_Condition = False
                End If
            ElseIf ltable.Rows(li_Row).Item("pattern") = "monthly" Then
                ' patterntype 1: the day of the month must equal frequency, and the months since
                ' StartDate must be a multiple of Value2. Example: frequency 15, Value2 3,
                ' StartDate in March and date 15 June gives 3 Mod 3 = 0, a match.
                If ltable.Rows(li_Row).Item("patterntype") = 1 Then
                    ll_Frequency = CShort(ltable.Rows(li_Row).Item("frequency"))
                    ll_DayDiff = Day(ldt_Date)
                    If ll_Frequency = ll_DayDiff Then
                        ll_value2 = CShort(ltable.Rows(li_Row).Item("Value2"))
                        ll_DayDiff = DateDiff(DateInterval.Month, CDate(ltable.Rows(li_Row).Item("StartDate")), ldt_Date)

                        If CShort(ll_DayDiff Mod ll_value2) = 0 Then
                            lb_Condition = True
                        Else
                            lb_Condition = False
                        End If
                    Else
                        lb_Condition = False
                    End If
                Else
                    ' Other monthly rules pass Value1+Value2 as a code to ValidateMonthlyValue
                    ' when the months since StartDate are a multiple of Value3.
                    ll_Frequency = Val(ltable.Rows(li_Row).Item("Value1"))
                    ll_value2 = Val(ltable.Rows(li_Row).Item("Value2"))
                    ll_Value3 = Val(ltable.Rows(li_Row).Item("Value3"))

                    ll_DayDiff = DateDiff(DateInterval.Month, CDate(ltable.Rows(li_Row).Item("StartDate")), ldt_Date)
                    If (CShort(ll_DayDiff Mod ll_Value3)) = False Then
                        ll_Frequency = CShort(ll_Frequency + ll_value2)
                        If ValidateMonthlyValue(ldt_Date, ll_Frequency) Then
                            lb_Condition = True
                        Else
                            lb_Condition = False
                        End If
                    Else
                        lb_Condition = False
                    End If
                End If
            ElseIf ltable.Rows(li_Row).Item("RepeatType") = 4 Then
                If ltable.Rows(li_Row).Item("OptionSelected") = 1 Then
                    ll_value2 = CShort(ltable.Rows(li_Row).Item("Value2"))
                    ll_DayDiff = Day(ldt_Date)
                    If ll_value2 = ll_DayDiff Then
                        ll_DayDiff = Month(ldt_Date)
                        ll_Value3 = Val(ltable.Rows(li_Row).Item("Value1"))
                        If ll_DayDiff = ll_Value3 Then
                            lb_Condition = True
                        Else
                            lb_Condition = False
                        End If
                    Else
                        lb_Condition = False
                    End If
                Else
                    ll_Value3 = Month(ldt_Date)
                    If ll_Value3 = Val(ltable.Rows(li_Row).Item("Value3")) Then
                        ll_Frequency = Val(ltable.Rows(li_Row).Item("Value1"))
                        ll_value2 = Val(ltable.Rows(li_Row).Item("Value2"))
                        ll_Frequency = ll_Frequency + ll_value2
                        If ValidateMonthlyValue(ldt_Date, ll_Frequency) Then
                            lb_Condition = True
                        Else
                            lb_Condition = False
                        End If
                    Else
                        lb_Condition = False
                    End If
                End If
            End If
            'If the condition was valid then store the information in the array
            If lb_Condition Then
                ' Increment counter
                ll_CalDetail = ll_CalDetail + 1

                ' Increase array size
                ReDim Preserve pl_calID(ll_CalDetail - 1)

                ' The id column name depends on the data provider kept in the session.
                If Session("gs_DataProvider") = "SQL" Then
                    pl_calID(ll_CalDetail - 1) = CType(ltable.Rows(li_Row).Item("CalendarDetailID"), Int32)
                Else
                    pl_calID(ll_CalDetail - 1) = CType(ltable.Rows(li_Row).Item("CalendarDetails.CalendarDetailID"), Int32)
                End If

                ' Set function return as True

                lb_Applied = True
            End If
        Next li_Row
        ff_getRecurringCalDetails = lb_Applied
    End Function

    ''' <summary>
    ''' Checks whether pDate fits a code whose tens digit gives a week of the month and whose units
    ''' digit is Weekday+3. For example, 37 means the third Wednesday. Special units digits cover
    ''' the last day, weekdays and weekend days. Codes outside the handled cases fall through and
    ''' return False.
    ''' </summary>
    Public Function ValidateMonthlyValue(ByVal pDate As Date, ByVal pValue As Short) As Boolean
        Dim ll_SelectedValue As Short
        Dim ll_NextValue As Short
        Dim ll_SourceValue As Short
        Dim ll_WeekOfMonth As Short
        Dim ld_FirstDateOfMonth As Date
        Dim ll_TestValue As Short


        ld_FirstDateOfMonth = DateAdd(DateInterval.Day, 0 - (Day(pDate) - 1), pDate)
        ' Counts the Sunday boundaries between the 1st and pDate, because DateInterval.WeekOfYear
        ' counts from Sunday by default. When the 1st falls later in the week than pDate, the week
        ' value is lowered by one band. Example: the 1st is a Sunday and pDate is Wednesday the
        ' 18th; the count is 2, the 1st is not later, so the value is 30, and 30+(4+3) gives 37,
        ' the third Wednesday.
        ll_WeekOfMonth = DateDiff(DateInterval.WeekOfYear, ld_FirstDateOfMonth, pDate)
        'Set Algo value
        Select Case ll_WeekOfMonth

            Case 5
                ll_SourceValue = 50
            Case 4
                If (Weekday(ld_FirstDateOfMonth)) > (Weekday(pDate)) Then
                    ll_SourceValue = 40
                Else
                    ll_SourceValue = 50
                End If
            Case 3
                If (Weekday(ld_FirstDateOfMonth)) > (Weekday(pDate)) Then
                    ll_SourceValue = 30
                Else
                    ll_SourceValue = 40
                End If
            Case 2
                If (Weekday(ld_FirstDateOfMonth)) > (Weekday(pDate)) Then
                    ll_SourceValue = 20
                Else
                    ll_SourceValue = 30
                End If
            Case 1
                If Weekday(ld_FirstDateOfMonth) > Weekday(pDate) Then
                    ll_SourceValue = 10
                Else
                    ll_SourceValue = 20
                End If
            Case 0
                ll_SourceValue = 10
            Case Else
        End Select
        ' In the fourth or fifth band, a date whose next week lies in another month is marked -1,
        ' which means the last such weekday of the month.
        If ll_SourceValue = 40 Or ll_SourceValue = 50 Then
            If Month(pDate) <> Month(DateAdd(DateInterval.Day, 7, pDate)) Then
                ll_WeekOfMonth = -1
            End If
        End If

        'Calculate value from current date
        ll_TestValue = CShort(Weekday(pDate) + 3)
        ' For Saturday, Weekday+3 is 10, which carries into the tens digit. Saturday's units digit
        ' is therefore 0 and Sunday's is 4.
        ll_NextValue = CShort(ll_SourceValue + ll_TestValue)
        'Test for various cases

        'First check for a simple equality
        If ll_NextValue = pValue Then
            Return True
        ElseIf (Math.Abs(CShort(ll_NextValue - pValue))) = 10 And pValue > 40 And ll_WeekOfMonth = -1 Then

            Return True
        Else
            'Simply return false if values differ by a factor of 10
            If ll_NextValue \ 10 <> pValue \ 10 Then
                Return False
            Else
                Select Case pValue
                    ' For these codes the day of the month must equal the tens digit. Example: 21
                    ' matches only the 2nd.
                    Case 11, 21, 31, 41
                        ll_SelectedValue = CShort(Day(pDate))
                        If ll_SelectedValue = (pValue \ 10) Then
                            Return True
                        Else
                            Return False
                        End If
                    Case 51
                        ' 51 matches the last day of the month, found by checking that the next
                        ' day falls in another month.
                        ll_SelectedValue = CShort(Month(pDate))
                        If ll_SelectedValue <> Month(DateAdd(DateInterval.Day, 1, pDate)) Then
                            Return True
                        Else
                            Return False
                        End If
                    Case 12, 22, 32, 42, 52
                        ' Units digits 5-9 come from Monday to Friday, so codes ending in 2 match
                        ' weekdays.
                        ll_SelectedValue = CShort(ll_NextValue Mod 10)
                        If ll_SelectedValue > 4 And ll_SelectedValue < 10 Then
                            Return True
                        Else
                            Return False
                        End If
                    Case 13, 23, 33, 43, 53
                        ' Units digit 4 is Sunday and 0 is Saturday, so codes ending in 3 match
                        ' weekend days.
                        ll_SelectedValue = CShort(ll_NextValue Mod 10)
                        If ll_SelectedValue = 4 Or ll_SelectedValue = 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    Case Else

                End Select
            End If
        End If

    End Function

    Private Sub gridEventAttendee_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridEventAttendee.DeleteCommand
        ' The server repeats the slot-3 check, so the delete does not rely on the client-side
        ' guard added in ItemDataBound. Cell 0 holds event_attendee_id, which is wrapped in braces
        ' for the GUID literal.
        If Session("CalenderSec")(3) = "0" Then Exit Sub

        Dim lcs_DeleteAttendee As String = "delete from event_attendee where event_attendee_id='{" & e.Item.Cells(0).Text & "}'"
        gf_ExecuteQuery(Session("cnGlobal"), lcs_DeleteAttendee)
        Assign_DatasourcesToAssignGrids()
    End Sub

    Private Sub gridEventAttendee_UpdateCommand(source As Object, e As DataGridCommandEventArgs) Handles gridEventAttendee.UpdateCommand

        ' Saves only the description, with single quotes doubled. The grid is not rebound
        ' afterwards.
        Dim lcs_UpdateAttendee As String = "update event_attendee set description='" & CType(e.Item.FindControl("txtdescription"), TextBox).Text.Replace("'", "''") & _
                                           "' where event_attendee_id='{" & e.Item.Cells(0).Text & "}'"
        gf_ExecuteQuery(Session("cnGlobal"), lcs_UpdateAttendee)
    End Sub

    Protected Sub LnkAssignTeam_Click(sender As Object, e As EventArgs) Handles LnkAssignTeam.Click

        Dim lobj_EventAttendee As New clsEvent_Attendees
        Dim lb_user As Boolean
        Dim count As Integer


        ' Each row is synchronised with its box. Ticked rows are inserted through one shared
        ' object whose properties are overwritten per row; unticked rows delete that user from the
        ' event. Cell 0 holds the user id.
        For count = 0 To gridteam_projects.Items.Count - 1
            lb_user = CType(gridteam_projects.Items(count).FindControl("chkAssignTeam"), CheckBox).Checked

            If lb_user Then
                lobj_EventAttendee.Event_id_Attendee = CInt(ViewState("sEventID").ToString())
                lobj_EventAttendee.user_id_Attendee = gridteam_projects.Items(count).Cells(0).Text
                lobj_EventAttendee.clc_user_name_Attendee = CType(gridteam_projects.Items(count).FindControl("txtuser_logon"), TextBox).Text

                lobj_EventAttendee.Insert_AssignProjectContactstoAsAttendee("Team")
            Else
                ''Added 01/28/2013 - Delete Attendee when user tries to uncheck
                fp_DeleteAttendee(gridteam_projects.Items(count).Cells(0).Text)


            End If
        Next

        Assign_DatasourcesToAssignGrids()

    End Sub


    Protected Sub LnkAssignProjectContact_Click(sender As Object, e As EventArgs) Handles LnkAssignProjectContact.Click


        Dim lobj_EventAttendee As New clsEvent_Attendees
        Dim lb_user As Boolean
        Dim count As Integer

        ' Same pattern for contacts: ticked rows are inserted with the contact id from cell 0 and
        ' the name from cell 4, and unticked rows are deleted by contact id.
        For count = 0 To gridProjectContacts.Items.Count - 1
            lb_user = CType(gridProjectContacts.Items(count).FindControl("chkProjContact"), CheckBox).Checked
            If lb_user Then

                lobj_EventAttendee.Event_id_Attendee = CInt(ViewState("sEventID").ToString())
                lobj_EventAttendee.description_Attendee = ""
                lobj_EventAttendee.contact_id_Attendee = gridProjectContacts.Items(count).Cells(0).Text
                lobj_EventAttendee.clc_user_name_Attendee = gridProjectContacts.Items(count).Cells(4).Text

                lobj_EventAttendee.Insert_AssignProjectContactstoAsAttendee("")
            Else
                fp_DeleteAttendee(gridProjectContacts.Items(count).Cells(0).Text)
            End If
        Next

        Assign_DatasourcesToAssignGrids()

    End Sub

    'Delete attendee by contactID 
    Sub fp_DeleteAttendee(ByVal pEAID As String)
        ' Matches either column, so one id removes the attendee whether it was added as a user or
        ' as a contact.
        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM event_attendee WHERE event_id = " & ViewState("sEventID").ToString() & " AND (contact_id = '{" & pEAID & "}' OR user_id = '{" & pEAID & "}');")
    End Sub

    ''' <summary>
    ''' pFinalCall is False when the project dropdown handlers call this during the postback. The
    ''' date format is then left alone, because the real PreRender runs later in the page lifecycle
    ''' with the default True.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs, Optional pFinalCall As Boolean = True) Handles Me.PreRender

        Dim lb_assigncontactenable As Boolean = False
        Dim strEventType As String

        If ViewState("Mode") = "New" Then
            ' Defaults are filled only when the post did not come through postEventSourceID, so
            ' values typed during client-raised postbacks are kept.
            If Request.Form(postEventSourceID) Is Nothing Then

                txtDate.Text = Session("ClientDate").Date
            End If

            'For Display Grayed out text
            If ChkAllDay.Checked = True Then
                txtStartTime.Text = "12:00 AM"
                txtEndTime.Text = "12:00 AM"
                txtHrs.Text = "24"
            ElseIf Request.Form(postEventSourceID) Is Nothing Then
                txtHrs.Text = "0.5"

                If Session("ClientDate") IsNot Nothing Then
                    ' The default start is the client hour rounded down, and the end is 30 minutes
                    ' later, in the culture's short time pattern. Example: a ClientDate of 14:37
                    ' gives 2:00 PM to 2:30 PM and 0.5 hours.
                    Dim ld_TempDate As New DateTime(Session("ClientDate").Year, Session("ClientDate").Month, Session("ClientDate").Day, _
                                            Session("ClientDate").Hour, 0, 0)
                    txtStartTime.Text = String.Format("{0:t}", ld_TempDate)
                    txtEndTime.Text = String.Format("{0:t}", ld_TempDate.AddMinutes(30))
                Else
                    Dim ld_TempDate As New DateTime(Now.Year, Now.Month, Now.Day, (Now.Hour), 0, 0)
                    txtStartTime.Text = String.Format("{0:t}", ld_TempDate)
                    txtEndTime.Text = String.Format("{0:t}", ld_TempDate.AddMinutes(30))
                End If

            End If

            ' An unsaved event has no id to attach attendees or documents to, so every assign
            ' control stays disabled until the first save.
            lb_assigncontactenable = False

            LnkAssignOthersC.Enabled = False
            LnkAssignOthersC.Attributes.Remove("OnClick")
            lnkAssignDoc.Enabled = False
            lnkAssignDoc.Attributes.Remove("OnClick")

        Else
            lb_assigncontactenable = True
            LnkAssignOthersC.Enabled = True

            ' The handler is added only when none is set. Page_Load removes it when slot 0 denies
            ' assigning, so the security message is installed instead of the search redirect.
            If (LnkAssignOthersC.Attributes.Count = 0) OrElse (LnkAssignOthersC.Attributes("OnClick") Is Nothing) Then
                If Session("CalenderSec")(0) <> "0" Then
                    LnkAssignOthersC.Attributes.Add("OnClick", "fpRedirect('../Search/ContactSearch.aspx?Page=Calendar&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "~Page=Calendar'); return false;")
                Else
                    LnkAssignOthersC.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Assign Users to New Event', 'Calendar');return false;")
                End If
            End If

            lnkAssignDoc.Enabled = True

            If (lnkAssignDoc.Attributes.Count = 0) OrElse (lnkAssignDoc.Attributes("OnClick") Is Nothing) Then
                'Rev 11-19-2013 Dot_Match_All - RAD_TEAM_LOGO
                If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() <> "BASIC" Then
                    'Logic will open the Document window based on value of the  click event 
                    lnkAssignDoc.Attributes.Add("onclick", "fpRedirect('../Search/DocumentsSearch.aspx?Page=Calendar&LogPage=Events&AssignDocument=y&LogID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&PName=EventDetails.aspx&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "~Page=Calendar'); return false;")
                End If
            End If

        End If
        'AOCulture date handling
        If pFinalCall Then AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txtDate) 'Applying the current culture to the date fields

        LnkAssignTeam.Enabled = lb_assigncontactenable
        LnkAssignProjectContact.Enabled = lb_assigncontactenable
        LnkCreateSlip.Enabled = lb_assigncontactenable
        gridEventAttendee.Enabled = lb_assigncontactenable
        gridProjectContacts.Enabled = lb_assigncontactenable
        gridteam_projects.Enabled = lb_assigncontactenable

        ' Turns a Nothing id into "" so the ToString calls here and in the delete buttons have a
        ' value to work on.
        ViewState("sEventID") = ViewState("sEventID") & ""
        ' The current date, times, event id, recurrence id, enabled flag and hours are passed to
        ' the repeat popup. The date appears twice as the first and last argument.
        LnkRepeatEvent.Attributes.Add("onclick", "javascript:OpenRepeatEventPopUpWindow('" & txtDate.Text & "','" & txtStartTime.Text & "','" & txtEndTime.Text & "','" & ViewState("sEventID").ToString() & "','" & hdnRepeating.Value.ToString() & "','" & LnkRepeatEvent.Enabled & "','" & txtHrs.Text & "','" & txtDate.Text & "'); return false")
        ' A project_id in the query string overrides the project selection on every render.
        If (Request.QueryString("project_id") & "") <> "" Then
            DDProjectID.SelectedValue = Request.QueryString("project_id")
            ddProjectName.SelectedValue = Request.QueryString("project_id")
        End If

        If fsEventCreatedUserID <> "" Then

            If Not (Request.Params("pEventID") Is Nothing) AndAlso Request.Params("pEventID").ToString().Trim() <> "" Then
                ' Slot 6 governs editing other users' events and slot 5 the user's own. When the
                ' right is missing, every edit, assign, slip and delete control is disabled and
                ' its click handler removed.
                If (Session("CalenderSec")(6) = "0" And Session("gs_user_id").ToString() & "" <> fsEventCreatedUserID) Or (Session("CalenderSec")(5) = "0" And Session("gs_user_id").ToString() & "" = fsEventCreatedUserID) Then
                    lnkSave.Enabled = False
                    DDProjectID.Enabled = False
                    ddProjectName.Enabled = False
                    txtEventID.ReadOnly = True
                    txtDescription.ReadOnly = True
                    DDType.Enabled = False
                    txtDate.ReadOnly = True
                    LnkRepeatEvent.Enabled = False
                    LnkRepeatEvent.Attributes.Remove("OnClick")
                    txtStartTime.ReadOnly = True
                    txtEndTime.ReadOnly = True
                    ChkAllDay.Enabled = False
                    gridEventAttendee.Enabled = False
                    gridteam_projects.Enabled = False
                    gridProjectContacts.Enabled = False
                    lnkAssignDoc.Enabled = False
                    lnkAssignDoc.Attributes.Remove("OnClick")
                    LnkAssignOthersC.Enabled = False
                    LnkAssignOthersC.Attributes.Remove("OnClick")
                    LnkAssignTeam.Enabled = False
                    LnkAssignTeam.Attributes.Remove("OnClick")
                    LnkCreateSlip.Enabled = False
                    LnkCreateSlip.Attributes.Remove("OnClick")
                    LnkAssignProjectContact.Enabled = False
                    LnkAssignProjectContact.Attributes.Remove("OnClick")
                    btnDeleteAttendeeContact.Enabled = False
                    btnDeleteAttendeeTeam.Enabled = False

                    grid_Documents.Columns(9).Visible = False
                    ' A grid's DataSource is set only in the request that bound it, so these row
                    ' changes apply only when the grid was rebound in this request. Only the first
                    ' row is disabled.
                    If Not (gridEventAttendee.DataSource Is Nothing) AndAlso CType(gridEventAttendee.DataSource, DataTable).Rows.Count > 0 Then
                        gridEventAttendee.Items(0).Enabled = False
                        gridEventAttendee.Columns(3).Visible = False
                        gridEventAttendee.Columns(4).Visible = False
                    End If

                    If Not (gridProjectContacts.DataSource Is Nothing) AndAlso CType(gridProjectContacts.DataSource, DataTable).Rows.Count > 0 Then
                        gridProjectContacts.Items(0).Enabled = False
                    End If

                    If Not (gridteam_projects.DataSource Is Nothing) AndAlso CType(gridteam_projects.DataSource, DataTable).Rows.Count > 0 Then
                        gridteam_projects.Items(0).Enabled = False
                    End If

                End If
            End If
        End If


        ' The label shows the selected type followed by a colon, or nothing when no type is
        ' selected.
        If DDType.SelectedItem IsNot Nothing Then
            strEventType = DDType.SelectedItem.Text.Trim + ":"
        Else
            strEventType = ""
        End If
        lblAppointment.Text = strEventType

    End Sub


    Protected Sub DDProjectID_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DDProjectID.SelectedIndexChanged

        Dim Status As String

        ' Keeps the name list in step with the number list, then rebinds the grids for the new
        ' project. It calls Page_PreRender with pFinalCall False to refresh which controls are
        ' enabled.
        ddProjectName.SelectedValue = DDProjectID.SelectedValue
        Assign_DatasourcesToAssignGrids()
        Page_PreRender(Nothing, Nothing, False)

        If chkstatus.Checked Then
            If DDType.SelectedItem.Text = "To Do" Then
                Status = "Done"
            End If
            If DDType.SelectedItem.Text = "Milestone" Then
                Status = "Achieved"
            End If
        Else
            Status = "Pending"
        End If

        If DDType.SelectedItem.Text <> "Appointment" Then
            Call restoreStatus(Status)

        Else
            Status = ""
            chkstatus.Visible = False

        End If

        'Added
        hdnBufferState.Value = -1

    End Sub

    ''' <summary>
    ''' Makes the check box visible and writes status into the lnkStatus element through a startup
    ''' script. The key is fixed, so only one such script is kept per request, and a later call in
    ''' the same request does not replace it.
    ''' </summary>
    Sub restoreStatus(status As String)
        chkstatus.Visible = True
        Dim lcs_status As String = "document.getElementById('lnkStatus').innerHTML='" & status & "'; document.getElementById('lnkStatus').style.display='block';"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "status", lcs_status, True)
    End Sub

    Protected Sub gridEventAttendee_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridEventAttendee.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If Session("CalenderSec")(3) = "0" Then
                ' Without the slot-3 right the delete button shows the security message and
                ' cancels. Otherwise it asks for confirmation first.
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Contacts','Calendar');return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: skipWarning = true; return confirm('Are you sure you want to Delete the attendee?');")
            End If
            'add datalink for dgAttendee
            e.Item.Attributes.Add("ondblclick", "javascript:window.parent.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Item.Cells(6).Text & "'")

            'Rev 3-27-2013 Highlighting conflicting events
            If CType(e.Item.FindControl("hndconflict"), HiddenField).Value = "1" Then
                CType(e.Item.FindControl("imgconflictdate"), Image).Visible = True
            Else
                CType(e.Item.FindControl("imgconflictdate"), Image).Visible = False
            End If
        End If
    End Sub

    Protected Sub ddProjectName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddProjectName.SelectedIndexChanged

        Dim Status As String
        ' Mirror of DDProjectID_SelectedIndexChanged, driven from the name list instead.
        DDProjectID.SelectedValue = ddProjectName.SelectedValue
        Assign_DatasourcesToAssignGrids()
        Page_PreRender(Nothing, Nothing, False)


        If chkstatus.Checked Then
            If DDType.SelectedItem.Text = "To Do" Then
                Status = "Done"
            End If
            If DDType.SelectedItem.Text = "Milestone" Then
                Status = "Achieved"
            End If
        Else
            Status = "Pending"
        End If

        If DDType.SelectedItem.Text <> "Appointment" Then
            Call restoreStatus(Status)

        Else
            Status = ""
            chkstatus.Visible = False

        End If
        'added
        hdnBufferState.Value = -1
    End Sub

    Protected Sub DDType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DDType.SelectedIndexChanged

        Dim Status As String


        If chkstatus.Checked Then
            If DDType.SelectedItem.Text = "To Do" Then
                Status = "Done"
            End If
            If DDType.SelectedItem.Text = "Milestone" Then
                Status = "Achieved"
            End If

        Else
            Status = "Pending"

        End If

        ' An empty type, Appointment, Submittal and RFI do not get the normal status label.
        ' Submittal and RFI show "Pending" only when the status kept by fp_FillDetails is empty or
        ' "Pending". Page_Load also calls this handler with Nothing arguments.
        If DDType.SelectedItem.Text <> "Appointment" And DDType.SelectedItem.Text <> "" And DDType.SelectedItem.Text <> "Submittal" And DDType.SelectedItem.Text <> "RFI" Then
            Call restoreStatus(Status)

        ElseIf DDType.SelectedItem.Text = "Submittal" Or DDType.SelectedItem.Text = "RFI" Then
            If (ViewState("SUBRFIclc_eventstatus") & "" = "" Or ViewState("SUBRFIclc_eventstatus") = "Pending") Then
                Status = "Pending"
                restoreStatus(Status)
            Else
                Status = ""
            End If

            chkstatus.Visible = False
        Else
            Status = ""

            chkstatus.Visible = False


        End If
        'added
        hdnBufferState.Value = -1
    End Sub


    'Revision 10-15-2013 Exchange Sync
    Private Sub btnDeleteTeam_Click(sender As Object, e As ImageClickEventArgs) Handles btnDeleteAttendeeTeam.Click
        Dim ls_SQL As String
        ' Deletes every attendee with no contact_id, that is all users added to the event, then
        ' rebinds. CInt turns the stored id into a number for the SQL.
        If ViewState("sEventID").ToString() = "" Then Exit Sub
        ls_SQL = "DELETE FROM event_attendee WHERE contact_id IS NULL AND event_id = " & CInt(ViewState("sEventID").ToString()) & ";"
        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
        Assign_DatasourcesToAssignGrids()
    End Sub
    Private Sub btnDeleteContact_Click(sender As Object, e As ImageClickEventArgs) Handles btnDeleteAttendeeContact.Click
        Dim ls_SQL As String
        If ViewState("sEventID").ToString() = "" Then Exit Sub
        ' The opposite set: every attendee that has a contact_id is removed.
        ls_SQL = "DELETE FROM event_attendee WHERE contact_id IS NOT NULL AND event_id = " & CInt(ViewState("sEventID").ToString()) & ";"
        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
        Assign_DatasourcesToAssignGrids()
    End Sub
    Protected Sub grid_Documents_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles grid_Documents.DeleteCommand
        Dim donotDeletedocument As New event_document
        ' Cell 0 holds event_document_id. Only the link between event and document is deleted, and
        ' the grid is then refilled.
        donotDeletedocument.Delete_event_document(Guid.Parse(e.Item.Cells(0).Text))
        fp_fillAssignedDocuments()
    End Sub
    Private Sub grid_Documents_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles grid_Documents.ItemCommand
        Select Case e.CommandName
            Case "cmdOpenDoc"
        End Select
    End Sub
    Private Sub grid_Documents_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles grid_Documents.ItemDataBound
        If Not e.Item.ItemType = ListItemType.Header And Not e.Item.ItemType = ListItemType.Footer Then
            ' Slot 4 governs deleting assigned documents. Without it the button shows the security
            ' message and cancels the postback.
            If Session("CalenderSec")(4) = "0" Then
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Assigned Documents','Calendar'); return false; ")
            Else
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this Document?');")
            End If

            Dim fs_id As String
            Dim fs_path As String


            'Set the current document id
            fs_id = e.Item.Cells(1).Text

            fs_path = e.Item.Cells(2).Text

            ' Items of file type EMAIL open the email info window. Everything else opens the
            ' document info view, with backslashes in the path turned into forward slashes for the
            ' URL.
            If (e.Item.Cells(7).Text & "").ToUpper() = "EMAIL" Then
                'Redirect to the  Email_info page
                'Added Cal/CalendarDetailView.aspx to fix blank windows pops up after navigating 
                'Added proper header to get added to the repeating events.
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "window.open('../DocumentManagement/EmailInfo.aspx?Id=" & fs_id & "&Page=Calendar&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "~Page=Calendar&EventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&cancel=EventDetails','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5');")
            Else
                'Redirect to the folder manager
                CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Attributes.Add("onclick", "window.open('../project/ProjectDocumentInfoView.aspx?docId=" & fs_id & "&docPath=" & fs_path.Replace("\", "/") & "&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "~Page=Calendar&EventID=" & ff_ScriptUrlParam(Request.Params("pEventID")) & "&cancel=EventDetails','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=109.5');")
            End If
        End If
    End Sub

    Protected Sub chkOutlook_CheckedChanged(sender As Object, e As EventArgs) Handles chkOutlook.CheckedChanged
        Try
            ' The sync option is written for this event first, then for every event that shares
            ' its recurrence id. An event with no recurrence id matches no rows in the series
            ' query.
            pref_User_functions.gf_AddUpdateUserSyncOptions(New Guid(Session("gs_user_id").ToString()), Me.ViewState("sEventID").ToString(), UserSync.[event], CByte(If(Me.chkOutlook.Checked = True, 1, 0)))

            'updates the user_sync_event table so those type of events we are working with will show up
            Dim tblRepeatEvents As DataTable = TypeHelper.gf_GetDataTable("select event_id,event_recurrence_id from" & vbTab & "event" +
                                                " where event_recurrence_id in (select event_recurrence_id from event e where e.event_id='" & Me.ViewState("sEventID").ToString() & "')")

            For Each r In tblRepeatEvents.Rows()
                pref_User_functions.gf_AddUpdateUserSyncOptions(New Guid(Session("gs_user_id").ToString()), r("event_id").ToString(), UserSync.[event], CByte(If(Me.chkOutlook.Checked = True, 1, 0)))
            Next

            ' When the series has range_type 1, it is changed to 2 with number_of_occurrences set
            ' to the current event count. Example: a series of 5 events becomes range type 2 with
            ' 5 occurrences. Any exception ends the handler quietly.
            If (Not (tblRepeatEvents Is Nothing)) AndAlso (tblRepeatEvents.Rows.Count > 0) Then
                If ("1" = gf_ExecuteQueryScalar("select isnull(range_type,0) from event_recurrence " +
                    " where event_recurrence_id='" & tblRepeatEvents.Rows(0)("event_recurrence_id").ToString & "'", clsEvents.Connection())) Then
                    gf_ExecuteQueryScalar("update event_recurrence set range_type=2 ,number_of_occurrences=(select count(*) from event where event.event_recurrence_id='" & tblRepeatEvents.Rows(0)("event_recurrence_id").ToString & "') where event_recurrence_id='" & tblRepeatEvents.Rows(0)("event_recurrence_id").ToString & "'", clsEvents.Connection())

                End If
            End If

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub gridProjectContacts_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridProjectContacts.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Attributes.Add("ondblclick", "javascript:window.parent.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Item.Cells(0).Text & "'")
            ' A DataGrid renders an empty cell as "&nbsp;", so both forms count as "not
            ' attending". Cell 5 holds EAID from the project contacts query.
            If e.Item.Cells(5).Text <> "" And e.Item.Cells(5).Text <> "&nbsp;" Then

                CType(e.Item.FindControl("chkProjContact"), CheckBox).Checked = True
            End If
        End If


    End Sub

    Private Sub gridteam_projects_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridteam_projects.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Cell 5 holds the member's contact id, used for the double-click link, and cell 6
            ' holds EAID, which ticks the box.
            e.Item.Attributes.Add("ondblclick", "javascript:window.parent.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" + e.Item.Cells(5).Text + "'")
            If e.Item.Cells(6).Text <> "" And e.Item.Cells(6).Text <> "&nbsp;" Then
                CType(e.Item.FindControl("chkAssignTeam"), CheckBox).Checked = True
            End If
        End If
    End Sub

    Private Sub chkActiveOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkActiveOnly.CheckedChanged

        Dim ls_ProjId As ListItem
        ' The selected item is remembered before the list is rebuilt. With no selection it stays
        ' Nothing, and Contains then returns False.
        If DDProjectID.SelectedValue <> String.Empty Then
            ls_ProjId = DDProjectID.SelectedItem
        End If

        ' Stores the choice under the same ACTIVE_EVENT_FLAG key that Page_Load reads on the next
        ' first visit.
        gf_WriteSettings(Session("gs_user_id").ToString, "ACTIVE_EVENT_FLAG", chkActiveOnly.Checked)

        fp_FillDropDowns(DDProjectID)

        ' ListItem equality compares value and text, so the old selection comes back only when the
        ' rebuilt list has the same project. Both dropdowns are then set to it.
        If DDProjectID.Items.Contains(ls_ProjId) Then
            DDProjectID.SelectedValue = ls_ProjId.Value
            ddProjectName.SelectedValue = ls_ProjId.Value
        End If
    End Sub
End Class

Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture
''' <summary>
''' Shows a grid of the current client's calendar events, filtered by project, type, assigned user,
''' assigned contact, status, date range and name. Each applied filter value is copied into a
''' Session key prefixed "CalendarFilter_", so the filters reappear on the next visit. Sort order
''' and page size are stored per user through gf_WriteSettings and read back with gf_GetSettings.
''' </summary>
Public Class CalendarFilter
    Inherits System.Web.UI.Page

#Region " Page Events"
    ''' <summary>
    ''' On first load the steps run in this order: restore the saved filter values, read the saved
    ''' sort with fp_getGridSortOrder, bind the filter lists with fp_FillFilters, set the page size,
    ''' and fill the grid. fpFillGrid relies on ViewState("OrderBy") and the bound lists, so it must
    ''' stay last.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()

            'End this response. We're done here
            Response.Write(gs_SessionExpireMessageRoot) ' We do not want any more processing
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            Try
                ' Appending "" turns a missing session value into an empty string before the
                ' comparison. All of these restores share one Try, so an exception on one
                ' assignment skips every restore after it, and the empty Catch hides it.
                If Session("CalendarFilter_txtevent") & "" <> "" Then
                    txtevent.Text = Session("CalendarFilter_txtevent")
                End If
                If Session("CalendarFilter_txtFromDate") <> "" Then
                    txtFromDate.Text = Session("CalendarFilter_txtFromDate")
                End If
                If Session("CalendarFilter_txtdateto") <> "" Then
                    txtdateto.Text = Session("CalendarFilter_txtdateto")
                End If


                If Session("CalendarFilter_ddlAssignedContact") <> "" Then
                    ddlAssignedContact.SelectedValue = Session("CalendarFilter_ddlAssignedContact")
                End If
                If Session("CalendarFilter_ddlStatus") <> "" Then
                    ddlStatus.SelectedValue = Session("CalendarFilter_ddlStatus")
                End If


                If Session("CalendarFilter_ddlAssignedUser") <> "" Then
                    ddlAssignedUser.SelectedValue = Session("CalendarFilter_ddlAssignedUser")
                End If


                If Session("CalendarFilter_ddlType") <> "" Then
                    ddlType.SelectedValue = Session("CalendarFilter_ddlType")
                End If

                If Session("CalendarFilter_ddlProjectNo") <> "" Then
                    ddlProjectNo.SelectedValue = Session("CalendarFilter_ddlProjectNo")
                End If
            Catch ex As Exception

            End Try
            ' This call sets ViewState("OrderBy"), which fpFillGrid appends as the ORDER BY
            ' clause, so it has to run before the grid is filled.
            fp_getGridSortOrder()
            fp_FillFilters()
            ' The key is the declaring class name, the grid id and the user id joined by "_", for
            ' example "CalendarFilter_grdCalendar_" followed by the user id.
            ' ddlrowsno_SelectedIndexChanged builds the same key when it saves.
            Dim strKey As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "_" + grdCalendar.ID + "_" & Session("gs_user_Id")
            'Paging
            ddlrowsno.SelectedValue = gf_GetSettings("", strKey, "", "String")
            ' Passing True keeps a saved project filter in Session even when no project is
            ' selected yet. Later calls without the flag clear it.
            fpFillGrid(True)
        End If
        'this will convert ui date to cultureInfo
        gf_AddDateFormatInfo(Me)

        ' The page view is recorded only on the first request, not on postbacks.
        If IsPostBack = False Then
            gf_SaveUserPageView(Me, Security.SecModules.Calendar, "CalendarFilter", "")
        End If

    End Sub


    ''' <summary>
    ''' Builds a single SQL string and, alongside it, a WHERE fragment (strWhere) holding the same
    ''' filter conditions. strWhere is stored in Session("CalFilterBY"). The query is run, start
    ''' times are converted to the session time zone, and the result is bound to the grid. A filter
    ''' that is used saves its value to Session, and an unused one clears its key. Any exception is
    ''' swallowed, so the grid keeps its previous contents.
    ''' </summary>
    Private Sub fpFillGrid(Optional ByVal isLoad As Boolean = False)
        Try
            'Setting up paging
            grdCalendar.PageSize = ddlrowsno.SelectedValue

            Dim strSQL As String = ""
            Dim strWhere As String = " WHERE "
            Dim dt As New System.Data.DataTable
            ' DISTINCT is needed because the EA join below produces one row for each attendee of
            ' an event.
            strSQL = " SELECT DISTINCT E.event_id, E.start_datetime, E.Event_date, "
            strSQL += " E.duration, E.name, P.project_number,  P.project_name, CASE WHEN UC.contactname IS NULL THEN '[None]' ELSE UC.contactname END AS clc_assigned_contact,"
            strSQL += " CASE WHEN UC.username IS NULL THEN '[None]' ELSE UC.username END AS clc_assigned_user, E.event_type_id, E.event_type, E.clc_eventstatus  "
            ' In the UC subquery, username is '[None]' when an event has no attendee rows with a
            ' user, the single user's name when it has one, and '[Multiple]' for two or more.
            ' contactname counts the same way, but only over attendee rows that have a contact and
            ' no user. An event with no attendee rows gets no UC row, and the outer CASE turns the
            ' resulting NULL into '[None]'.
            strSQL += " FROM [event] E LEFT JOIN ("
            strSQL += " SELECT a.event_id,a.username,b.contactname FROM ("
            strSQL += " (SELECT a.event_id, "
            strSQL += " CASE COUNT(a.user_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS username"
            strSQL += " FROM event_attendee a LEFT JOIN (SELECT event_id, MAX(clc_user_name) as clcun FROM event_attendee WHERE user_id IS NOT "
            strSQL += " NULL GROUP BY event_id) b"
            strSQL += " ON a.event_id = b.event_id"
            strSQL += " GROUP BY a.event_id) a"
            strSQL += " INNER JOIN "
            strSQL += " (SELECT a.event_id,"
            strSQL += " CASE COUNT(a.contact_id) WHEN 0 THEN '[None]' WHEN 1  THEN MAX(clcun) ELSE '[Multiple]' END AS contactname"
            strSQL += " FROM (SELECT a.event_id,b.contact_id,b.clc_user_name as clcun FROM event_attendee a "
            strSQL += " LEFT JOIN (SELECT * FROM event_attendee WHERE contact_id is not null and user_id is null) b"
            strSQL += " ON a.event_attendee_id=b.event_attendee_id) a"
            strSQL += " GROUP BY a.event_id) b"
            strSQL += " ON a.event_id = b.event_id)"
            strSQL += " ) UC ON E.event_id=UC.event_id"
            ' Every EA row of an event carries the same user_id: the largest user_id among that
            ' event's attendees, compared as VARCHAR(50). The EA.user_id filter below is tested
            ' against this value.
            strSQL += " LEFT JOIN ( SELECT event_attendee_id, event_id, (SELECT MAX(CONVERT(VARCHAR(50), user_id)) from event_attendee EA2 where EA1.event_id=EA2.event_id) as user_id,  "
            strSQL += " contact_id,  description,  clc_user_name, ol_client_id, clc_event_conflict FROM event_attendee EA1) EA ON E.event_id = EA.event_id "
            strSQL += " LEFT JOIN project P ON E.project_id = P.project_id "
            ' Every query on this page is limited to the current client, taken from
            ' Session("gs_ol_client").
            strSQL += " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "'"

            ' The blank first item of each list has the value Guid.Empty, which means "no filter".
            ' Guid.Parse throws on any other value that is not a GUID, and the outer Catch then
            ' abandons the whole fill.
            If ddlProjectNo.SelectedValue <> "" AndAlso Guid.Parse(ddlProjectNo.SelectedValue) <> Guid.Empty Then
                strSQL += " AND E.project_id ='" & ddlProjectNo.SelectedValue.ToString() & "' "
                Session("CalendarFilter_ddlProjectNo") = ddlProjectNo.SelectedValue.ToString()
                strWhere += " AND E.project_id ='" & ddlProjectNo.SelectedValue.ToString() & "' "
            Else
                ' Only the project key survives the initial fill when nothing is selected. Every
                ' other filter clears its key on every call.
                If Not isLoad Then
                    Session("CalendarFilter_ddlProjectNo") = ""
                End If
            End If

            If ddlType.SelectedValue <> "" AndAlso Guid.Parse(ddlType.SelectedValue) <> Guid.Empty Then

                strSQL = strSQL & " AND	E.event_type_id = '" + ddlType.SelectedValue.ToString + "'"
                Session("CalendarFilter_ddlType") = ddlType.SelectedValue.ToString
                strWhere += " AND	E.event_type_id = '" + ddlType.SelectedValue.ToString + "'"
            Else
                Session("CalendarFilter_ddlType") = ""
            End If
            If ddlAssignedUser.SelectedValue <> "" AndAlso Guid.Parse(ddlAssignedUser.SelectedValue) <> Guid.Empty Then
                strSQL = strSQL & " AND	EA.user_id = '" + ddlAssignedUser.SelectedValue.ToString + "'"
                Session("CalendarFilter_ddlAssignedUser") = ddlAssignedUser.SelectedValue.ToString
                strWhere += " AND	EA.user_id = '" + ddlAssignedUser.SelectedValue.ToString + "'"
            Else
                Session("CalendarFilter_ddlAssignedUser") = ""
            End If
            ' Status values are plain text, not GUIDs, so single quotes are doubled instead of the
            ' value being parsed.
            If ddlStatus.SelectedValue <> "" AndAlso ddlStatus.SelectedValue <> "" Then
                strSQL = strSQL & " AND	E.clc_eventstatus = '" + ddlStatus.SelectedValue.ToString.Replace("'", "''") + "'"
                Session("CalendarFilter_ddlStatus") = ddlStatus.SelectedValue.ToString
                strWhere += " AND	E.clc_eventstatus = '" + ddlStatus.SelectedValue.ToString.Replace("'", "''") + "'"
            Else
                Session("CalendarFilter_ddlStatus") = ""
            End If

            If ddlAssignedContact.SelectedValue <> "" AndAlso Guid.Parse(ddlAssignedContact.SelectedValue) <> Guid.Empty Then
                strSQL = strSQL & " AND	EA.contact_id = '" + ddlAssignedContact.SelectedValue.ToString + "'"
                Session("CalendarFilter_ddlAssignedContact") = ddlAssignedContact.SelectedValue.ToString
                strWhere += " AND	EA.contact_id = '" + ddlAssignedContact.SelectedValue.ToString + "'"
            Else
                Session("CalendarFilter_ddlAssignedContact") = ""
            End If
            ' The display formatting is removed from the date boxes before their text is read, and
            ' Page_PreRender puts it back. The date filter applies only when both dates are valid.
            ' With just one date there is no date filter, and both saved keys are cleared.
            gf_RemoveFormat(AOCulture.Format.AODate, txtFromDate, txtdateto)
            If txtFromDate.Text <> "" AndAlso IsDate(txtFromDate.Text) AndAlso txtdateto.Text <> "" AndAlso IsDate(txtdateto.Text) Then
                Session("CalendarFilter_txtFromDate") = txtFromDate.Text
                Session("CalendarFilter_txtdateto") = txtdateto.Text
                Dim strBeginDate As String = gf_ConvertToSystemDate(txtFromDate.Text)
                strBeginDate = gf_GetMeDate(strBeginDate)
                Dim strenddate As String = gf_ConvertToSystemDate(txtdateto.Text)
                strenddate = gf_GetMeDate(strenddate)
                ' DATEADD(D, 0, DATEDIFF(D, 0, x)) cuts the time off the start time. An event at
                ' 15:30 on the end date still falls BETWEEN the two dates, so both bounds are
                ' inclusive.
                strSQL = strSQL & " AND DATEADD(D, 0, DATEDIFF(D, 0, E.start_datetime)) BETWEEN '" + strBeginDate + "' AND '" + strenddate + "'"
                strWhere += " AND DATEADD(D, 0, DATEDIFF(D, 0, E.start_datetime)) BETWEEN '" + strBeginDate + "' AND '" + strenddate + "'"
            Else
                Session("CalendarFilter_txtFromDate") = ""
                Session("CalendarFilter_txtdateto") = ""
            End If
            ' The name filter is a contains match, with quotes doubled inside the LIKE pattern.
            If txtevent.Text.Trim() <> "" Then
                strSQL = strSQL & " AND	E.name LIKE '%" + txtevent.Text.ToString.Replace("'", "''") + "%'"
                Session("CalendarFilter_txtevent") = txtevent.Text
                strWhere += " AND	E.name LIKE '%" + txtevent.Text.ToString.Replace("'", "''") + "%'"
            Else
                Session("CalendarFilter_txtevent") = ""
            End If
            ' When the element at index 7 of Session("CalenderSec") is "0", only events created by
            ' the current user are listed.
            If (Session("CalenderSec")(7) = "0") Then
                strSQL = strSQL & " AND E.created_by_id='" + Session("gs_user_id").ToString() + "'"
                strWhere += " AND E.created_by_id='" + Session("gs_user_id").ToString() + "'"
            End If
            ' With only a type filter, strWhere starts as " WHERE  AND" followed by a tab and the
            ' condition. The replace drops that leading AND. With no filters at all, the text
            ' trimmed ends in "WHERE", and the next line reduces it to a single space.
            strWhere = strWhere.Replace(" WHERE  AND", " WHERE ")
            strWhere = If(strWhere.Trim().EndsWith("WHERE"), strWhere.Replace(" WHERE ", " "), strWhere)
            strWhere = If(strWhere.Trim().EndsWith("And"), strWhere.Trim().Substring(0, strWhere.Trim().Length - 3), strWhere)
            Session("CalFilterBY") = strWhere
            ' The ORDER BY value comes from fp_getGridSortOrder or from grdCalendar_Sorting.
            If ViewState("OrderBy") IsNot Nothing Then
                strSQL += " ORDER BY  " & ViewState("OrderBy") & ""
            End If

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

            ' The presence test uses Session("TimeZoneID"), but the conversion uses the
            ' TimeZoneInfo held in Session("TimeZone"). Event_date is rewritten as a short-date
            ' string of the converted time. For example, 23:30 UTC in a zone five hours ahead
            ' becomes 04:30 on the following day, so the displayed date moves forward. Rows with a
            ' null start_datetime keep their stored values.
            If Not String.IsNullOrEmpty(Session("TimeZoneID")) Then
                Dim dt_converted As DateTime
                For i As Integer = 0 To dt.Rows.Count - 1
                    If Not String.IsNullOrEmpty(Convert.ToString(dt.Rows(i).Item("start_datetime"))) Then
                        dt_converted = TimeZoneInfo.ConvertTimeFromUtc(dt.Rows(i).Item("start_datetime"), Session("TimeZone"))
                        dt.Rows(i).Item("Event_date") = Strings.Format(CDate(dt_converted.ToString), "d")
                    End If
                    If Not String.IsNullOrEmpty(Convert.ToString(dt.Rows(i).Item("start_datetime"))) Then
                        dt_converted = TimeZoneInfo.ConvertTimeFromUtc(dt.Rows(i).Item("start_datetime"), Session("TimeZone"))
                        dt.Rows(i).Item("start_datetime") = dt_converted
                    End If
                Next

            End If
            ' When both ViewState("sortBy") and ViewState("sSortDir") hold values, the converted
            ' table is sorted again in memory. Otherwise the row order from the SQL ORDER BY is
            ' kept.
            If ViewState("sortBy") & "" <> "" AndAlso ViewState("sSortDir") & "" <> "" Then
                If Not dt Is Nothing Then
                    ' Now its time to apply sort
                    Dim dv As DataView = New DataView(dt)
                    dv.Sort = ViewState("sortBy") & " " & ViewState("sSortDir").ToString
                    grdCalendar.DataSource = dv.ToTable
                    grdCalendar.DataBind()
                End If
            Else
                grdCalendar.DataSource = dt
                grdCalendar.DataBind()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The grid is refilled from the database for the new page, using the current filters.
    ''' </summary>
    Private Sub grdCalendar_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles grdCalendar.PageIndexChanging
        grdCalendar.PageIndex = e.NewPageIndex
        fpFillGrid()
    End Sub
    ''' <summary>
    ''' Data rows get two cuts. Cell 3 is shortened to 30 characters plus "...", so a 45-character
    ''' value shows as 33 characters. Cell 8 is shortened to 20 characters plus "...". Cell 1 must
    ''' hold the event id, because it is placed in the detail link. These indexes depend on the
    ''' column order of the grid.
    ''' </summary>
    Private Sub grdCalendar_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdCalendar.RowDataBound
        ' Add tooltip to all sortabel columns
        Dim iCursor As Integer
        If e.Row.RowType = DataControlRowType.Header Then
            For iCursor = 0 To grdCalendar.Columns.Count - 1
                e.Row.Cells(iCursor).ToolTip = "Sort by " & grdCalendar.Columns(iCursor).HeaderText
            Next
        End If
        ' This applies to all rows except header, footer, pager and empty-data rows.
        If e.Row.RowType <> DataControlRowType.Header And e.Row.RowType <> DataControlRowType.Footer And Not e.Row.RowType = DataControlRowType.Pager And Not e.Row.RowType = DataControlRowType.EmptyDataRow Then

            Dim eventid As String = String.Empty
            If e.Row.Cells(3).Text.Length > 30 Then
                e.Row.Cells(3).Text = e.Row.Cells(3).Text.Substring(0, 30) & "..."
            End If
            If e.Row.Cells(8).Text.Length > 20 Then
                e.Row.Cells(8).Text = e.Row.Cells(8).Text.Substring(0, 20) & "..."
            End If
            eventid = e.Row.Cells(1).Text

            Dim imgCopyItem As ImageButton
            imgCopyItem = CType(e.Row.FindControl("cmd_copyitem"), ImageButton)
            ' The click handler sends the parent window to the event's detail view and returns
            ' false, which stops the button from posting back.
            imgCopyItem.Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & eventid & "&Page=Calendar'; return false;")
        End If

    End Sub


    ''' <summary>
    ''' Each filter list gets a blank first row so that the default selection means "no filter". For
    ''' the GUID lists that row's value is Guid.Empty, which matches the checks in fpFillGrid. For
    ''' the status list it is "". Item(0) holds the text column and Item(1) the value column. The
    ''' project table has three columns, so its GUID goes in Item(2).
    ''' </summary>
    Private Sub fp_FillFilters()
        Dim strSQL As String
        Dim dt As DataTable
        Dim dr As DataRow
        strSQL = " SELECT DISTINCT ET.name, ET.event_type_id FROM event_type ET ORDER BY ET.name ASC"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)
        ddlType.DataSource = dt
        ddlType.DataTextField = "name"
        ddlType.DataValueField = "event_type_id"
        ddlType.DataBind()
        dt.Dispose()

        strSQL = " SELECT DISTINCT C.contact_name,EA.user_id" +
                 " FROM event_attendee EA" +
                 " INNER JOIN user_table U ON EA.user_id = U.user_id " +
                 " INNER JOIN contact C  ON U.contact_id = C.contact_id INNER JOIN [event] E ON EA.event_id = E.event_id WHERE " +
                 " E.ol_client_id = '" & Session("gs_ol_client").ToString & "' " +
                 "AND EA.user_id IS NOT NULL ORDER BY C.contact_name ASC"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)
        ddlAssignedUser.DataSource = dt
        ddlAssignedUser.DataTextField = "contact_name"
        ddlAssignedUser.DataValueField = "user_id"
        ddlAssignedUser.DataBind()
        dt.Dispose()

        strSQL = " SELECT DISTINCT C.contact_name, EA.contact_id" +
                 " FROM event_attendee EA INNER JOIN contact C ON EA.contact_id = C.contact_id INNER JOIN [event] E ON " +
                 " EA.event_id = E.event_id WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "' AND EA.contact_id IS NOT " +
                 "NULL ORDER BY C.contact_name ASC"

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr.Item(0) = ""
        dr.Item(1) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)
        ddlAssignedContact.DataSource = dt
        ddlAssignedContact.DataTextField = "contact_name"
        ddlAssignedContact.DataValueField = "contact_id"
        ddlAssignedContact.DataBind()
        dt.Dispose()

        strSQL = " SELECT DISTINCT P.project_number, P.project_name, " & _
                 " E.project_id FROM [event] E INNER JOIN project P ON E.project_id = P.project_id " & _
                 " WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "' ORDER BY P.project_name ASC"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr.Item(0) = ""
        dr.Item(1) = ""
        dr.Item(2) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)

        ddlProjectNo.DataSource = dt
        ddlProjectNo.DataTextField = "project_number"
        ddlProjectNo.DataValueField = "project_id"
        ' The selection is cleared before binding again. The saved project is then selected only
        ' if it still appears in the new list, so a project that has dropped out leaves the list
        ' on its blank row.
        ddlProjectNo.SelectedValue = Nothing
        ddlProjectNo.DataBind()
        If ddlProjectNo.Items.FindByValue(Session("CalendarFilter_ddlProjectNo")) IsNot Nothing Then
            ddlProjectNo.SelectedValue = Session("CalendarFilter_ddlProjectNo")
        End If


        ' Both project lists are bound to the same table, so their items line up.
        ' ddlProjectNo_SelectedIndexChanged depends on this when it copies one list's selection to
        ' the other.
        ddlProjectName.DataSource = dt
        ddlProjectName.DataTextField = "project_name"
        ddlProjectName.DataValueField = "project_id"
        ddlProjectName.DataBind()
        dt.Dispose()

        strSQL = " SELECT DISTINCT E.clc_eventstatus FROM [event] E WHERE E.ol_client_id = '" & Session("gs_ol_client").ToString & "' " & _
                 " AND E.clc_eventstatus IS NOT NULL ORDER BY E.clc_eventstatus ASC"

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr.Item(0) = ""
        dt.Rows.InsertAt(dr, 0)
        ddlStatus.DataSource = dt
        ddlStatus.DataTextField = "clc_eventstatus"
        ddlStatus.DataValueField = "clc_eventstatus"
        ddlStatus.DataBind()
        dt.Dispose()
    End Sub

    ''' <summary>
    ''' ClientId is looked up at run time to tell which list changed. The other list is then set to
    ''' the same project_id so both show the same project before the grid is refilled.
    ''' </summary>
    Protected Sub ddlProjectNo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlProjectNo.SelectedIndexChanged, ddlProjectName.SelectedIndexChanged
        If sender.ClientId = "ddlProjectNo" Then
            ddlProjectName.SelectedValue = ddlProjectNo.SelectedValue
        ElseIf sender.ClientId = "ddlProjectName" Then
            ddlProjectNo.SelectedValue = ddlProjectName.SelectedValue
        End If
        fpFillGrid()
    End Sub

    ''' <summary>
    ''' This one handler serves every other filter control, even though its name mentions only
    ''' txtFromDate. Any change refetches the whole grid.
    ''' </summary>
    Protected Sub txtFromDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtevent.TextChanged, txtFromDate.TextChanged, txtdateto.TextChanged, ddlType.SelectedIndexChanged, ddlStatus.SelectedIndexChanged, ddlAssignedUser.SelectedIndexChanged, ddlAssignedContact.SelectedIndexChanged
        fpFillGrid()
    End Sub

    Private Sub grdCalendar_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grdCalendar.Sorting
        Dim style As String

        ' Choosing a new column sorts it DESC first, and choosing the same column again flips the
        ' direction. After that, the loop can overwrite OrderBy based on the column header's
        ' current CssClass.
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
        Dim i As Integer
        Dim sortOrder As String
        Dim strOrderBy As String
        ' The loop starts at index 1, so column 0 is never restyled. Only the column that was
        ' chosen moves through NoSort, then DESC, then ASC, then DESC again. All other sortable
        ' columns are reset to gridHeaderNoSort.
        For i = 1 To grdCalendar.Columns.Count - 1
            If grdCalendar.Columns(i).SortExpression <> "" Then
                If e.SortExpression = grdCalendar.Columns(i).SortExpression Then
                    If grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortOrder = CStr(i) & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sortOrder = CStr(i) & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                    ElseIf grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sortOrder = CStr(i) & "|" & "gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                    Else
                        grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If

                Else
                    grdCalendar.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        style = "CalFilterSortOrder|" + Session("gs_user_Id").ToString()
        ' The stored text is "column|cssclass|orderby", for example "3|gridHeaderSortDESC|name
        ' DESC". fp_getGridSortOrder splits it back into parts 0, 1 and 2.
        strOrderBy = sortOrder & "|" & ViewState("OrderBy")
        'Here to save the sort order
        gf_WriteSettings("", style, strOrderBy)
        ' The sort is done in SQL, so the grid is refilled with the new ORDER BY unless a data
        ' source was already set during this request.
        If grdCalendar.DataSource Is Nothing Then
            fpFillGrid()
        End If
    End Sub

    ''' <summary>
    ''' The date format removed in fpFillGrid is put back here, after all event handlers have run
    ''' and before the page is rendered.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender


        gf_ApplyFormat(AOCulture.Format.AODate, txtFromDate, txtdateto)


    End Sub

#End Region

    Protected Sub ddlrowsno_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlrowsno.SelectedIndexChanged

        Dim strkey As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "_" + grdCalendar.ID + "_" & Session("gs_user_Id")
        ' The item text is saved, and Page_Load assigns that text back as SelectedValue, so each
        ' item's text and value must be the same.
        Dim strvalue As String = ddlrowsno.SelectedItem.Text
        'Add settings to the database
        gf_WriteSettings("", strkey, strvalue)

        fpFillGrid()

    End Sub

    ''' <summary>
    ''' When no sort has been saved, the grid is ordered by "name". Otherwise, with the saved text
    ''' "3|gridHeaderSortDESC|name DESC", OrderBy becomes "name DESC" and column 3's header class
    ''' becomes gridHeaderSortDESC. A badly formed value or a column index out of range throws. That
    ''' exception is swallowed, possibly after OrderBy has already been set.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        'Get user settings for the sortorder
        Try

            Dim strSortOrder As String
            Dim sKey As String = ""

            sKey = "CalFilterSortOrder|" + Session("gs_user_Id")

            'Here to get the sort order
            strSortOrder = gf_GetSettings("", sKey, "", "String")
            If strSortOrder = "" Then
                ViewState("OrderBy") = "name"
            Else
                ViewState("OrderBy") = strSortOrder.Split("|")(2)
                Dim intCol As Integer = CType(strSortOrder.Split("|")(0), Integer)
                grdCalendar.Columns(intCol).HeaderStyle.CssClass = strSortOrder.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

' Sorts the dashboard's grids and converts a user's stored events to UTC after a time zone is
' chosen. Sort state is kept in two places. A session list of "gridID:expression:order" strings
' drives the ascending/descending toggle, and a per-user setting keyed "userID_gridID" is what
' lf_GetSortOrder reads back. The time-zone routine saves the zone and caches it in session. It
' then rewrites that user's event rows in one transaction and flags them so later runs skip them.
Imports System.Data.SqlClient
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

Partial Public Class Dashboard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Eight grids share this handler, and the sender's ID selects both the list entry and the
    ''' loader. Sorting the same column again flips the stored order, while a new column starts at
    ''' ASC. For example, with "grid_Projects:name:ASC" stored, sorting by name gives "name DESC"
    ''' and sorting by date gives "date ASC".
    ''' </summary>
    Public Sub sortGrid(sender As Object, e As GridViewSortEventArgs) Handles grid_Contacts.Sorting, grid_Appointments_Dashboard.Sorting, grid_TimeAndExpense_Dashboard.Sorting, grid_Projects.Sorting, grid_ToDo_Dashboard.Sorting, grid_project_performance.Sorting, gridProjectPerformanceAccured.Sorting, grdConnectedUsers.Sorting
        Try

            ' The list is created on the first sort and lasts for the session, so the toggle is
            ' remembered only within it.
            If Session("GridCollecton") Is Nothing Then
                Session("GridCollecton") = New List(Of String)
            End If

            Dim lst_GridViews As List(Of String) = CType(Session("GridCollecton"), List(Of String))

            Dim SortOrder As String = "ASC"
            Dim itemExists As Boolean = False

            For Each item As String In lst_GridViews
                'if item contains sort soder
                If sender.ID = item.Split(CChar(":"))(0) Then
                    SortOrder = If(item.Split(CChar(":"))(2) = "ASC", "DESC", "ASC")

                    If e.SortExpression <> item.Split(CChar(":"))(1) Then
                        SortOrder = "ASC"
                    End If

                    'update the  value in list
                    lst_GridViews(lst_GridViews.IndexOf(item)) = sender.ID & ":" & e.SortExpression & ":" & SortOrder
                    itemExists = True
                    ' In List(Of T), setting an element invalidates the enumerator, so the loop
                    ' must leave straight after the replacement.
                    Exit For
                End If
            Next

            'save in database
            gf_WriteSettings("", Session("gs_user_ID").ToString() & "_" & sender.ID, e.SortExpression & " " & SortOrder)

            ' An ID with no matching branch still gets its setting saved but reloads nothing.
            If sender.ID = "grid_TimeAndExpense_Dashboard" Then
                fp_GetTimeExpenseSlips(False, e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "grid_Appointments_Dashboard" Then
                fp_GetAppointmentsAndMilestones(False, e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "grid_Contacts" Then
                fp_GetContacts(e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "grid_Projects" Then
                fp_GetProjects(e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "grid_ToDo_Dashboard" Then
                fp_GetToDoLists(False, e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "grid_project_performance" Then
                fp_GetProjectsPerformance(e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "gridProjectPerformanceAccured" Then
                fp_GetProjectsPerformanceAccured(e.SortExpression & " " & SortOrder)
            ElseIf sender.ID = "grdConnectedUsers" Then
                fp_GetConnectedUsers(e.SortExpression & " " & SortOrder)
            End If

            ' A grid's first sort is recorded as ASC, matching the order just applied, so the next
            ' click on that column gives DESC.
            If itemExists = False Then
                lst_GridViews.Add(sender.ID & ":" & e.SortExpression & ":ASC")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub AR_Chart_chart_PostPaint(ByVal sender As Object, ByVal e As ChartPaintEventArgs)
        Try
            ' PostPaint fires once per painted element, so this check draws the line only once, 31
            ' pixels above the chart's bottom edge and across its full width.
            If TypeOf e.ChartElement Is Chart Then
                e.ChartGraphics.Graphics.DrawLine(Pens.Black, New Point(0, CInt(e.Chart.Height.Value - 31)), New Point(CInt(e.Chart.Width.Value), CInt(e.Chart.Height.Value - 31)))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Function lf_GetSortOrder(ByVal gridName As String, ByVal sortOrder As String) As String
        Try
            ' Reads the value sortGrid saved under the same userID_gridName key, such as "name
            ' DESC". The caller's sortOrder is passed as the default and is also returned if the
            ' lookup throws.
            Return gf_GetSettings("", Session("gs_user_ID").ToString() & "_" & gridName, sortOrder, "String")
        Catch ex As Exception
            Return sortOrder
        End Try
    End Function

    Private Sub btnSaveTimeZone_Click()

        Try
            gf_WriteSettings("", "TimeZone_" & Session("gs_user_id"), hdnTimezone.Value)
            Dim timeZoneValue = hdnTimezone.Value
            Dim tzi As TimeZoneInfo
            ' An unknown ID makes FindSystemTimeZoneById throw, and the Catch rethrows it after
            ' the setting has already been written.
            If Not String.IsNullOrEmpty(timeZoneValue) Then
                tzi = TimeZoneInfo.FindSystemTimeZoneById(timeZoneValue)
                Session("TimeZone") = tzi
                Session("TimeZoneID") = timeZoneValue
            End If

            Dim strQuery As String = Nothing
            Dim offsetMins As Integer = 0
            If hdnTimezone.Value <> "" Then
                ' One offset, taken at the current instant, is applied to every row, and negating
                ' it turns local times into UTC. For example, a zone at UTC-05:00 gives -300, so
                ' 300 minutes are added.
                offsetMins = CInt(CType(HttpContext.Current.Session("TimeZone"), System.TimeZoneInfo).GetUtcOffset(DateTime.Now).TotalMinutes * -1)
                ' Copies the whole event table into Event_SP2 the first time, before any row is changed.
                strQuery = " IF OBJECT_ID('[Event_SP2]') IS NULL SELECT * INTO [Event_SP2] FROM [event];"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strQuery)


                ' This runs outside the transaction and covers every user's unconverted rows, so a
                ' later failure does not undo it.
                strQuery = " UPDATE event SET event_date = start_datetime WHERE event_date IS NULL AND start_datetime IS NOT NULL AND ISNULl(IsUTC,0) = 0;"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strQuery)

                ' XACT_ABORT makes an error anywhere in the batch roll back all the shifts. Quotes
                ' in the user ID are doubled so the string literal stays intact.
                strQuery = " SET XACT_ABORT ON; BEGIN TRAN; UPDATE event SET event_date = DATEADD(MI,  " & offsetMins & ", event_date) WHERE created_by_id='" & HttpContext.Current.Session("gs_user_id").ToString().Replace("'", "''") & "' AND " &
                          " event_date IS NOT NULL " &
                          " AND ISNULl(IsUTC,0) = 0;"

                strQuery &= " UPDATE event SET start_datetime = DATEADD(MI, " & offsetMins & ", start_datetime) WHERE created_by_id='" & HttpContext.Current.Session("gs_user_id").ToString().Replace("'", "''") & "' AND  " &
                          " start_datetime IS NOT NULL " &
                          " AND ISNULl(IsUTC,0) = 0;"

                strQuery &= " UPDATE event SET end_datetime = DATEADD(MI, " & offsetMins & ", end_datetime) WHERE created_by_id='" & HttpContext.Current.Session("gs_user_id").ToString().Replace("'", "''") & "' AND " &
                          "end_datetime IS NOT NULL AND " &
                          " ISNULl(IsUTC,0) = 0;"

                ' The text times are rebuilt from the already shifted datetimes, so this must come
                ' after the shifts.
                strQuery &= " UPDATE event SET start_time = FORMAT(CAST(start_datetime AS DATETIME),'hh:mm tt') WHERE created_by_id='" & HttpContext.Current.Session("gs_user_id").ToString().Replace("'", "''") & "' AND " &
                          "start_datetime  IS NOT NULL " &
                          "AND ISNULl(IsUTC,0) = 0;"

                strQuery &= " UPDATE event SET end_time = FORMAT(CAST(end_datetime AS DATETIME),'hh:mm tt') WHERE created_by_id='" & HttpContext.Current.Session("gs_user_id").ToString().Replace("'", "''") & "' AND " &
                          " end_datetime IS NOT NULL AND " &
                          " ISNULl(IsUTC,0) = 0;"

                ' Flagging must come last, because every earlier statement only touches rows whose
                ' IsUTC is 0.
                strQuery &= " UPDATE event SET IsUTC = -1 WHERE created_by_id = '" & HttpContext.Current.Session("gs_user_id").ToString().Replace("'", "''") & "' AND " &
                         " event_date IS NOT NULL " &
                         " AND ISNULl(IsUTC,0) = 0 ; COMMIT TRAN;"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strQuery)
                ' SET options stay on the connection after the batch, and this connection is kept
                ' in session and reused, so the option is turned back off.
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), " SET XACT_ABORT OFF;")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class

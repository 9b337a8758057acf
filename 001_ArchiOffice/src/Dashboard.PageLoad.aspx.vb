' Builds the dashboard page on each request. First it checks that the session is still valid. It
' then settles the user's time zone, records the client's local date, and on a first load restores
' which panels are shown, applies chart permissions and builds the dashboard. Page_Load calls
' fp_GetDashboardSettings, fp_SetSecurityForCharts and fp_BuildDashboard in that order, so
' permissions can override saved choices before the panels are built. Postbacks from renamed save
' buttons are routed by hand to their handlers. fp_SetFiltersOnCharts runs last on every request
' that does not end early.
Imports System.Data
Imports System.Collections.ObjectModel
Partial Public Class Dashboard
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID no longer matches the current session ID is treated as
        ' expired. The timeout message is written and Response.End stops the request, so nothing
        ' below runs for it.
        If Session("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()

        End If
        Dim lTimeZoneID As String
        Dim ls_Key As String

        ' The time zone is read only on the first load, from a per-user setting keyed "TimeZone_"
        ' plus the user id, with an empty key and an empty default.
        If Not Page.IsPostBack Then
            Dim lBrowserTimeZone As String
            ls_Key = ""
            lTimeZoneID = "TimeZone_" & HttpContext.Current.Session("gs_user_id")
            lBrowserTimeZone = gf_GetSettings(ls_Key, lTimeZoneID, "", "String")
            If Not String.IsNullOrEmpty(lBrowserTimeZone) Then
                ' A stored ID is resolved to a TimeZoneInfo and cached in the session together
                ' with its ID string, so later code need not look it up again.
                Dim timeZone As System.TimeZoneInfo = System.TimeZoneInfo.FindSystemTimeZoneById(lBrowserTimeZone)

                Session.Item("TimeZone") = timeZone
                Session.Item("TimeZoneID") = lBrowserTimeZone
            Else
                ' When nothing is stored, the dropdown is filled so the user can pick a zone. The
                ' first row has an empty value and acts as a placeholder, and each system zone
                ' adds its display text and its Id.
                Dim ts As ReadOnlyCollection(Of TimeZoneInfo)
                Dim dtTimeZone As New DataTable
                dtTimeZone.Columns.Add("text")
                dtTimeZone.Columns.Add("value")
                dtTimeZone.Rows.Add("Select Time Zone", "")
                ts = TimeZoneInfo.GetSystemTimeZones()

                For Each timeZone As TimeZoneInfo In ts
                    dtTimeZone.Rows.Add(Convert.ToString(timeZone), Convert.ToString(timeZone.Id))
                Next


                ddTimeZone.DataSource = dtTimeZone
                ddTimeZone.DataTextField = "text"
                ddTimeZone.DataValueField = "value"
                ddTimeZone.DataBind()
            End If
            ' Holds the stored zone ID, or an empty string when none is saved, so client script
            ' can tell whether the user still has to choose a zone.
            hdnTimezone.Value = lBrowserTimeZone
        End If


        ' Exposes the product flavor and product mode to client script as hidden fields.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        'Change news URL If the application is running on host mode
        If Session("Mode") = "HOST" Then
            gc_NewsURL = "http://news.vendor.example/Userservice/AOONLINE_News.txt"
            'turn off connect users until working well
            chkConnectedUsers.Visible = False
            chkConnectedUsers.Checked = False
        Else
            ' CType to Boolean accepts "True" or "False" in the query string. When the value is
            ' true, Exit Sub skips all of the remaining load steps, including the dashboard build
            ' and the filter refresh.
            If Request.QueryString("EnforcePasswordChange") IsNot Nothing Then
                If CType(Request.QueryString("EnforcePasswordChange"), Boolean) Then
                    Session.Item("EnforcePasswordChange") = True
                    Exit Sub

                End If
            End If
            ' PasswordChangeMessage is True only on the first load after ResetDaysLeft appears.
            ' Once the key exists it is set to False on every later load, so the message is
            ' offered once per session.
            If HttpContext.Current.Session("ResetDaysLeft") IsNot Nothing Then
                If Session.Item("PasswordChangeMessage") Is Nothing Then
                    Session.Item("PasswordChangeMessage") = True
                Else
                    Session.Item("PasswordChangeMessage") = False

                End If

            End If
            If Request.QueryString("PasswordResetSuccessfull") IsNot Nothing Then
                If CType(Request.QueryString("PasswordResetSuccessfull"), Boolean) Then
                    Session.Item("PasswordResetSuccessfull") = True
                End If
            End If

            If gs_ProductMode.ToString.ToUpper = "ENGINEEROFFICE" Then
                gc_NewsURL = "http://news.vendor.example/Userservice/eo2016_news.txt"
            End If
        End If


        fp_GetDashboardState(hdnDashboardState)

        'Set the sessions variables to be used in the chart properties of dashboard
        If Request.Cookies("ClientDate") IsNot Nothing Then
            Try

                ' The cookie value is expected as "day,month,year,hour,minute" separated by
                ' commas. Split always returns at least one element, so a value with fewer than
                ' five parts raises an index error, and the Catch then falls back to server time.
                Dim s() As String = Request.Cookies("ClientDate")("DATE").Split(",")
                If s.Length > 0 Then

                    Dim dtclienttime As DateTime = New DateTime(CType(s(2), Integer), CType(s(1), Integer), CType(s(0), Integer), CType(s(3), Integer), CType(s(4), Integer), 0)
                    Session("ClientDate") = dtclienttime
                Else
                    Session("ClientDate") = DateTime.Now
                End If
            Catch ex As Exception
                Session("ClientDate") = DateTime.Now
            End Try
        Else
            Session("ClientDate") = DateTime.Now
        End If

        If Not Page.IsPostBack Then
            'For handling notification linking from dashboard. if mode changed from Basic to Pro, then no need for report center to launch.
            gp_LaunchReportCenterApplication(False)

            'Dashboard should honor a manual change to the users short date format.
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            ' The next steps run only on the first load. They store the module and chart security
            ' for this page in the session, which fp_SetSecurityForCharts reads later.
            HttpContext.Current.Session("DetailPage") = Security.SecModules.System.ToString
            Session.Item("SecDashBoard") = Security.gf_getSecurity(Security.SecModules.Charts)
            ' The default passed here is today's server short date, so the comparison is true both
            ' when nothing is stored and when today's server date is stored. In either case the
            ' time/expense and milestone dates are reset to the client's date.
            Dim lTEDate As String = gf_GetSettings(Session("gs_user_id"), "DASH_TEDate", FormatDateTime(Date.Now(), DateFormat.ShortDate), "String")
            If lTEDate = FormatDateTime(Date.Now(), DateFormat.ShortDate) Then
                gf_WriteSettings(Session("gs_user_id"), "DASH_TEDate", FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate))
                gf_WriteSettings(Session("gs_user_id"), "DASH_MilestoneDate", FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate))
            End If
            ' A pending subscription validation message is shown once in a dialog and then
            ' cleared, so it does not reappear on the next load.
            If Session.Item("ReturnedSubscriptionValidationMsg") IsNot Nothing Then
                If Session.Item("ReturnedSubscriptionValidationMsg") <> "" Then
                    Alert.ShowDialog(CType(Session.Item("ReturnedSubscriptionValidationMsg"), String), "alertDialog")
                    Session.Item("ReturnedSubscriptionValidationMsg") = Nothing
                End If
            End If

            ' The patch notice is handled only while the session flag exists and is False, meaning
            ' the user has not closed it.
            If Not Session.Item("PatchUpdateNotificationClosed") Is Nothing Then
                If Session.Item("PatchUpdateNotificationClosed") = False Then
                    Dim ls_UsersForUpdatePatchNotification As String
                    Dim ls_UserList As String = ""
                    Dim arr_UserList() As String = Nothing
                    ls_Key = ""
                    lTimeZoneID = "UsersForUpdatePatchNotification"
                    ls_UsersForUpdatePatchNotification = gf_GetSettings(ls_Key, lTimeZoneID, "", "String")
                    ' Wraps the stored user list in quotes and turns each Chr(254) separator into
                    ' "','". For example, u1, Chr(254), u2 becomes 'u1','u2', so each entry
                    ' carries its own quotes.
                    If ls_UsersForUpdatePatchNotification.Trim <> "" Then
                        ls_UsersForUpdatePatchNotification = "'" & ls_UsersForUpdatePatchNotification & "'"
                        ls_UsersForUpdatePatchNotification = ls_UsersForUpdatePatchNotification.Replace(Chr(254), "','")
                    End If
                    Try

                        ' Semicolons are treated as separators as well. When the setting is empty,
                        ' the array stays Nothing and the Else branch below shows the notice to
                        ' every user.
                        ls_UserList = Replace(ls_UsersForUpdatePatchNotification, ";", ",")
                        If ls_UserList <> "" Then
                            arr_UserList = ls_UserList.Split(",")
                            Session.Item("ls_ShowPatchUpdateMessageTo") = ls_UsersForUpdatePatchNotification
                        End If
                        If arr_UserList IsNot Nothing Then
                            If arr_UserList.Length > 0 Then
                                ' The current user id is quoted the same way as the list entries
                                ' so it can match them exactly. The array is sorted first because
                                ' BinarySearch needs sorted input.
                                Dim luserID As String = "'" & Session.Item("gs_user_id").ToString() & "'"
                                Array.Sort(arr_UserList)
                                If Array.BinarySearch(arr_UserList, luserID) >= 0 Then
                                    ' The message is fetched again only when either session key
                                    ' already exists. Otherwise the label gets whatever
                                    ' PatchUpdateMessage holds, and Nothing gives an empty label
                                    ' that stays hidden.
                                    If Session.Item("PatchUpdateMessage") IsNot Nothing OrElse Session.Item("PathMessageSelectd") IsNot Nothing Then
                                        Session.Item("PatchUpdateMessage") = gp_GetUpdates(True) 'Added boolean for include double patch.
                                        Session.Item("PathMessageSelectd") = "1"
                                    End If
                                    lblMainMessage.Text = Session.Item("PatchUpdateMessage")
                                    If lblMainMessage.Text <> "" Then 'Blank box appears on dashboard for .eom user
                                        info.Visible = True
                                        lblMainMessage.Visible = True
                                    End If
                                Else
                                    info.Visible = False
                                    lblMainMessage.Visible = False
                                End If
                            End If
                        Else
                            If Session.Item("PatchUpdateMessage") IsNot Nothing OrElse Session.Item("PathMessageSelectd") IsNot Nothing Then
                                Session.Item("PatchUpdateMessage") = gp_GetUpdates(True) 'Added boolean for include double patch.
                                Session.Item("PathMessageSelectd") = "1"
                            End If
                            lblMainMessage.Text = Session.Item("PatchUpdateMessage")
                            If lblMainMessage.Text <> "" Then 'Blank box appears on dashboard for .eom user
                                info.Visible = True
                                lblMainMessage.Visible = True
                            End If
                        End If


                    Catch ex As Exception
                    End Try

                End If
            End If
            ' Saved panel choices are loaded before the security rules, so the rules can uncheck
            ' charts the user may not use before fp_BuildDashboard reads the checkboxes.
            fp_GetDashboardSettings()
            fp_SetSecurityForCharts()

            fp_BuildDashboard()

        Else
            'used this condition because during post back it has change the control id
            If Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFiltersAppointment") Then
                btnSaveFiltersAppointments_Click(Nothing, Nothing)
            End If
            If Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFiltersToDoList") Then
                btnSaveFiltersToDoList_Click(Nothing, Nothing)
            End If
            If Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveTimeZone") Then
                btnSaveTimeZone_Click()
            End If
        End If
        ' Runs on first loads and postbacks alike, but acts only when the posted source is
        ' btnSaveFilters.
        fp_SetFiltersOnCharts()
    End Sub

    ''' <summary>
    ''' Applies chart permissions from the SecDashBoard session array, where only the value "1"
    ''' grants a right. Element 0 controls whether the chart checkboxes are enabled. Element 1
    ''' controls whether they can be used: without it, a click shows the security message and is
    ''' cancelled, and the boxes are unchecked.
    ''' </summary>
    Public Function fp_SetSecurityForCharts()
        If Not Session("SecDashBoard")(0) Is Nothing Then
            If Session("SecDashBoard")(0) <> "1" Then
                chkInvoicing.Enabled = False
                chkProfitability.Enabled = False
                chkRealization.Enabled = False
                chkAR.Enabled = False
                chkTEChart.Enabled = False
                chkHours.Enabled = False
                chkPayments.Enabled = False
            End If
        End If
        If Not Session("SecDashBoard")(1) Is Nothing Then
            If Session("SecDashBoard")(1) <> "1" Then
                chkInvoicing.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkProfitability.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkRealization.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkAR.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkTEChart.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkHours.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkPayments.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")

                chkInvoicing.Checked = False
                chkProfitability.Checked = False
                chkRealization.Checked = False
                chkAR.Checked = False
                chkTEChart.Checked = False
                chkHours.Checked = False
                chkPayments.Checked = False
            End If
        End If
    End Function
    Public Function fp_SetFiltersOnCharts()
        ' Refreshes only the two project performance grids, and only when the posted filters mark
        ' project performance as "True" and none of the invoicing, profitability, AR, T&E or hours
        ' filters are "True". Each grid uses its saved sort order, with "iProfitCash" as the
        ' fallback.
        If Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).Equals("btnSaveFilters") Then
            If hdnFilters_Invoicing.Value <> "True" AndAlso hdnFilters_Profitability.Value <> "True" AndAlso hdnFilters_AR.Value <> "True" AndAlso hdnFilters_TE.Value <> "True" AndAlso hdnFilters_Hrs.Value <> "True" AndAlso hdnFilters_ProjPerformance.Value = "True" Then
                fp_GetProjectsPerformance(lf_GetSortOrder("grid_project_performance", "iProfitCash"))
                fp_GetProjectsPerformanceAccured(lf_GetSortOrder("gridProjectPerformanceAccured", "iProfitCash"))
            End If
        End If
    End Function
    ''' <summary>
    ''' Binds the news list to the news and updates data list.
    ''' </summary>
    Public Function fp_ReadNews()

        DL_NewsAndUpdates.DataSource = NewsList.GetNews
        DL_NewsAndUpdates.DataBind()

    End Function
    ''' <summary>
    ''' Restores each panel checkbox from the user's rows in the home table, where flag_system = 1
    ''' checks the box and any other value unchecks it. Names that match no Case, or panels with no
    ''' row, keep their current state, so stored names must match the spelling used here exactly.
    ''' </summary>
    Private Sub fp_GetDashboardSettings()

        'TE not been viewed yet ... Number of records / 50,000 X 500 msecs
        Try
            ' The wait hint scales with the number of time_expense rows: COUNT gives an integer,
            ' so the division truncates. For example, 120,000 rows gives 2 × 500 = 1000 ms, and
            ' fewer than 50,000 rows gives 0.
            hdnWaitTime.Value = gf_ExecuteQueryScalar("select (COUNT(hours)/50000) * 500 FROM time_expense", Session("cnGlobal"))
            ' A non-numeric result falls back to zero so client script always receives a number.
            If Not IsNumeric(hdnWaitTime.Value) Then
                hdnWaitTime.Value = 0
            End If
            ' Single quotes in the user id are doubled before the id is placed in the SQL literal.
            f_sql = "SELECT home_name,flag_system FROM home WHERE user_id='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "'"
            f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), System.Data.SqlClient.SqlConnection), f_sql)
            If Not f_dt Is Nothing Then
                For i As Integer = 0 To f_dt.Rows.Count - 1
                    Select Case f_dt(i)(0).ToString()
                        Case "TimeExpense"
                            If f_dt(i)(1) = 1 Then
                                chkTE.Checked = True
                            Else
                                chkTE.Checked = False

                            End If
                        Case "Appointments"
                            If f_dt(i)(1) = 1 Then
                                chkAandM.Checked = True
                            Else
                                chkAandM.Checked = False
                            End If
                        Case "ToDo"
                            If f_dt(i)(1) = 1 Then
                                chkToDo.Checked = True
                            Else
                                chkToDo.Checked = False

                            End If
                        Case "News"
                            If f_dt(i)(1) = 1 Then
                                chkNews.Checked = True
                            Else
                                chkNews.Checked = False
                            End If
                        Case "Contacts"
                            If f_dt(i)(1) = 1 Then
                                chkContacts.Checked = True
                            Else
                                chkContacts.Checked = False
                            End If
                        Case "Projects"

                            If f_dt(i)(1) = 1 Then
                                chkProjects.Checked = True
                            Else
                                chkProjects.Checked = False
                            End If

                        Case "Invoicing"
                            If f_dt(i)(1) = 1 Then
                                chkInvoicing.Checked = True
                            Else
                                chkInvoicing.Checked = False
                            End If
                        Case "Profitability"
                            If f_dt(i)(1) = 1 Then
                                chkProfitability.Checked = True
                            Else
                                chkProfitability.Checked = False
                            End If
                        Case "Realization"
                            If f_dt(i)(1) = 1 Then
                                chkRealization.Checked = True
                            Else
                                chkRealization.Checked = False
                            End If
                        Case "AccountsRecievable"
                            If f_dt(i)(1) = 1 Then
                                chkAR.Checked = True
                            Else
                                chkAR.Checked = False
                            End If
                        Case "TEChart"
                            If f_dt(i)(1) = 1 Then
                                chkTEChart.Checked = True
                            Else
                                chkTEChart.Checked = False
                            End If
                        Case "Hours"
                            If f_dt(i)(1) = 1 Then
                                chkHours.Checked = True
                            Else
                                chkHours.Checked = False

                            End If
                        Case "ProjecctPerformance"
                            If f_dt(i)(1) = 1 Then
                                chkProjectsPerformance.Checked = True
                            Else
                                chkProjectsPerformance.Checked = False
                            End If
                        Case "Connected Users"
                            If f_dt(i)(1) = 1 Then
                                chkConnectedUsers.Checked = True
                            Else
                                chkConnectedUsers.Checked = False
                            End If
                        Case "Payments"
                            If f_dt(i)(1) = 1 Then
                                chkPayments.Checked = True
                            Else
                                chkPayments.Checked = False
                            End If
                    End Select

                Next
            End If
        Catch ex As Exception
        Finally
            f_dt = Nothing
            ' Runs in Finally, so the BASIC flavor always hides the realization, AR, contacts and
            ' projects panels, even when the query fails.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                chkRealization.Checked = False
                chkAR.Checked = False
                chkContacts.Checked = False
                chkProjects.Checked = False
            End If
        End Try
    End Sub

End Class

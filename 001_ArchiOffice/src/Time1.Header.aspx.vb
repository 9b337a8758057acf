' Drives the header of the time-entry page: it resets or prefills the single-slip entry fields and
' moves the displayed time-card week. The week buttons shift a start date by seven days, or go
' back to the client's current date. They pass that date through fp_GetWeekStartDate, store the
' label text in Session("TEWeekBegin"), and rebuild the seven day headings and the week summary.
' fp_SetWeekDayHeadings works from ViewState("TEWeek") and ViewState("StartOfWeekToday") and
' records the chosen day column in HiddenContextDayDate as "date*divId". Each week handler ends in
' cmdOneDay_Click so the day view follows the new week.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Math
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.DayOfWeek
Imports ArchiOffice.TimeAndExpense

Partial Public Class Time1
    Inherits System.Web.UI.Page

#Region "Page controls variable declaration, Page level variable & its properties"

#End Region

#Region "Page hidden control variable declaration"

#End Region

#Region "Page Top Header user defined functions"

    ''' <summary>
    ''' Puts the header back into "NEW" mode for a fresh slip. With loadpreviourecord True and the
    ''' prefill preference on, it copies project, phase, job code, charge flag and slip date from
    ''' the employee's last slip. In every other case the header is blanked, except one: the prefill
    ''' preference is on and loadpreviourecord is False. Exceptions are swallowed, and the Finally
    ''' block always clears description, task and hours, even after the early Exit Sub.
    ''' </summary>
    Private Sub lf_InitializeControls(Optional ByVal loadpreviourecord As Boolean = False)
        Try
            HiddenTE_UpdateType.Value = "NEW"
            Hidden_TEID.Value = ""
            Hidden_modified_by_id.Value = ""
            Dim setPrefilleddata As Time_Expense = Nothing
            If loadpreviourecord = True Then

                If gf_GetUserPrefSetting(Me, Nothing, False).flag_prefilledTE = True Then
                    ' Looks up the last slip of the employee picked in ddEmployee, so ddEmployee
                    ' must hold a Guid string or Guid.Parse throws into the empty Catch.
                    setPrefilleddata = Time_Expense.gf_GetUserLastTESlip(Guid.Parse(ddEmployee.SelectedValue), 1)
                    If setPrefilleddata IsNot Nothing Then
                        txtSlipDateheader.Text = AOCulture.gf_ApplyDateFormat(setPrefilleddata.slip_date.ToString())
                    End If
                End If
            Else

                ' With prefill on and no reload asked for, the current project, phase and job code
                ' hidden fields are kept as they are. Only the percent-complete label is
                ' refreshed, from the hidden project and phase values, before leaving.
                If gf_GetUserPrefSetting(Me, Nothing, False).flag_prefilledTE = True Then
                    lblpercentComplete.Text = "(" & String.Format("{0:p2}", Time_Expense.gf_GetPhasePercentComplete(gridTE_HiddenProjectHeader.Value, gridTE_HiddenPhaseHeader.Value)) & ")"

                    Exit Sub
                End If

            End If

            ' From here on, every header field takes the prefilled slip's value when one was
            ' found, or empty otherwise.
            gridTE_HiddenPhaseHeader.Value = If(setPrefilleddata IsNot Nothing, setPrefilleddata.phase_id.ToString(), "")
            ' Keeps a copy of the starting phase in hdnOldPhaseID, taken right after the phase is
            ' set.
            hdnOldPhaseID.Value = gridTE_HiddenPhaseHeader.Value
            gridTE_HiddenProjectHeader.Value = If(setPrefilleddata IsNot Nothing, setPrefilleddata.project_id.ToString(), "")
            gridTE_HiddenJobCodeHeader.Value = If(setPrefilleddata IsNot Nothing, setPrefilleddata.job_code_id.ToString(), "")
            Hidden_Tax1.Value = 0
            Hidden_Tax2.Value = 0
            txtJobCodeHeader.Text = If(setPrefilleddata IsNot Nothing, setPrefilleddata.clc_display_jobcodename, "")
            txtPhaseHeader.Text = If(setPrefilleddata IsNot Nothing, setPrefilleddata.clc_display_phasename, "")
            If setPrefilleddata IsNot Nothing Then
                ' The user's project list format is a template. For example, "[Project_Number] -
                ' [Project_name]" with number "1001" and name "Library" becomes "1001 - Library".
                ' An empty template falls back to the plain project name.
                Dim _project_display_format As String = Time_Expense.gf_GetProjectDisplayListFormat(gf_GetUserPrefSetting(Me, Nothing, False).time_project_vl_format_Code)
                If _project_display_format.Length > 0 Then
                    _project_display_format = _project_display_format.Replace("[Project_name]", setPrefilleddata.clc_project_name)
                    _project_display_format = _project_display_format.Replace("[Project_Number]", setPrefilleddata.clc_project_number)
                    txtProjectHeader.Text = _project_display_format
                Else
                    txtProjectHeader.Text = setPrefilleddata.clc_project_name
                End If
            Else
                txtProjectHeader.Text = ""
            End If
            ' Charge is ticked only when the slip's charge_status_id is exactly 1.
            chkChargeHeader.Checked = If(setPrefilleddata IsNot Nothing AndAlso setPrefilleddata.charge_status_id = 1, 1, 0)
            ' Flags 1 when the prefilled slip carries a task, meaning any task_id other than
            ' Guid.Empty.
            Hiddenusertaskfortask.Value = If(setPrefilleddata IsNot Nothing AndAlso setPrefilleddata.task_id.ToString() <> Guid.Empty.ToString(), 1, 0)
            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue
            If setPrefilleddata Is Nothing Then
                lblpercentComplete.Text = ""
            Else
                ' The "{0:p2}" format multiplies by 100 and keeps two decimals, so 0.375 shows as
                ' "(37.50%)" under an en-US culture.
                lblpercentComplete.Text = "(" & String.Format("{0:p2}", Time_Expense.gf_GetPhasePercentComplete(setPrefilleddata.project_id.ToString(), setPrefilleddata.phase_id.ToString())) & ")"
            End If
        Catch ex As Exception
        Finally
            txtDescriptionHeader.Text = ""
            txttask.Text = ""
            Hiddentask.Value = ""
            txtHoursHeader.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Goes back one week: both flags False make fp_SetTimeCardWeek subtract seven days from
    ''' ViewState("TEWeek").
    ''' </summary>
    Protected Sub cmdPreviousWeek_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdPreviousWeek.Click
        Dim pAddweek As Boolean = False
        Dim pCurrentWeek As Boolean = False
        fp_SetTimeCardWeek(pAddweek, pCurrentWeek)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The two ByRef flags choose the start date. pIsCurrentWeek True uses the saved
    ''' Session("TEWeekBegin"), or the client's date when that is missing or does not parse.
    ''' Otherwise pAddWeek adds or subtracts seven days from ViewState("TEWeek"). There is no Try
    ''' here, so a ViewState("TEWeek") that CDate cannot read throws to the caller.
    ''' </summary>
    Private Sub fp_SetTimeCardWeek(ByRef pAddWeek As Boolean, ByRef pIsCurrentWeek As Boolean, Optional ByVal ispostbak As Boolean = True)
        Dim sunday As DateTime
        Dim tStartDate As DateTime
        If pIsCurrentWeek = False Then
            If pAddWeek = True Then
                tStartDate = DateAdd(DateInterval.Day, 7, CDate(ViewState("TEWeek")))
            Else
                tStartDate = DateAdd(DateInterval.Day, -7, CDate(ViewState("TEWeek")))
            End If

        Else
            If Session("TEWeekBegin") Is Nothing OrElse (Not Date.TryParse(Session("TEWeekBegin").ToString(), tStartDate)) Then
                tStartDate = CDate(Session("ClientDate").Date)
            End If
        End If

        ' Passes the chosen date and the StartOfWeek setting to fp_GetWeekStartDate.
        sunday = fp_GetWeekStartDate(tStartDate, ViewState("StartOfWeek"))
        ' Label text is the three-letter day name, the day number, the abbreviated month name and
        ' the year, for example "Sun, 7 Jan, " followed by the year.
        txtTEWeek.Text = sunday.DayOfWeek.ToString().Substring(0, 3) & ", " & sunday.Day & " " & sunday.ToString("MMM") & ", " & sunday.Year
        ' Saving the label text lets a later current-week call parse it back with Date.TryParse.
        Session("TEWeekBegin") = txtTEWeek.Text
        fp_SetWeekDayHeadings()
        fp_FillWeekSummary()
        cmdOneDay_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdNextWeek_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNextWeek.Click
        Dim pAddweek As Boolean = True
        Dim pCurrentWeek As Boolean = False
        fp_SetTimeCardWeek(pAddweek, pCurrentWeek)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Seeds Session("TEWeekBegin") with today's client date, so the current-week branch parses it
    ''' and starts from today rather than from the last viewed week.
    ''' </summary>
    Protected Sub cmdThisWeek_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdThisWeek.Click
        Session("TEWeekBegin") = Session("ClientDate").Date
        Dim pAddweek As Boolean = False
        Dim pCurrentWeek As Boolean = True
        fp_SetTimeCardWeek(pAddweek, pCurrentWeek)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the seven date labels as ViewState("TEWeek") plus 0 to 6 days, together with their
    ''' weekday names. It then picks the column that matches the context day and finally applies the
    ''' app's date format to the labels. Errors are swallowed.
    ''' </summary>
    Private Sub fp_SetWeekDayHeadings()
        Dim SelectedDayDiv As String
        Dim dContextDate As DateTime
        Try
            '''''SET WEEK DATES.
            Me.Sun_Date.Text = CStr(Me.ViewState("TEWeek"))
            ' This first guess only matches when the client day abbreviation is "SUN", the only
            ' one contained in the ID "Sun_Date". The loop further down overwrites it whenever a
            ' column matches.
            SelectedDayDiv = If(Me.Sun_Date.ID.ToUpper().Contains(Session("ClientDate").DayOfWeek.ToString().Substring(0, 3).ToUpper()), "Sun_Div1", "")
            Me.lblSunday.Text = CDate(Me.Sun_Date.Text).DayOfWeek.ToString
            Me.Mon_Date.Text = DateAdd(DateInterval.Day, 1, CDate(Me.ViewState("TEWeek")))
            Me.lblMonday.Text = CDate(Me.Mon_Date.Text).DayOfWeek.ToString
            Me.Tue_Date.Text = DateAdd(DateInterval.Day, 2, CDate(Me.ViewState("TEWeek")))
            Me.lblTuesday.Text = CDate(Me.Tue_Date.Text).DayOfWeek.ToString
            Me.Wed_Date.Text = DateAdd(DateInterval.Day, 3, CDate(Me.ViewState("TEWeek")))
            Me.lblWednesday.Text = CDate(Me.Wed_Date.Text).DayOfWeek.ToString
            Me.Thu_Date.Text = DateAdd(DateInterval.Day, 4, CDate(Me.ViewState("TEWeek")))
            Me.lblThursday.Text = CDate(Me.Thu_Date.Text).DayOfWeek.ToString
            Me.Fri_Date.Text = DateAdd(DateInterval.Day, 5, CDate(Me.ViewState("TEWeek")))
            Me.lblFriday.Text = CDate(Me.Fri_Date.Text).DayOfWeek.ToString
            Me.Sat_Date.Text = DateAdd(DateInterval.Day, 6, CDate(Me.ViewState("TEWeek")))
            Me.lblSaturday.Text = CDate(Me.Sat_Date.Text).DayOfWeek.ToString
            Dim ContextDate As DateTime
            ' When another week is shown, the context day keeps today's position within its own
            ' week. For example, if today is 2 days after StartOfWeekToday, the context day is
            ' TEWeek plus 2 days.
            If CDate(ViewState("TEWeek")) <> CDate(ViewState("StartOfWeekToday")) Then
                ContextDate = DateAdd(DateInterval.Day, Math.Abs((CDate(ViewState("StartOfWeekToday")) - CDate(Session("ClientDate")).Date).Days), CDate(ViewState("TEWeek")))
            Else
                ContextDate = Session("ClientDate").Date
            End If

            ' Matching compares label text with ContextDate's short date string. It has to run
            ' before gf_ApplyFormat reformats the labels below, while both still use the same
            ' short-date format. If no column matches, dContextDate stays DateTime.MinValue.
            If Sun_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Sun_Div1"
                DateTime.TryParse(Sun_Date.Text, dContextDate)
            ElseIf Mon_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Mon_Div1"
                DateTime.TryParse(Mon_Date.Text, dContextDate)
            ElseIf Tue_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Tue_Div1"
                DateTime.TryParse(Tue_Date.Text, dContextDate)
            ElseIf Wed_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Wed_Div1"
                DateTime.TryParse(Wed_Date.Text, dContextDate)
            ElseIf Thu_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Thu_Div1"
                DateTime.TryParse(Thu_Date.Text, dContextDate)
            ElseIf Fri_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Fri_Div1"
                DateTime.TryParse(Fri_Date.Text, dContextDate)
            ElseIf Sat_Date.Text = ContextDate.Date.ToShortDateString Then
                SelectedDayDiv = "Sat_Div1"
                DateTime.TryParse(Sat_Date.Text, dContextDate)
            End If
            ' The stored "date*divId" value is overwritten only on first load or when it is empty
            ' or has no div part, so a day the user picked survives postbacks.
            If String.IsNullOrEmpty(HiddenContextDayDate.Value) OrElse
               Not (HiddenContextDayDate.Value.Contains("Div")) OrElse Not IsPostBack Then
                HiddenContextDayDate.Value = AOCulture.gf_ApplyDateFormat(dContextDate.ToShortDateString) & "*" & SelectedDayDiv
            End If
            AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, New Control() {Me.Sun_Date, Me.Mon_Date,
                                                           Me.Tue_Date, Me.Wed_Date,
                                                           Me.Thu_Date, Me.Fri_Date,
                                                           Me.Sat_Date})

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class

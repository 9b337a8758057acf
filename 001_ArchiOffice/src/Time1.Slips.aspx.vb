Imports Jayrock.Json
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Reflection.PropertyInfo
Imports System.Collections.Specialized.NameValueCollection
Imports System.ComponentModel


Partial Public Class Time1
    Inherits System.Web.UI.Page

    'new ADD 8/24
    Private Sub cmdOneDay_Click(sender As System.Object, e As System.EventArgs) Handles cmdOneDay.Click

        ' This Postback handles any activity of a particular day,
        'namely, filter the lower TE grids to show only that one day.

        Try

            ' HiddenContextDayDate holds "date*DivId", with the date in display format. When the
            ' date part is a real date, the grid is filtered to that day. The "#12:00:00 AM#"
            ' marker instead sends the else branch, which passes a default DateTime. The Trim on
            ' the literal has no effect, so the marker must match exactly apart from surrounding
            ' spaces in the stored part.
            If Split(HiddenContextDayDate.Value, "*")(0) IsNot Nothing AndAlso Split(HiddenContextDayDate.Value, "*")(0).Trim() <> "#12:00:00 AM#".Trim() Then
                ' Reverses the gf_ApplyDateFormat call that fp_SetWeekDayHeadings used when it
                ' wrote this value, giving a system Date.
                Dim mDate As Date = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                fp_FillTE_grid(mDate)
                ' The Date goes to a ByRef String parameter, so VB passes its text form and
                ' converts the unchanged text back into mWeekDivSelected after the call. A date's
                ' text never reduces to "TOTAL_DIV", so the caption branch runs.
                Dim mWeekDivSelected = mDate
                fp_ColorCodeWeeKDays(mWeekDivSelected)
                mDate = mWeekDivSelected
            Else
                'WE ARE Selecting the Weekday for Displaying all time slips of all weekdays for clicked emplyee from BOTTOM GRID
                'So Fill the Bottom grid
                Dim mDate As New DateTime()
                ' A new DateTime() is DateTime.MinValue. It is the value handed over whenever no
                ' single day is selected.
                fp_FillTE_grid(mDate)
                ' Here the marker text itself is the argument. "#12:00:00 AM#" minus its last
                ' character is not "TOTAL_DIV", so the caption is set to the employee name or
                ' "All".
                fp_ColorCodeWeeKDays(Split(HiddenContextDayDate.Value, "*")(0))
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets only the caption lbl_EmpNameAndWeekDay from the employee list and the date part of
    ''' HiddenContextDayDate. An empty argument makes Substring(0, -1) throw, and the Catch then
    ''' leaves the caption as it was.
    ''' </summary>
    Private Sub fp_ColorCodeWeeKDays(ByRef pWeekDivSelected As String)
        Try

            ' Dropping the last character turns a column id such as "Total_Div1" into "TOTAL_DIV".
            ' The total column therefore gets no caption change. "And" evaluates both sides, so
            ' the Substring runs even when the first test fails.
            If Split(HiddenContextDayDate.Value, "*").Length > 0 And pWeekDivSelected.ToUpper().Substring(0, pWeekDivSelected.Length - 1) <> "TOTAL_DIV" Then
                ' This exact comparison, with no Trim, sends the all-weekdays marker to the
                ' employee-only caption.
                If Split(HiddenContextDayDate.Value, "*")(0) = "#12:00:00 AM#" Then
                    'WE ARE Selecting the Weekday for Displaying all time slips of all weekdays for clicked emplyee from BOTTOM GRID
                    'So Fill the Bottom grid
                    ' Here the code to set panel lbl_EmpNameAndWeekDay
                    lbl_EmpNameAndWeekDay.Text = If(ddEmployee.SelectedValue = Guid.Empty.ToString(), "All", ddEmployee.SelectedItem.Text)

                Else
                    Dim mSelectedWeekdate As Date = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                    ' An employee value equal to Guid.Empty is the all-employees choice and shows
                    ' "All". US-style format gives "Name - Tuesday, March 5,2024". Any other
                    ' format gives "Name - Tuesday, 5 March ,2024". Month and day names come from
                    ' the current culture and DayOfWeek.ToString.
                    If AOCulture.MyCulture.DateFormat.ToUpper() = "MM/DD/YYYY" Then
                        lbl_EmpNameAndWeekDay.Text = (If(ddEmployee.SelectedValue = Guid.Empty.ToString(), "All", ddEmployee.SelectedItem.Text) & " - " & _
                        mSelectedWeekdate.DayOfWeek.ToString() & ", " & (mSelectedWeekdate.ToString("MMMM")) & " " & (mSelectedWeekdate.Day & "," & mSelectedWeekdate.Year))
                    Else

                        lbl_EmpNameAndWeekDay.Text = (If(ddEmployee.SelectedValue = Guid.Empty.ToString(), "All", ddEmployee.SelectedItem.Text) & " - " & _
                        mSelectedWeekdate.DayOfWeek.ToString() & ", " & (mSelectedWeekdate.Day) & " " & (mSelectedWeekdate.ToString("MMMM")) & " ," & mSelectedWeekdate.Year)

                    End If
                End If
            End If
        Catch ex As Exception


        End Try
    End Sub




    ''' <summary>
    ''' btnNew_Click builds the completion image URLs from this session value. Click handlers run
    ''' before PreRender, so a save reads the value stored by an earlier request.
    ''' </summary>
    Private Sub Time1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            Session("IMAGE_PATH") = ("../AO_Images/")
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Only the fp_DeleteTE command is acted on, and its CommandArgument must be a slip GUID. A
    ''' value that is not a GUID throws in Guid.Parse, and the Catch drops it silently with nothing
    ''' deleted.
    ''' </summary>
    Private Sub gridTE_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridTE.RowCommand

        Try
            Select Case e.CommandName

                Case "fp_DeleteTE"
                    Dim mTE_ID As String = e.CommandArgument
                    Dim mTE_GUID As Guid = Guid.Parse(mTE_ID)
                    fp_DeleteTE(mTE_GUID)

            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs once per bound data row. DBNull hours count as zero. This handler only adds to _Hours
    ''' and never resets it.
    ''' </summary>
    Private Sub gridTE_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTE.RowDataBound

        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim drv As System.Data.DataRowView
                drv = e.Row.DataItem()
                _Hours += If(drv("Hours") IsNot DBNull.Value, drv("Hours"), 0)
                ' Copies the row's time_expense_id into the row's SlipID hidden field. The field's
                ' value then travels with that row.
                CType(e.Row.FindControl("SlipID"), HiddenField).Value = drv("time_expense_id").ToString()
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Deletes the slip, then rebuilds the week headings and summary and refills the grid. The
    ''' header is reset last. Any exception in these steps shows the delete-failure message, even if
    ''' the delete itself already succeeded.
    ''' </summary>
    Private Sub fp_DeleteTE(ByRef pTEID As Guid)
        Try

            Time_Expense.DeleteTE(pTEID)

            'add 5/6/15
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            ' Refills the grid for the selected day, or with the default DateTime when no day or
            ' the all-weekdays marker is stored.
            If Not String.IsNullOrEmpty(HiddenContextDayDate.Value) AndAlso Not HiddenContextDayDate.Value.Contains("#12:00:00 AM#") Then
                Dim mDate As Date = AOCulture.gf_ConvertToSystemDate(Split(HiddenContextDayDate.Value, "*")(0))
                fp_FillTE_grid(mDate)
            Else
                Dim mDate As New DateTime()
                fp_FillTE_grid(mDate)
            End If
            ' With the prefill preference on, this keeps the current project, phase and job code.
            ' Otherwise it clears the header fields.
            lf_InitializeControls(False)

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Error Message", _
                       "<script language=Javascript> gf_DisplayUpdateAddMessage('Time Slip could not be deleted.','MID'); </script>")

        End Try

    End Sub

    ''' <summary>
    ''' Selects the signed-in user, or the employee remembered in Session("TEselectedEmpID") when
    ''' hassession is True. It then jumps to the current week and prefills the header from that
    ''' employee's last slip.
    ''' </summary>
    Protected Sub cmdMe_Click(sender As Object, e As System.EventArgs, Optional ByVal hassession As Boolean = False) Handles cmdMe.Click
        Try
            Dim selected_userid As String = Session("gs_user_id").ToString()
            If hassession Then
                selected_userid = Session("TEselectedEmpID").ToString()
            End If
            ' Clearing the selection first matters because a DropDownList throws when more than
            ' one item is marked Selected. FindByValue returns Nothing for an id missing from the
            ' list, and the resulting exception skips the rest.
            ddEmployee.SelectedIndex = -1
            ddEmployee.Items.FindByValue(selected_userid).Selected = True

            Dim GoToMostRecentWeek As Boolean = False

            Dim TimeFunctionAccess As Boolean = True

            ' GoToMostRecentWeek goes in as pAddWeek and TimeFunctionAccess as pIsCurrentWeek.
            ' True for the latter takes the current-week branch, which reads
            ' Session("TEWeekBegin") or the client date.
            fp_SetTimeCardWeek(GoToMostRecentWeek, TimeFunctionAccess, IsPostBack)
            gridTE_HiddenuserID.Value = ddEmployee.SelectedValue

            lf_InitializeControls(True)
            ' The session copy is written only on the self path. A restore from session therefore
            ' does not overwrite the stored choice.
            If Not hassession Then
                Session("TEselectedEmpID") = ddEmployee.SelectedValue
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Time_Expense from the header fields. Each property name it assigns goes into mList,
    ''' which becomes te.ParamList just before the save. Missing job code, phase, hours or project,
    ''' or a total of zero or less, does not stop the save. Instead the slip is stored with the
    ''' incomplete image.
    ''' </summary>
    Protected Sub btnNew_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click

        Try
            hdnBufferState.Value = "0"

            Dim te As New Time_Expense
            Dim insertneeded As Boolean = False 'Apply_Tax's insert logic
            Dim jobcoderatechanged As Boolean = False
            Dim mList As New System.Collections.ArrayList
            Dim invaliddata As Boolean

            '********************************************************
            '*** Name of User
            '********************************************************
            If Not String.IsNullOrEmpty(gridTE_HiddenuserID.Value) Then
                ' An empty hidden user id skips this check. A non-empty value that is the empty
                ' GUID or not a GUID ends the handler silently with nothing saved.
                If gridTE_HiddenuserID.Value <> Guid.Empty.ToString AndAlso Guid.TryParse(gridTE_HiddenuserID.Value, te.user_id) Then
                Else
                    Exit Sub
                End If
            End If

            ' For an update, Hidden_TEID must hold a GUID. Otherwise Guid.Parse throws and the
            ' save-failure message is shown.
            te.time_expense_id = If(HiddenTE_UpdateType.Value = "NEW", Guid.NewGuid(), Guid.Parse(Hidden_TEID.Value))

            mList.Add("time_expense_id")


            '********************************************************
            '*** DB Update
            '********************************************************
            te.ol_client_id = 1
            mList.Add("ol_client_id")

            If HiddenTE_UpdateType.Value = "NEW" Then
                te.State = BoState.New
                insertneeded = True
                te.created_by_id = Guid.Parse(Session("gs_user_id").ToString())
                mList.Add("created_by_id")
            Else  'UPDATE
                te.State = BoState.Old
            End If
            ' This is provisional; the session user overwrites it at the modify-date step.
            te.modified_by_id = te.created_by_id
            mList.Add("modified_by_id")

            '********************************************************
            '*** Prepare from the Grid, the Old TE
            '********************************************************
            If te.State = BoState.Old Then
                Dim rs As DataTable
                ' Copies the stored slip's columns into te from the first non-null row. Fields the
                ' header does not set therefore keep their stored values. The later job code,
                ' project, rate type and charge status checks compare against what is stored.
                rs = Time_Expense.gf_GetTimeExpenseDetail(te.time_expense_id)

                For Each dr In rs.Rows
                    If dr IsNot Nothing Then
                        TypeHelper.gf_FillObjectProperties(te, dr)
                        Exit For
                    End If
                Next

            End If

            '********************************************************
            '*** Slip Date
            '********************************************************
            If Not String.IsNullOrEmpty(txtSlipDateheader.Text) Then
                ' Converts from the display format. An empty box uses the server's Today, not
                ' Session("ClientDate").
                te.slip_date = AOCulture.gf_ConvertToSystemDate(txtSlipDateheader.Text)
            Else
                te.slip_date = Today
            End If

            mList.Add("slip_date")

            '********************************************************
            '*** Job Code
            '********************************************************

            If Not String.IsNullOrWhiteSpace(txtJobCodeHeader.Text) Then
                If gridTE_HiddenJobCodeHeader.Value.Trim() <> "" Then
                    ' Flags a rate change when the chosen job code differs from the one loaded
                    ' from the stored slip. The flag is passed on to gf_SetJobCodeRate.
                    If te.job_code_id.ToString() <> gridTE_HiddenJobCodeHeader.Value Then
                        jobcoderatechanged = True
                    End If
                    te.job_code_id = Guid.Parse(gridTE_HiddenJobCodeHeader.Value)
                    mList.Add("job_code_id")
                    te.clc_display_jobcodename = txtJobCodeHeader.Text
                    mList.Add("clc_display_jobcodename")
                End If
            Else
                ' A missing job code marks the slip incomplete. On an update it also clears the
                ' stored code, while a new slip simply leaves it unset.
                invaliddata = True
                If te.State = BoState.Old Then
                    te.job_code_id = Guid.Empty
                    mList.Add("job_code_id")
                    te.clc_display_jobcodename = Nothing
                    mList.Add("clc_display_jobcodename")
                End If
            End If
            '********************************************************
            '*** Phase
            '********************************************************

            If Not String.IsNullOrWhiteSpace(txtPhaseHeader.Text) Then
                If gridTE_HiddenPhaseHeader.Value.Trim() <> "" Then
                    te.phase_id = Guid.Parse(gridTE_HiddenPhaseHeader.Value)
                    mList.Add("phase_id")
                    te.clc_display_phasename = txtPhaseHeader.Text
                    mList.Add("clc_display_phasename")
                    ' hdnOldPhaseID is the phase shown when the header was last reset, so
                    ' old_phase_id records the phase before this edit.
                    If hdnOldPhaseID.Value <> "" Then
                        te.old_phase_id = Guid.Parse(hdnOldPhaseID.Value)
                    End If

                End If
            Else
                invaliddata = True
                If te.State = BoState.Old Then
                    te.phase_id = Guid.Empty
                    mList.Add("phase_id")
                    te.clc_display_phasename = Nothing
                    mList.Add("clc_display_phasename")
                End If
            End If

            '********************************************************
            '*** User
            '********************************************************
            te.clc_display_user_name = ddEmployee.SelectedItem.Text
            mList.Add("clc_display_user_name")

            ' A failed TryParse sets user_id to Guid.Empty. The earlier guard has already stopped
            ' the empty-GUID and unparsable cases for a non-empty id.
            Guid.TryParse(gridTE_HiddenuserID.Value, te.user_id)
            mList.Add("user_id")

            '********************************************************
            '*** Slip Type
            '********************************************************
            te.slip_type_id = 1
            mList.Add("slip_type_id")

            '********************************************************
            '*** Hours
            '********************************************************
            If Not String.IsNullOrEmpty(txtHoursHeader.Text) AndAlso IsNumeric(txtHoursHeader.Text) Then
                ' Non-numeric or empty hours mark the slip incomplete. They leave te.hours as
                ' loaded, and "hours" is then absent from mList.
                Decimal.TryParse(txtHoursHeader.Text, te.hours)
                mList.Add("hours")
            Else
                invaliddata = True
            End If

            '********************************************************
            '*** Rate Type
            '********************************************************
            If te.rate_type_id <> 2 Then
                te.rate_type_id = 1
                mList.Add("rate_type_id")
            End If


            '********************************************************
            '*** Charge Status
            '********************************************************
            If te.charge_status_id <> -1 Then
                If chkChargeHeader.Checked = True Then
                    te.charge_status_id = 1
                    mList.Add("charge_status_id")
                Else
                    te.charge_status_id = 0
                    mList.Add("charge_status_id")
                End If
            ElseIf te.charge_status_id = -1 Then
                If chkChargeHeader.Checked = True Then
                    te.charge_status_id = 1
                    mList.Add("charge_status_id")
                End If
            End If

            '********************************************************
            '*** Description
            '********************************************************
            te.description = txtDescriptionHeader.Text
            mList.Add("description")


            '********************************************************
            '*** Create Update Date Stamps
            '********************************************************
            If te.State = BoState.New Then
                te.create_date = DateTime.Now()
                mList.Add("create_date")
            End If

            te.modify_date = DateTime.Now()
            mList.Add("modify_date")
            te.modified_by_id = Guid.Parse(Session("gs_user_id").ToString())

            '********************************************************
            '*** If we don't have the W-2 code, then we need to store it
            '********************************************************
            If te.State = BoState.New Then
                ' Only a new slip takes the employee's current cost rate, with NULL read as 0. An
                ' update keeps the rate copied from the stored row.
                te.cost_rate = mdlData.gf_ExecuteQueryScalar("SELECT isnull(Cost_rate,0) FROM User_Hr WHERE User_ID='" & te.user_id.ToString() & "'", CType(Session("cnGlobal"), SqlConnection))
                mList.Add("cost_rate")

            End If

            ' These clc totals use te.total before SetTotals runs. They are assigned again after
            ' the recalculation below.
            te.clc_total = te.total 'Added this Calculated Column 04/19/16 to run the report return Number instead of Text so that Period Total will work.
            mList.Add("clc_total")
            te.clc_time_hours = te.hours
            mList.Add("clc_time_hours")

            te.clc_time_total = te.total
            mList.Add("clc_time_total")

            ' *9/8/10 Get the Task Values TE grid
            If Hiddenusertaskfortask.Value.Trim() = "1" _
                AndAlso Not String.IsNullOrEmpty(Hiddentask.Value.Trim()) _
                AndAlso Not String.IsNullOrEmpty(txttask.Text) Then
                te.task_id = New Guid(Hiddentask.Value.Trim())
                mList.Add("task_id")
                te.clc_display_taskname = txttask.Text
                mList.Add("clc_display_taskname")
            ElseIf HiddenTE_UpdateType.Value <> "NEW" Then 'Not new
                te.task_id = Nothing
                mList.Add("task_id")
                te.clc_display_taskname = ""
                mList.Add("clc_display_taskname")
            End If

            '********************************************************
            '*** Update DB
            '********************************************************

            If HiddenTE_UpdateType.Value = "NEW" Then
                ' Re-applies the state from HiddenTE_UpdateType after the stored row was copied
                ' into te.
                te.State = BoState.New
            Else
                te.State = BoState.Old
            End If

            ' A project different from the stored one sets insertneeded for gf_SetJobCodeRate. A
            ' new slip already has it set.
            If gridTE_HiddenProjectHeader.Value <> te.project_id.ToString Then
                insertneeded = True
            End If
            If TimeAndExpense.gf_setProjectInfo(gridTE_HiddenProjectHeader.Value, te, mList) = False Then
                invaliddata = True
            End If
            gf_SetJobCodeRate(te, mList, insertneeded, False, jobcoderatechanged)

            ' *9/20/10 If withtax then tax needs to apply.
            If TEDetail.ApplyTax(te) Then
                mList.Add("tax_method")
                mList.Add("tax1")
                mList.Add("tax2")
                mList.Add("flag_tax1")
                mList.Add("flag_tax2")
            End If
            TEDetail.SetTotals(te)
            mList.Add("total")
            mList.Add("total_with_tax")
            te.clc_total = te.total
            te.clc_time_total = te.total
            ' Checked after SetTotals, so a computed total of zero or less marks the slip
            ' incomplete.
            If te.total <= 0 Then
                invaliddata = True
            End If

            ' The image is chosen in order: incomplete beats charge status, 1 gives complete, and
            ' 0 gives no-charge. A valid slip still at status -1 gets no image assignment.
            If invaliddata Then
                te.completion_image = Session("IMAGE_PATH") & "slip_incomplete.png"
                mList.Add("completion_image")
            ElseIf te.charge_status_id = 1 Then
                te.completion_image = Session("IMAGE_PATH") & "slip_complete.png"
                mList.Add("completion_image")
            ElseIf te.charge_status_id = 0 Then
                te.completion_image = Session("IMAGE_PATH") & "slip_nocharge.png"
                mList.Add("completion_image")
            End If

            te.ParamList = mList
            ' x keeps the state from before the save and chooses between the "Saved" and "Updated"
            ' message.
            Dim x = te.State

            If HiddenTE_UpdateType.Value = "NEW" Then
                te.CreateUpdateTimeExpense(False, False)
            Else
                te.CreateUpdateTimeExpense(True, False)
                ' After an update the header returns to new-slip mode, so the next click inserts.
                HiddenTE_UpdateType.Value = "NEW"
            End If


            'add 5/6/15
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            lf_InitializeControls(False)
            'add 5/6/15
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", _
                       "<script language=Javascript> gf_DisplayUpdateAddMessage('" & If(x = BoState.New, "Time Slip Saved Successfully.", "Time Slip Updated Successfully.") & "','MID'); </script>")
            Dim mDate As Date = te.slip_date
            ' The grid is refilled for the saved slip's date. This may differ from the day shown
            ' before the save.
            fp_FillTE_grid(mDate)

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Error Message", _
                       "<script language=Javascript> gf_DisplayUpdateAddMessage('Time Slip could not be saved.','MID'); </script>")
        End Try

    End Sub

    ' Daily Pager

    Protected Sub gridTE_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridTE.PageIndexChanging

        ' The page change refills with a default DateTime, not the date held in
        ' HiddenContextDayDate.
        gridTE.PageIndex = e.NewPageIndex
        Dim mDate As New DateTime()
        fp_FillTE_grid(mDate)

    End Sub


    ''NEW: addd on 14June 2012 

    Private Sub setSeletctedDate()
        ' Takes the column id after the "*". It throws when no "*" is present, and the shown
        ' callers have no Try around it.
        Dim strday As String = Split(HiddenContextDayDate.Value, "*")(1)
        Dim ContextDayDate As String
        ' Dropping the trailing digit maps, for example, "Wed_Div1" to "WED_DIV", which selects
        ' Wed_Date's text. After fp_SetTimeCardWeek that text is already in display format.
        Select Case strday.ToUpper().Substring(0, strday.Length - 1)
            Case "SUN_DIV"
                ContextDayDate = CType(Sun_Div1.FindControl("Sun_Date"), Label).Text
            Case "MON_DIV"
                ContextDayDate = CType(Mon_Div1.FindControl("Mon_Date"), Label).Text
            Case "TUE_DIV"
                ContextDayDate = CType(Tue_Div1.FindControl("Tue_Date"), Label).Text
            Case "WED_DIV"
                ContextDayDate = CType(Wed_Div1.FindControl("Wed_Date"), Label).Text
            Case "THU_DIV"
                ContextDayDate = CType(Thu_Div1.FindControl("Thu_Date"), Label).Text
            Case "FRI_DIV"
                ContextDayDate = CType(Fri_Div1.FindControl("Fri_Date"), Label).Text
            Case "SAT_DIV"
                ContextDayDate = CType(Sat_Div1.FindControl("Sat_Date"), Label).Text
            Case "TOTAL_DIV"
                ContextDayDate = CType(Total_Div1.FindControl("Sat_Date"), Label).Text
        End Select
        ' An unmatched id leaves ContextDayDate as Nothing, and the stored value is then kept.
        If Not String.IsNullOrEmpty(ContextDayDate) Then
            HiddenContextDayDate.Value = ContextDayDate & "*" & strday
        End If
    End Sub
    Private Sub RunReport()
        'ReportDocument_Time_Card.rpt
        Dim mReportCrystal As Integer = 0
        Dim ReportName = "Time Card"

        Try
            ' The week start comes from the header text, converted from display format.
            Dim WeekStartDate As DateTime = Date.Parse(AOCulture.gf_ConvertToSystemDate(txtTEWeek.Text))
            Dim SearchClause As String
            ' The employee filter is skipped when no employee is chosen or the all-employees GUID
            ' is selected.
            If Not String.IsNullOrEmpty(ddEmployee.SelectedValue) And Not (ddEmployee.SelectedValue = "00000000-0000-0000-0000-000000000000") Then
                SearchClause = " te.user_id='" & Replace(ddEmployee.SelectedValue.ToString(), "'", "''") & "'  AND  "
            End If
            ' Covers seven days, from the week start to six days later. The DateTime values are
            ' concatenated as text in the current culture. The clause ends with "AND" and is
            ' passed to PrintReport unchanged.
            SearchClause = SearchClause & " (te.slip_date >= '" & WeekStartDate & "'" & " AND " & "te.slip_date <= '" & WeekStartDate.AddDays(6) & "') AND "
            report.PrintReport(ReportName, mReportCrystal, Nothing, SearchClause, Nothing, Nothing, False, "", "")
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Handles a typed week. The date is snapped to the configured week start, the text is
    ''' rewritten in "Sun, 3 Mar, 2024" style, and ViewState("TEWeek") is updated. Headings and
    ''' summary are then rebuilt, and the grid is refilled with the default DateTime.
    ''' </summary>
    Private Sub txtTEWeek_TextChanged(sender As Object, e As System.EventArgs) Handles txtTEWeek.TextChanged
        Try

            hdnBufferState.Value = 0
            'modify date

            Dim TEStartWeekDate As DateTime = Date.Parse(AOCulture.gf_ConvertToSystemDate(txtTEWeek.Text))
            ' ViewState("StartOfWeek") must hold a value convertible to FirstDayOfWeek, or the
            ' conversion throws into the Catch.
            Dim TETempStartWeekDate As DateTime = fp_GetWeekStartDate(TEStartWeekDate, CType(Me.ViewState("StartOfWeek"), Microsoft.VisualBasic.FirstDayOfWeek))

            txtTEWeek.Text = TETempStartWeekDate.DayOfWeek.ToString().Substring(0, 3) & ", " & (TETempStartWeekDate.Day) & " " & (TETempStartWeekDate.ToString("MMM")) & ", " & TETempStartWeekDate.Year

            ' This stores a Date, while fp_SetTimeCardWeek stores display text. Its current-week
            ' branch handles both through Date.TryParse on ToString.
            Session("TEWeekBegin") = Date.Parse(txtTEWeek.Text)

            'Handle any potential TE Week changes:
            Me.ViewState("TEWeek") = TETempStartWeekDate
            fp_SetWeekDayHeadings()
            fp_FillWeekSummary()
            Dim mDate As New DateTime()
            fp_FillTE_grid(mDate)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads the start-of-week day number for the session's client. A missing or empty result gives
    ''' 1. The return type is Object because no As clause is given.
    ''' </summary>
    Private Function fp_getStartOfWeek()


        Dim mquery As Object
        ' Single quotes in the client id are doubled before it is placed inside the quoted SQL
        ' literal.
        mquery = "SELECT start_of_week_day_number FROM invoice_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "'" & ";"
        mquery = mdlData.gf_ExecuteQueryScalar(mquery.ToString(), CType(Current.Session("cnGlobal"), Data.SqlClient.SqlConnection))
        If mquery Is Nothing OrElse mquery.ToString() = "" Then
            fp_getStartOfWeek = 1
        Else
            fp_getStartOfWeek = mquery
        End If

    End Function


End Class

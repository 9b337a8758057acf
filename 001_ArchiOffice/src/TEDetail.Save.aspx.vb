' Saves a time or expense slip kept in session, and refills the page's controls and hidden fields
' from the slip afterward. Save_Click reads the slip from Session("_timeExpObj"). A slip whose
' completion image marks it draft, billed or approved gets a restricted update of only the fields
' named in its ParamList. Any other slip goes to the page-level _timeexpenseObj and
' fp_CreateUpdate_TimeExpense. Either way, fp_InitilizeControl then displays _timeexpenseObj and
' calls lf_setTaxRelatedDetail for the project's tax settings, unless save-and-new puts a fresh
' slip into session instead.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Collections
Imports System.Management
Imports BOWC

Partial Public Class TEDetail
    Inherits System.Web.UI.Page
#Region "Code in this region does not need modification. This code initializes the page"

    ''' <summary>
    ''' Resets the grid to the client's current day, reloads all grid rows, and rebuilds the date
    ''' label as the abbreviated weekday, the unpadded day number, the abbreviated month and the
    ''' year. The slip form is refreshed only when a slip is loaded whose State is non-zero.
    ''' </summary>
    Private Sub cmdTodaytDayGrid_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTodaytDayGrid.Click
        Try
            ' Session("ClientDate") must hold a date; .Date drops its time of day, so the grid
            ' date is midnight of that day.
            Session("gridDate") = Session("ClientDate").Date
            fp_FillTEGrid("ALL")
            txtGridDate.Text = CDate(Session("gridDate")).DayOfWeek.ToString().Substring(0, 3) + ", " + CStr(CDate(Session("gridDate")).Day) + " " + CDate(Session("gridDate")).ToString("MMM") + ", " + CStr(CDate(Session("gridDate")).Year)
            If Not (_timeexpenseObj Is Nothing) Then
                If _timeexpenseObj.State <> 0 Then
                    fp_InitilizeControl()
                End If
            End If
        Catch dg As Exception
            Dim ex As Exception = dg
            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact.
            Throw
        End Try
    End Sub


#End Region

#Region "Save Click"

    ''' <summary>
    ''' Handles the Click event of the Save control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Protected Sub Save_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional ByVal isBtnSaveNewClicked As Boolean = False) Handles saveBtn.Click
        Try
            ' The session slip may be Nothing; it then skips the restricted branch and reaches the
            ' full save below as Nothing.
            Dim _timeExpObj As Time_Expense = Session("_timeExpObj")

            If Not _timeExpObj Is Nothing Then
                If Not _timeExpObj.completion_image Is Nothing Then
                    ' The completion image path acts as the slip's status here; a draft, billed or
                    ' approved slip only has a limited set of fields written.
                    If _timeExpObj.completion_image.Contains("slip_draft") OrElse _timeExpObj.completion_image.Contains("slip_billed") OrElse _timeExpObj.completion_image.Contains("slip_approved") Then
                        ' A new list discards names left from an earlier request, so only the
                        ' fields added below accompany this update.
                        _timeExpObj.ParamList = New ArrayList()
                        If _timeExpObj.slip_type_id = 2 Then ' expense
                            ' Each employee flag is updated only when the user holds the matching
                            ' right; without it the checkbox is ignored and the field name is not
                            ' queued.
                            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "mark_paid_out_after_AB") Then
                                If chkEPO.Checked = True Then
                                    _timeExpObj.flag_employee_paid_out = 1
                                Else
                                    _timeExpObj.flag_employee_paid_out = 0
                                End If
                                _timeExpObj.ParamList.Add("flag_employee_paid_out")
                            End If
                            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "mark_reimbursable_after_AB") Then
                                If chkER.Checked = True Then
                                    _timeExpObj.flag_employee_reimbursable = 1
                                Else
                                    _timeExpObj.flag_employee_reimbursable = 0
                                End If
                                _timeExpObj.ParamList.Add("flag_employee_reimbursable")
                            End If
                            Try
                                ' A new receipt is stored only when a file is posted and an
                                ' employee is selected; gf_CreateRecipt is also given the
                                ' ParamList.
                                If floadreceipt.HasFile AndAlso Not String.IsNullOrEmpty(HiddenEmpName.Value) Then
                                    gf_CreateRecipt(_timeExpObj, lnkrcpt, floadreceipt, filenamechanged, _timeExpObj.ParamList, True)
                                Else
                                    ' The slip had a receipt but the hidden receipt name is now
                                    ' empty, so the file is deleted and both the flag and the
                                    ' display name are cleared and queued for writing.
                                    If _timeExpObj.flag_receipt = 1 AndAlso String.IsNullOrEmpty(hdnreceiptName.Value) Then
                                        lf_DeleteRecipt(_timeExpObj.project_id.ToString(), lnkrcpt.Text, True)
                                        _timeExpObj.flag_receipt = 0
                                        _timeExpObj.ParamList.Add("flag_receipt")
                                        _timeExpObj.clc_display_receipt_attached = Nothing
                                        _timeExpObj.ParamList.Add("clc_display_receipt_attached")
                                    End If
                                End If
                            Catch ex As Exception
                                ' The rethrow reaches the outer Catch, which shows the failure
                                ' alert.
                                Throw
                            End Try
                        End If
                        ' fp_InitilizeControl always sets the changed marker to 1, so this runs
                        ' whenever the hidden rate is non-empty. The rate is copied onto the
                        ' object either way but only written when permitted. A non-numeric marker
                        ' makes CDbl throw into the outer Catch.
                        If Not String.IsNullOrEmpty(hiddeniscostratechanged.Value) AndAlso CDbl(hiddeniscostratechanged.Value) = 1 AndAlso Not String.IsNullOrEmpty(hiddeniscostrate.Value) Then
                            _timeExpObj.cost_rate = Double.Parse(hiddeniscostrate.Value)
                            ' Time slips (type 1) check edit_time_cost and every other type checks
                            ' edit_expense_cost.
                            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, If(_timeExpObj.slip_type_id = 1, "edit_time_cost", "edit_expense_cost")) Then
                                _timeExpObj.ParamList.Add("cost_rate")
                            End If
                        End If
                        _timeExpObj.notes = txtNotes.Text
                        _timeExpObj.ParamList.Add("notes")
                        ' Notes and time_expense_id are the only names added without any
                        ' condition.
                        _timeExpObj.ParamList.Add("time_expense_id")
                        ' A return of 0 counts as failure; the exception lands in the outer Catch.
                        If _timeExpObj.CreateUpdateTimeExpense(True, False) = 0 Then Throw New ApplicationException("The slip could not be saved.")

                        ' The same type and key are used for the failure alert, so a page
                        ' registers at most one of the two blocks.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Save Alert", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense Updated Successfully.','MID'); </script>")
                        ' Save-and-new puts a blank slip in session and refills the form for it;
                        ' otherwise the saved slip is redisplayed.
                        If isBtnSaveNewClicked Then
                            _timeexpenseObj = New Time_Expense()
                            Session("_timeExpObj") = _timeexpenseObj
                            lf_fillControl(True)
                        Else
                            _timeexpenseObj = _timeExpObj
                            fp_InitilizeControl()
                        End If
                        ' Exit Try skips the full save below; the Finally block still runs.
                        Exit Try
                    End If
                End If
            End If

            ' Every slip not handled above, including a missing one, is saved through the
            ' page-level field.
            _timeexpenseObj = _timeExpObj

            fp_CreateUpdate_TimeExpense(False)

            If isBtnSaveNewClicked Then
                _timeexpenseObj = New Time_Expense()
                ' This path gives the new slip charge status 1; the restricted branch above does
                ' not set it.
                _timeexpenseObj.charge_status_id = 1
                Session("_timeExpObj") = _timeexpenseObj
                lf_fillControl(True)
            Else
                fp_InitilizeControl()
            End If
        Catch ex As Exception
            ' fp_CreateUpdate_TimeExpense reports the full save's failures itself; this shows those of the
            ' restricted save above, whose update returns 0 when it fails.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Save Alert", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense could not be saved.','MID'); </script>")
        Finally
            ' Runs on success, failure and Exit Try alike, so the buffer marker is always reset to
            ' "0".
            hdnBufferState.Value = "0"
        End Try
    End Sub


    ''' <summary>
    ''' Fp_s the clear controls.
    ''' </summary>
    Private Sub fp_ClearControls()
        ' Resets the form to an empty slip; the receipt, invoice and hidden identifier fields are
        ' blanked with it.
        Me.txtEmpName.Text = ""
        Me.txtProjectName.Text = ""
        Me.pname.Value = ""
        Me.txtPhaseName.Text = ""
        Me.txtJobCodeName.Text = ""
        Me.txtDate.Text = ""
        Me.optTime.Checked = True
        Me.chkER.Checked = False
        Me.chkEPO.Checked = False
        ' SelectedIndex -1 removes any selection rather than choosing the first item.
        Me.ddRole.SelectedIndex = -1
        Me.lblHrsRemaining.Text = CStr(0)
        Me.lblHrsUsed.Text = CStr(0)
        Me.chkClientNR.Checked = False
        Me.chkApplymarkup.Checked = False
        Me.txtStartTime.Text = ""
        Me.txtEndTime.Text = ""
        Me.txtHours.Text = ""
        Me.txtRate.Text = ""
        Me.lblAmount.Text = "0.000"
        Me.ddRateType.SelectedIndex = -1
        Me.lblTotalWithTax.Text = ""
        Me.ddChargeStatus.SelectedIndex = -1
        Me.lblStatus.Text = "Current"
        Me.txtDescription.Text = ""
        Me.txtNotes.Text = ""
        Me.Hidden_TEID.Value = ""
        Me.HiddenEmpName.Value = ""
        Me.HiddenEndTime.Value = ""
        Me.imgSlipstatus.ImageUrl = "../AO_Images/slip_incomplete.png"
        ' This assignment comes after the earlier "Current", so a cleared form shows Incomplete,
        ' matching the incomplete icon.
        Me.lblStatus.Text = "Incomplete"
        hdninvoicid.Value = ""
        hdninvoiceno.Value = ""
    End Sub


    ''' <summary>
    ''' Fp_s the initilize control.
    ''' </summary>
    Private Sub fp_InitilizeControl()

        ' Any failing statement is skipped and filling continues. A lookup that finds no item, or
        ' a null string property, leaves that control unchanged instead of raising.
        On Error Resume Next

        If _timeexpenseObj Is Nothing Then
            Exit Sub
        End If

        ' A new slip without a date defaults to the server's date, not Session("ClientDate").
        If _timeexpenseObj.State = BoState.New AndAlso _timeexpenseObj.slip_date = Date.MinValue Then
            _timeexpenseObj.slip_date = Date.Now.Date
        End If
        Me.txtEmpName.Text = _timeexpenseObj.clc_display_user_name
        ' Gives the abbreviated day and month, a two-digit day, then a comma and the four-digit
        ' year with no space.
        Me.txtDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", _timeexpenseObj.slip_date)

        ' "f" gives two decimals, so 7.5 hours shows as 7.50.
        Me.txtHours.Text = String.Format("{0:f}", _timeexpenseObj.hours)

        Me.txtDescription.Text = _timeexpenseObj.description
        Me.txtNotes.Text = _timeexpenseObj.notes
        Me.txtRate.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.bill_rate, 3)
        Me.chkrequireApproval.Checked = If(_timeexpenseObj.flag_approved = 1, True, False)
        Me.chkApplymarkup.Checked = If(_timeexpenseObj.flag_markup = 1, True, False)
        Me.chkEPO.Checked = If(_timeexpenseObj.flag_employee_paid_out = 1, True, False)
        Me.chkClientNR.Checked = If(_timeexpenseObj.flag_reimbursable = 1, True, False)
        Me.chkER.Checked = If(_timeexpenseObj.flag_employee_reimbursable = 1, True, False)
        setapproveby()
        Me.pname.Value = _timeexpenseObj.clc_project_name
        Me.pnumber.Value = _timeexpenseObj.clc_project_number
        Me.txtPhaseName.Text = _timeexpenseObj.clc_display_phasename
        Me.txtJobCodeName.Text = _timeexpenseObj.clc_display_jobcodename
        Me.imgSlipstatus.ImageUrl = If(_timeexpenseObj.completion_image.Trim() = "", "../AO_Images/slip_incomplete.png", _timeexpenseObj.completion_image)
        Me.txttask.Text = _timeexpenseObj.clc_display_taskname
        Me.lblAmount.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.total, 3)
        Me.lblTotalWithTax.Text = String.Format("{0:f}", _timeexpenseObj.total_with_tax)
        Me.HiddenEmpName.Value = _timeexpenseObj.user_id.ToString()
        Me.HiddenPhaseName.Value = _timeexpenseObj.phase_id.ToString()
        Me.hdnOldPhaseID.Value = _timeexpenseObj.phase_id.ToString()
        Me.HiddenJobCodeName.Value = _timeexpenseObj.job_code_id.ToString()
        Me.Hidden_TEID.Value = _timeexpenseObj.time_expense_id.ToString()
        ' A project identifier already posted in the hidden field overrides the slip's own. A
        ' value containing "|." keeps only the text before the first "|". A value that fails to
        ' parse leaves project_id as Guid.Empty, because TryParse writes the default on failure.
        If Not String.IsNullOrEmpty(Me.HiddenProjectName.Value) Then
            If Not Me.HiddenProjectName.Value = Guid.Empty.ToString() Then
                If Me.HiddenProjectName.Value.Contains("|.") Then
                    Me.HiddenProjectName.Value = Me.HiddenProjectName.Value.Split("|")(0)
                End If
                Guid.TryParse(Me.HiddenProjectName.Value, _timeexpenseObj.project_id)
            End If
        End If
        Me.HiddenProjectName.Value = _timeexpenseObj.project_id.ToString()
        Me.ddChargeStatus.SelectedIndex = -1
        ' If no item has this charge status, FindByValue returns Nothing and the statement is
        ' skipped by On Error.
        Me.ddChargeStatus.Items.FindByValue(_timeexpenseObj.charge_status_id).Selected = True
        ' slip_type_id is compared with the string "1"; VB converts it, so only type 1 counts as
        ' time.
        _istime = _timeexpenseObj.slip_type_id = "1"
        Me.optTime.Checked = _istime
        Me.optExpense.Checked = Not _istime
        Me.imgSlipstatus.ImageUrl = If(_timeexpenseObj.completion_image.Trim() = "", "../AO_Images/slip_incomplete.png", _timeexpenseObj.completion_image)
        If Not _timeexpenseObj.rate_type_id = 0 Then

            Me.ddRateType.SelectedIndex = -1
            Me.ddRateType.Items.FindByValue(_timeexpenseObj.rate_type_id).Selected = True

        End If
        Me.Hiddentask.Value = _timeexpenseObj.task_id.ToString()
        ' Marked 1 when the slip carries a parseable, non-empty task GUID. lf_setTaxRelatedDetail
        ' later overwrites it with the project's task flag when the slip has a project.
        Me.Hiddenusertaskfortask.Value = 0
        If Not String.IsNullOrEmpty(Me.Hiddentask.Value.Trim()) Then
            If Not Me.Hiddentask.Value = Guid.Empty.ToString() Then
                Dim blnExists As Boolean = Guid.TryParse(Me.Hiddentask.Value, _timeexpenseObj.task_id)
                If blnExists Then
                    Me.Hiddenusertaskfortask.Value = "1"
                End If
            End If
        End If

        ' Each tax flag sets both its checkbox and a hidden "CHECKED" marker for the client side.
        If _timeexpenseObj.flag_tax1 = 1 Then
            Me.chkapplyPST.Checked = True
            Me.hdnchkPST.Value = "CHECKED"
        Else
            Me.chkapplyPST.Checked = False
            Me.hdnchkPST.Value = ""
        End If
        If _timeexpenseObj.flag_tax2 = 1 Then
            Me.chkapplyGST.Checked = True
            Me.hdnchkGST.Value = "CHECKED"
        Else
            Me.chkapplyGST.Checked = False
            Me.hdnchkGST.Value = ""
        End If
        If Not String.IsNullOrEmpty(_timeexpenseObj.tax_method) Then
            ' The item is checked first, so an unknown tax method leaves the current selection
            ' unchanged.
            If Not Me.ddlTaxType.Items.FindByValue(_timeexpenseObj.tax_method) Is Nothing Then
                Me.ddlTaxType.SelectedIndex = -1
                Me.ddlTaxType.Items.FindByValue(_timeexpenseObj.tax_method).Selected = True
            End If

        End If


        Me.lblExt.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.total.ToString(), 3)
        ' Tax rates are shown as percentages, so a stored 0.05 displays as 5. The PST text is
        ' replaced further down by the percent-formatted value.
        Me.lblCalTax1.Text = If(Not IsNumeric(_timeexpenseObj.tax1), AOCulture.gf_ApplyCurrencyFormat("00", 3), AOCulture.gf_ApplyCurrencyFormat((_timeexpenseObj.tax1 * 100).ToString(), 3))
        Me.txtapplyPST.Text = If(Not IsNumeric(_timeexpenseObj.tax1), AOCulture.gf_ApplyCurrencyFormat("00", 3), AOCulture.gf_ApplyCurrencyFormat((_timeexpenseObj.tax1 * 100).ToString(), 3))
        If IsNumeric(_timeexpenseObj.tax2) Then
            Me.lblCalTax2.Text = (_timeexpenseObj.tax2 * 100)
            Me.txtapplyGST.Text = (_timeexpenseObj.tax2 * 100)
        End If
        Me.lblTotalWithTax.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.total_with_tax, 3)

        Me.hdnreceiptName.Value = _timeexpenseObj.clc_display_receipt_attached

        ' Only the first row is read. Remaining hours are budget_hours minus tHours: a budget of
        ' 40 with 12.5 used gives 27.5. For a 3-hour slip, the hidden fields hold 9.5 used and
        ' 30.5 remaining, the totals without this slip.
        Dim dt As DataTable = Time_Expense.gf_GetHoursRemaining(_timeexpenseObj.phase_id, _timeexpenseObj.slip_type_id)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            Dim hoursUsed As Decimal = 0.0
            Decimal.TryParse(dt(0)("tHours").ToString(), hoursUsed)
            Dim ProjectedActualHour As Decimal = 0.0
            Decimal.TryParse(dt(0)("budget_hours").ToString(), ProjectedActualHour)
            Dim HoursRemaining As Decimal = ProjectedActualHour - hoursUsed
            Me.lblHrsRemaining.Text = Math.Round(HoursRemaining, 2).ToString()
            Me.lblHrsUsed.Text = hoursUsed
            hiddenHoursUsed.Value = Convert.ToDouble(hoursUsed) - _timeexpenseObj.hours
            hiddenHoursRemaining.Value = Convert.ToDouble(HoursRemaining) + _timeexpenseObj.hours
        End If
        ' Packed as method;rate1;rate2 with the rates as percentages, as in the tax labels above.
        taxParams.Value = _timeexpenseObj.tax_method & ";" & _timeexpenseObj.tax1 * 100 & ";" & _timeexpenseObj.tax2 * 100

        ' A role stored by name wins; only when it is empty is the role matched by role_id.
        If Not String.IsNullOrEmpty(_timeexpenseObj.employee_role) Then
            If Not ddRole.Items.FindByText(_timeexpenseObj.employee_role) Is Nothing Then
                ddRole.SelectedIndex = -1
                ddRole.Items.FindByText(_timeexpenseObj.employee_role).Selected = True
            End If
        Else
            If Not ddRole.Items.FindByValue(_timeexpenseObj.role_id.ToString()) Is Nothing Then
                ddRole.SelectedIndex = -1
                ddRole.Items.FindByValue(_timeexpenseObj.role_id.ToString()).Selected = True
            End If
        End If
        Me.Hiddenstate.Value = "SAVED"
        ' New DateTime().Date equals DateTime.MinValue, so only a real start time is shown, in
        ' short time format.
        If Not (New DateTime().Date = _timeexpenseObj.start_time) Then
            Me.txtStartTime.Text = String.Format("{0:t}", _timeexpenseObj.start_time)
        Else
            Me.txtStartTime.Text = ""
        End If
        If Not (New DateTime().Date = _timeexpenseObj.end_time) Then
            Me.txtEndTime.Text = String.Format("{0:t}", _timeexpenseObj.end_time)
        Else
            Me.txtEndTime.Text = ""
        End If
        ' A start time with no end time means a running timer, shown by the "on" icon.
        If Not String.IsNullOrEmpty(Me.txtStartTime.Text) AndAlso String.IsNullOrEmpty(Me.txtEndTime.Text) Then
            Me.cmd_Timer.ImageUrl = "../AO_Images/on.png"
        Else
            Me.cmd_Timer.ImageUrl = "../AO_Images/off.png"
        End If

        If _timeexpenseObj.flag_receipt = 1 Then

            Me.lnkrcpt.Text = _timeexpenseObj.clc_display_receipt_attached

            ' The link text is the receipt's display name, and the path is resolved from that name
            ' and the project.
            Me.hdnReceiptPath.Value = gf_GetReciptPath(Me.lnkrcpt.Text, _timeexpenseObj.project_id.ToString())

        Else
            Me.lnkrcpt.Text = ""
            Me.hdnReceiptPath.Value = ""
        End If


        Me.lnkslipstatus.Visible = True
        ' "Billed" and the invoice number appear only when an invoice is set and the image,
        ' compared case-insensitively, contains slip_billed. A slip with an invoice but another
        ' image keeps its current status text.
        If Not _timeexpenseObj.invoice_id = Guid.Empty AndAlso Not String.IsNullOrEmpty(_timeexpenseObj.invoice_id.ToString()) Then
            If _timeexpenseObj.completion_image.ToUpper().Contains("slip_billed".ToUpper()) Then

                Me.lblStatus.Text = "Billed"
                Me.lblInvoiceNumber.Text = _timeexpenseObj.clc_invoice_number
                Me.lblInvoiceNumber.Visible = True
                Me.hdninvoicid.Value = _timeexpenseObj.invoice_id.ToString()
                Me.hdninvoiceno.Value = _timeexpenseObj.clc_invoice_number
            End If
        Else
            Me.hdninvoicid.Value = ""
            Me.hdninvoiceno.Value = ""
            Me.lblInvoiceNumber.Visible = False
            Me.lblStatus.Text = "Current"
        End If
        hdntax_method.Value = _timeexpenseObj.tax_method
        hdntax_rate1.Value = CStr(_timeexpenseObj.tax1 * 100)
        hdntax_rate2.Value = CStr(_timeexpenseObj.tax2 * 100)
        ' Set tax fields
        If _timeexpenseObj.flag_tax1 = 1 Then chkapplyPST.Checked = True
        If _timeexpenseObj.flag_tax2 = 1 Then chkapplyGST.Checked = True
        ' The hidden rates are converted back into fractions and formatted with "p", so a rate of
        ' 7 shows as 7.00 % in the current culture.
        txtapplyPST.Text = (Decimal.Parse(hdntax_rate1.Value) / 100).ToString("p")
        txtapplyGST.Text = (Decimal.Parse(hdntax_rate2.Value) / 100).ToString("p")

        If Not _timeexpenseObj Is Nothing Then
            If Not _timeexpenseObj.project_id = Guid.Empty Then
                ' Project tax details are loaded only for a slip linked to a project.
                lf_setTaxRelatedDetail(_timeexpenseObj.project_id)
            End If
        End If

        hiddeniscostrate.Value = CStr(_timeexpenseObj.cost_rate)
        txtusercostrate.Text = AOCulture.gf_ApplyCurrencyFormat(_timeexpenseObj.cost_rate, 3)
        ' Setting the marker here means a later restricted save always treats the displayed cost
        ' rate as changed.
        hiddeniscostratechanged.Value = CStr(1)


        ' The approval checkbox appears only when the current user's project membership has
        ' flag_approve_slips set to 1. Quotes in the user id are doubled, and the project id is a
        ' Guid string that cannot contain quotes. Slips with charge status -1 skip the check.
        chkrequireApproval.Visible = False
        If Not _timeexpenseObj.charge_status_id = -1 Then
            Dim strcheckexistingSA As String = "select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & _timeexpenseObj.project_id.ToString() & "' and user_id='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "'"
            Dim strflagSA As String
            strflagSA = gf_ExecuteQueryScalar(strcheckexistingSA, Session("cnGlobal"))
            If Not String.IsNullOrEmpty(strflagSA) AndAlso strflagSA = "1" Then
                chkrequireApproval.Visible = True
            End If
        End If

        ddExpenseType.SelectedIndex = -1
        ' The expense type is matched by account code first and by the slip code text second.
        If Not ddExpenseType.Items.FindByValue(_timeexpenseObj.account_code_id.ToString()) Is Nothing Then
            ddExpenseType.Items.FindByValue(_timeexpenseObj.account_code_id.ToString()).Selected = True
        ElseIf Not ddExpenseType.Items.FindByText(_timeexpenseObj.clc_slip_code.ToString()) Is Nothing Then
            ddExpenseType.Items.FindByText(_timeexpenseObj.clc_slip_code.ToString()).Selected = True
        End If

        ' If start_time or end_time has no value, .Value throws, the statement is skipped, and the
        ' hidden field keeps its previous value.
        Me.HiddenStartTime.Value = CStr(_timeexpenseObj.start_time.Value)
        Me.HiddenEndTime.Value = CStr(_timeexpenseObj.end_time.Value)
        Me.hdnFlagHourly.Value = _timeexpenseObj.flag_hourly_fee
    End Sub

    ''' <summary>
    ''' Reads the project's approval, task and tax settings into the page. Settings are joined to
    ''' project_bill on project_id, and any exception is swallowed, so the hidden tax detail keeps
    ''' its earlier value.
    ''' </summary>
    Private Sub lf_setTaxRelatedDetail(ByVal project_id As Guid)
        Dim dtProjTaxData As DataTable
        Dim PrjTaxParam As String
        Try
            dtProjTaxData = TypeHelper.gf_GetDataTable("select isnull(p.flag_slip_approval,0) as flag_slip_approval,pb.tax_method," & _
            "ISNULL(flag_use_tasks_for_time, 0) As FUTFT, tax_rate1,tax_rate2,tax_rate_exp,tax_rate_time from project p inner join " & _
            " project_bill pb on pb.project_id=p.project_id where p.project_id='" & project_id.ToString() & "'")
            PrjTaxParam = String.Empty
            ' With no matching row, the hidden detail is set to an empty string and the task flag
            ' is not touched.
            For Each dr In dtProjTaxData.Rows
                ' The approval requirement is only ever set to 1 here, never cleared back to 0.
                If dr("flag_slip_approval") = 1 AndAlso Not _timeexpenseObj Is Nothing Then
                    _timeexpenseObj.clc_project_requires_approval = 1
                End If
                ' The string restarts on each row, so with several rows only the last one's values
                ' are kept. Each entry is key:value followed by "|.", for example
                ' "tax_rate1:0.05|.".
                PrjTaxParam = "tax_method:" & dr("tax_method").ToString() & "|."
                PrjTaxParam = PrjTaxParam & "tax_rate1:" & dr("tax_rate1").ToString() & "|."
                PrjTaxParam = PrjTaxParam & "tax_rate2:" & dr("tax_rate2").ToString() & "|."
                PrjTaxParam = PrjTaxParam & "tax_rate_exp:" & dr("tax_rate_exp").ToString() & "|."
                PrjTaxParam = PrjTaxParam & "tax_rate_time:" & dr("tax_rate_time").ToString() & "|."
                ' The project's task setting replaces whatever fp_InitilizeControl derived from
                ' the slip's own task.
                If dr("FUTFT").ToString() = "1" Then
                    Me.Hiddenusertaskfortask.Value = "1"
                Else
                    Me.Hiddenusertaskfortask.Value = "0"
                End If
            Next
            hdnprojecttaxdetail.Value = PrjTaxParam
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gets the value of a field of the current row as a string.
    ''' </summary>
    Private Function getPropertyValue(ByVal _fieldName As String) As String
        ' Returns an empty string for a missing or DBNull field, and the field's ToString
        ' otherwise.
        If Not _row(_fieldName) Is Nothing Then
            If _row(_fieldName) Is System.DBNull.Value Then
                Return ""
            Else
                Return _row(_fieldName).ToString()
            End If
        Else
            Return ""
        End If
    End Function
#End Region

End Class

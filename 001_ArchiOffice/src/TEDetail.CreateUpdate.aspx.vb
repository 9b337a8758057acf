Imports System.IO
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOffice.AOCulture

Partial Class TEDetail
  Inherits System.Web.UI.Page

  ''' <summary>
  ''' Collects the slip from the Time_Expense object held in Session("_timeExpObj") and from the
  ''' form. Each value is written onto that object, and its field name is added to ParamFieldList,
  ''' which becomes the ParamList used by CreateUpdateTimeExpense. Along the way _missfield records
  ''' every missing required value and so decides the completion image. With setApproved True a
  ''' complete slip is also marked approved. Any exception shows a failure message, and the page
  ''' view is logged either way.
  ''' </summary>
  Private Sub fp_CreateUpdate_TimeExpense(Optional ByVal setApproved As Boolean = False)
    Try
      ' If the session holds no object, the first member access on it throws and the outer Catch
      ' shows the failure message.
      Dim ParamDB_Obj As Time_Expense = Session("_timeExpObj")
      Dim ParamFieldList As New ArrayList
      ' Insert versus update is decided from the page's _timeexpenseObj, while most later branches
      ' test ParamDB_Obj.State instead.
      Dim _IsUpdate As Boolean = True
      Dim _missfield As Boolean = False
      Dim Bolistime As Boolean = False

      Dim IsApprovedTimeExpense As Boolean = False
      If optTime.Checked Then
        Bolistime = True
        ' _istime is the page flag that Page_PreRender reads to set HiddenEntryType to TIME.
        _istime = True
      End If

      If _timeexpenseObj.State = BoState.New Then
        _IsUpdate = False
        ' If the session user id does not parse, TryParse leaves created_by_id as Guid.Empty.
        Guid.TryParse(Session("gs_user_id"), ParamDB_Obj.created_by_id)
        ParamFieldList.Add("created_by_id")
      ElseIf _timeexpenseObj.State = BoState.Old Then
        _IsUpdate = True
      End If

      ' A provisional value that is replaced by the session user inside the permission block, so
      ' only a user who fails that check saves with the creator as modifier.
      ParamDB_Obj.modified_by_id = ParamDB_Obj.created_by_id
      ParamFieldList.Add("modified_by_id")

      ' Field values are written only for a user holding edit_all or for the slip's own employee.
      ' Otherwise ParamFieldList holds just the creator and modifier fields, and the save further
      ' down still runs with them.
      If gf_GetOneSecurity(SecModules.TimeExpense, "edit_all") _
       OrElse Session("gs_user_id").ToString() = HiddenEmpName.Value Then

        ' A new slip gets a fresh id; an existing one keeps its id, and the id is listed in both
        ' cases.
        If ParamDB_Obj.State = BoState.New Then
          ParamDB_Obj.time_expense_id = Guid.NewGuid()
          ParamFieldList.Add("time_expense_id")
        Else
          ParamDB_Obj.time_expense_id = ParamDB_Obj.time_expense_id
          ParamFieldList.Add("time_expense_id")
        End If


        ' A blank date defaults to today in the AO date format, so the box also shows the date
        ' that is saved.
        If String.IsNullOrEmpty(txtDate.Text) OrElse String.IsNullOrWhiteSpace(txtDate.Text) Then txtDate.Text = AOCulture.gf_ApplyDateTimeFormat(Today(), AOCulture.Format.AODate)
        ParamDB_Obj.slip_date = AOCulture.gf_ConvertToSystemDate(txtDate.Text)
        ParamFieldList.Add("slip_date")

        ' ol_client_id is always written as 1 here.
        ParamDB_Obj.ol_client_id = 1
        ParamFieldList.Add("ol_client_id")

        ' 1 means time and 2 expense; the same values decide _istime and the saved slip type
        ' preference after the save.
        ParamDB_Obj.slip_type_id = If(Bolistime, 1, 2)
        ParamFieldList.Add("slip_type_id")

        ' Employee, phase and job code follow one rule. A blank or Guid.Empty hidden id marks the
        ' slip incomplete, and an existing slip then has the field cleared and listed so the
        ' stored value is overwritten. A new slip leaves the field unlisted. Phase and job code
        ' also need their display text to be present.
        If HiddenEmpName.Value.Trim() <> "" AndAlso HiddenEmpName.Value <> Guid.Empty.ToString Then
          ParamDB_Obj.user_id = Guid.Parse(HiddenEmpName.Value)
          ParamFieldList.Add("user_id")
          ParamDB_Obj.clc_display_user_name = txtEmpName.Text
          ParamFieldList.Add("clc_display_user_name")

        Else
          _missfield = True
          If ParamDB_Obj.State = BoState.Old Then
            ParamDB_Obj.user_id = Guid.Empty
            ParamFieldList.Add("user_id")
            ParamDB_Obj.clc_display_user_name = Nothing
            ParamFieldList.Add("clc_display_user_name")
          End If

        End If

        ParamDB_Obj.modified_by_id = Guid.Parse(Session("gs_user_id"))

        ParamFieldList.Add("modified_by_id")


        If HiddenPhaseName.Value.Trim <> "" AndAlso HiddenPhaseName.Value <> Guid.Empty.ToString AndAlso Not String.IsNullOrEmpty(txtPhaseName.Text) Then

          ParamDB_Obj.phase_id = Guid.Parse(HiddenPhaseName.Value)
          ParamFieldList.Add("phase_id")
          ParamDB_Obj.clc_display_phasename = txtPhaseName.Text
          ParamFieldList.Add("clc_display_phasename")
          If Not hdnOldPhaseID.Value = "" Then
            ParamDB_Obj.old_phase_id = Guid.Parse(hdnOldPhaseID.Value)
          End If

        Else
          _missfield = True
          If ParamDB_Obj.State = BoState.Old Then
            ParamDB_Obj.phase_id = New Guid
            ParamFieldList.Add("phase_id")
            ParamDB_Obj.clc_display_phasename = ""
            ParamFieldList.Add("clc_display_phasename")
          End If

        End If

        If HiddenJobCodeName.Value.Trim <> "" AndAlso HiddenJobCodeName.Value <> Guid.Empty.ToString AndAlso Not String.IsNullOrEmpty(txtJobCodeName.Text) Then
          ParamDB_Obj.job_code_id = Guid.Parse(HiddenJobCodeName.Value)
          ParamFieldList.Add("job_code_id")

          ParamDB_Obj.clc_display_jobcodename = txtJobCodeName.Text
          ParamFieldList.Add("clc_display_jobcodename")
        Else
          _missfield = True
          If ParamDB_Obj.State = BoState.Old Then
            ParamDB_Obj.job_code_id = Guid.Empty
            ParamFieldList.Add("job_code_id")

            ParamDB_Obj.clc_display_jobcodename = ""
            ParamFieldList.Add("clc_display_jobcodename")
          End If
        End If
        ' IsNumeric screens the text first; if Decimal.TryParse still rejects it, hours becomes 0.
        ' Missing or non-numeric hours are saved as 0 and mark the slip incomplete.
        If Not String.IsNullOrEmpty(txtHours.Text) AndAlso IsNumeric(txtHours.Text) Then
          Decimal.TryParse(txtHours.Text, ParamDB_Obj.hours)
          ParamFieldList.Add("hours")
        Else
          _missfield = True
          ParamDB_Obj.hours = 0
          ParamFieldList.Add("hours")
        End If

        ' Values come from fp_FillRateTypeDD (1 Employee, 2 Fixed Rate) and fp_FillChargeTypeDD (1
        ' Charge, 0 No Charge, -1 Hold), converted from the selected strings.
        ParamDB_Obj.rate_type_id = ddRateType.SelectedValue
        ParamFieldList.Add("rate_type_id")

        ParamDB_Obj.charge_status_id = ddChargeStatus.SelectedValue
        ParamFieldList.Add("charge_status_id")

        ParamDB_Obj.description = txtDescription.Text
        ParamFieldList.Add("description")

        ParamDB_Obj.notes = txtNotes.Text
        ParamFieldList.Add("notes")

        ' Tax rates apply only when a job code is set and its tax method is not no_tax in any
        ' letter case. The hidden rates lose any percent sign and fall back to 0 when not numeric,
        ' so "7.5 %" becomes 7.5.
        If ParamDB_Obj.job_code_id <> Guid.Empty Then
          If Not String.IsNullOrEmpty(hdntax_method.Value) AndAlso hdntax_method.Value.ToUpper <> "no_tax".ToUpper Then

            Try
              If Not String.IsNullOrEmpty(hdntax_rate1.Value) Then
                hdntax_rate1.Value = hdntax_rate1.Value.Replace("%", "").Trim()
              End If
              If Not String.IsNullOrEmpty(hdntax_rate2.Value) Then
                hdntax_rate2.Value = hdntax_rate2.Value.Replace("%", "").Trim()
              End If

              If Not IsNumeric(hdntax_rate1.Value) Then
                ' Assigning 0 stores the text "0", which divides to a zero rate further down.
                hdntax_rate1.Value = 0
              End If

              If Not IsNumeric(hdntax_rate2.Value) Then
                hdntax_rate2.Value = 0
              End If
              txtapplyPST.Text = hdntax_rate1.Value
              txtapplyGST.Text = hdntax_rate2.Value
              ParamDB_Obj.tax_method = hdntax_method.Value
            Catch ex As Exception
              txtapplyPST.Text = 0
              txtapplyGST.Text = 0
            End Try

          Else
            ' The no_tax case normalizes the method text and zeroes both rates.
            txtapplyPST.Text = 0
            txtapplyGST.Text = 0
            ParamDB_Obj.tax_method = "no_tax"
            hdntax_method.Value = "no_tax"
            txtapplyPST.Text = 0
            txtapplyGST.Text = 0
          End If
        Else
          ' Without a job code both rates are zero and the tax method is saved empty.
          txtapplyPST.Text = 0
          txtapplyGST.Text = 0
          hdntax_method.Value = ""
        End If

        ' The boxes hold percentages, so 5 in txtapplyPST gives tax1 = 0.05. Every branch above
        ' leaves a numeric string in both boxes.
        ParamDB_Obj.tax1 = txtapplyPST.Text / 100
        ParamFieldList.Add("tax1")

        ParamDB_Obj.tax2 = txtapplyGST.Text / 100
        ParamFieldList.Add("tax2")
        ' Each flag is 1 only when the hidden checkbox value reads CHECKED in any case.
        ParamDB_Obj.flag_tax1 = If(hdnchkPST.Value.ToUpper() <> "CHECKED", 0, 1)
        ParamFieldList.Add("flag_tax1")
        ParamDB_Obj.flag_tax2 = If(hdnchkGST.Value.ToUpper() <> "CHECKED", 0, 1)
        ParamFieldList.Add("flag_tax2")

        ' Reassigned from the hidden field, so whatever hdntax_method now holds replaces the value
        ' set in the tax branches.
        ParamDB_Obj.tax_method = hdntax_method.Value
        ParamFieldList.Add("tax_method")


        ' Start and end times are kept only for time slips outside the BASIC flavor. Each needs a
        ' hidden value that parses as a DateTime and non-empty visible text.
        If Bolistime AndAlso Not (TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC") Then

          If DateTime.TryParse(HiddenStartTime.Value, Nothing) AndAlso Not String.IsNullOrEmpty(txtStartTime.Text) Then
            ParamDB_Obj.start_time = HiddenStartTime.Value
            ParamFieldList.Add("start_time")
          Else
            If ParamDB_Obj.State = BoState.Old Then
              ParamDB_Obj.start_time = Nothing
              ParamFieldList.Add("start_time")
            End If

          End If

          If DateTime.TryParse(HiddenEndTime.Value, Nothing) AndAlso Not String.IsNullOrEmpty(txtEndTime.Text) Then
            ParamDB_Obj.end_time = HiddenEndTime.Value
            ParamFieldList.Add("end_time")
          Else
            If ParamDB_Obj.State = BoState.Old Then
              ParamDB_Obj.end_time = Nothing
              ParamFieldList.Add("end_time")
            End If

          End If

        End If


        If txtRate.Text <> "" Then
          ' The rate text is in the AO currency format and is converted to a plain decimal.
          ParamDB_Obj.bill_rate = gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtRate.Text)
          ParamFieldList.Add("bill_rate")
        Else
          _missfield = True
          ParamDB_Obj.bill_rate = 0
          ParamFieldList.Add("bill_rate")
        End If

        ' Rate type 2 (Fixed Rate) uses the rate itself as the total; otherwise the total is hours
        ' times rate. For example, 2.5 hours at 80 gives 200. With tax1 0.05 flagged and tax2 0.13
        ' unflagged, total_with_tax is 200 + 10 + 0 = 210.
        If ParamDB_Obj.rate_type_id = 2 Then
          ParamDB_Obj.total = ParamDB_Obj.bill_rate
          ParamFieldList.Add("total")
          ParamDB_Obj.total_with_tax = ParamDB_Obj.total _
                                            + If(ParamDB_Obj.flag_tax1 = 1, ParamDB_Obj.tax1 * ParamDB_Obj.total, 0) _
                                            + If(ParamDB_Obj.flag_tax2 = 1, ParamDB_Obj.tax2 * ParamDB_Obj.total, 0)
          ParamFieldList.Add("total_with_tax")
        Else
          ParamDB_Obj.total = ParamDB_Obj.hours * ParamDB_Obj.bill_rate
          ParamFieldList.Add("total")
          ParamDB_Obj.total_with_tax = ParamDB_Obj.total _
                                            + If(ParamDB_Obj.flag_tax1 = 1, ParamDB_Obj.tax1 * ParamDB_Obj.total, 0) _
                                            + If(ParamDB_Obj.flag_tax2 = 1, ParamDB_Obj.tax2 * ParamDB_Obj.total, 0)
          ParamFieldList.Add("total_with_tax")
        End If

        ' An expense slip needs an expense type or it is marked incomplete, while a time slip's
        ' role is optional. On update an empty choice clears the stored value.
        If Not Bolistime Then
          If ddExpenseType.SelectedValue = "" Then
            If _IsUpdate Then
              ParamDB_Obj.account_code_id = New Guid
              ParamFieldList.Add("account_code_id")
              ParamDB_Obj.clc_slip_code = Nothing
              ParamFieldList.Add("clc_slip_code")
            End If
            _missfield = True
          Else
            ParamDB_Obj.account_code_id = Guid.Parse(ddExpenseType.SelectedValue)
            ParamFieldList.Add("account_code_id")
            ParamDB_Obj.clc_slip_code = ddExpenseType.SelectedItem.Text
            ParamFieldList.Add("clc_slip_code")
          End If
        Else
          If ddRole.SelectedValue = "" Then
            If _IsUpdate Then
              ParamDB_Obj.employee_role = Nothing
              ParamFieldList.Add("employee_role")
              ParamDB_Obj.role_id = New Guid
              ParamFieldList.Add("role_id")
            End If

          Else
            ' If the role value does not parse, TryParse sets role_id to Guid.Empty.
            Guid.TryParse(ddRole.SelectedValue, ParamDB_Obj.role_id)
            ParamFieldList.Add("role_id")
            ParamDB_Obj.employee_role = ddRole.SelectedItem.Text
            ParamFieldList.Add("employee_role")
          End If

        End If

        If chkApplymarkup.Checked Then
          ParamDB_Obj.flag_markup = 1
          ParamFieldList.Add("flag_markup")
        Else
          ParamDB_Obj.flag_markup = 0
          ParamFieldList.Add("flag_markup")
        End If

        ' Client reimbursable is saved as 1 only for expense slips.
        If chkClientNR.Checked AndAlso optExpense.Checked Then
          ParamDB_Obj.flag_reimbursable = 1
          ParamFieldList.Add("flag_reimbursable")
        Else
          ParamDB_Obj.flag_reimbursable = 0
          ParamFieldList.Add("flag_reimbursable")
        End If

        If chkER.Checked Then
          ParamDB_Obj.flag_employee_reimbursable = 1
          ParamFieldList.Add("flag_employee_reimbursable")
        Else
          ParamDB_Obj.flag_employee_reimbursable = 0
          ParamFieldList.Add("flag_employee_reimbursable")
        End If

        If chkEPO.Checked Then
          ParamDB_Obj.flag_employee_paid_out = 1
          ParamFieldList.Add("flag_employee_paid_out")
        Else
          ParamDB_Obj.flag_employee_paid_out = 0
          ParamFieldList.Add("flag_employee_paid_out")
        End If

        ' The cost rate is chosen in this order. A rate the user changed on the form (hidden flag
        ' 1) wins. Otherwise an expense slip with an account code uses that code's cost rate,
        ' falling back to the bill rate when it is 0 or missing. Otherwise the employee's cost
        ' rate is read from User_Hr. For example, an account cost rate of 0 with a bill rate of 80
        ' gives a cost rate of 80.
        If Not String.IsNullOrEmpty(hiddeniscostratechanged.Value) AndAlso hiddeniscostratechanged.Value = 1 AndAlso
            Not String.IsNullOrEmpty(hiddeniscostrate.Value) Then
          ParamDB_Obj.cost_rate = Double.Parse(hiddeniscostrate.Value)
          ParamFieldList.Add("cost_rate")
        Else
          If Not Bolistime AndAlso ParamDB_Obj.account_code_id <> Guid.Empty Then
            Dim ex_cost_rate = gf_ExecuteQueryScalar("SELECT isnull(cost_rate,0) as cost_rate From account_code WHERE account_code_id = '" & ParamDB_Obj.account_code_id.ToString & "'", Session("cnGlobal"))
            If ex_cost_rate IsNot Nothing AndAlso ex_cost_rate.ToString <> "0" AndAlso IsNumeric(ex_cost_rate.ToString) Then
              Decimal.TryParse(ex_cost_rate.ToString, ParamDB_Obj.cost_rate)
            Else
              ParamDB_Obj.cost_rate = ParamDB_Obj.bill_rate
            End If
            ParamFieldList.Add("cost_rate")
          Else
            ParamDB_Obj.cost_rate = gf_ExecuteQueryScalar("SELECT isnull(Cost_rate,0) FROM User_Hr WHERE User_ID='" & HiddenEmpName.Value.Replace("'", "''") & "'", Session("cnGlobal"))
            ParamFieldList.Add("cost_rate")
          End If
        End If

        ' The clc totals copy the total into the time or the expense column according to slip
        ' type.
        ParamDB_Obj.clc_total = ParamDB_Obj.total
        ParamFieldList.Add("clc_total")

        If Bolistime Then
          ParamDB_Obj.clc_time_hours = ParamDB_Obj.hours
          ParamFieldList.Add("clc_time_hours")
          ParamDB_Obj.clc_time_total = ParamDB_Obj.total
          ParamFieldList.Add("clc_time_total")
        Else
          ParamDB_Obj.clc_exp_total = ParamDB_Obj.total
          ParamFieldList.Add("clc_exp_total")
        End If

        If Session("IMAGE_PATH") Is Nothing Then
          Session("IMAGE_PATH") = "../AO_Images/"
        End If

        ' A zero total, such as from zero hours or an empty rate, also marks the slip incomplete.
        If ParamDB_Obj.total = 0 Then _missfield = True


        ' A task is stored only when task use is on ("1") and both its id and name are present. A
        ' malformed id makes New Guid throw, and the outer Catch reports that as a failed save.
        If Hiddenusertaskfortask.Value.Trim = "1" AndAlso Not String.IsNullOrEmpty(Hiddentask.Value.Trim) AndAlso Not String.IsNullOrEmpty(txttask.Text) Then

          ParamDB_Obj.task_id = New System.Guid(Hiddentask.Value.Trim())
          ParamFieldList.Add("task_id")
          ParamDB_Obj.clc_display_taskname = txttask.Text
          ParamFieldList.Add("clc_display_taskname")

        ElseIf _IsUpdate Then

          ParamDB_Obj.task_id = New Guid
          ParamFieldList.Add("task_id")
          ParamDB_Obj.clc_display_taskname = Nothing
          ParamFieldList.Add("clc_display_taskname")

        End If


        txttask.Text = _timeexpenseObj.clc_display_taskname


        ' create_date is written only for inserts, while modify_date is written every time.
        If _IsUpdate Then
          ParamDB_Obj.modify_date = Date.Now
          ParamFieldList.Add("modify_date")
        Else
          ParamDB_Obj.create_date = Date.Now
          ParamFieldList.Add("create_date")
          ParamDB_Obj.modify_date = Date.Now
          ParamFieldList.Add("modify_date")
        End If

        '-------------project information update start --------------------

        If Not TimeAndExpense.gf_setProjectInfo(HiddenProjectName.Value, ParamDB_Obj, ParamFieldList) Then
          ' gf_setProjectInfo fills the project fields on the object and the list; a False return
          ' marks the slip incomplete.
          _missfield = True
        End If

        '------------------ End -----------------

        If _missfield Then
          ' Any missing value gives the incomplete image. Otherwise the image is complete,
          ' replaced by hold for charge status -1 or by no charge for 0. The same choice drives
          ' the saved image, the status image and the label.
          ParamDB_Obj.completion_image = "../AO_Images/slip_incomplete.png"
          ParamFieldList.Add("completion_image")
          imgSlipstatus.ImageUrl = "../AO_Images/slip_incomplete.png"
          lblTEStatus.Text = "Incomplete"
        Else
          ParamDB_Obj.completion_image = "../AO_Images/slip_complete.png"
          ParamFieldList.Add("completion_image")
          imgSlipstatus.ImageUrl = "../AO_Images/slip_complete.png"
          lblTEStatus.Text = "Complete"
          If ddChargeStatus.SelectedValue = -1 Then
            ParamDB_Obj.completion_image = "../AO_Images/slip_hold.png"
            ParamFieldList.Add("completion_image")
            imgSlipstatus.ImageUrl = "../AO_Images/slip_hold.png"
            lblTEStatus.Text = "Hold"
          ElseIf ddChargeStatus.SelectedValue = 0 Then
            ParamDB_Obj.completion_image = "../AO_Images/slip_nocharge.png"
            ParamFieldList.Add("completion_image")
            imgSlipstatus.ImageUrl = "../AO_Images/slip_nocharge.png"
            lblTEStatus.Text = "No Charge"
          End If
        End If

        ' Receipt errors are swallowed here, so the slip is still saved without the receipt
        ' change.
        Try
          ' A new upload is stored only for expense slips with an employee chosen, and
          ' gf_CreateRecipt adds the receipt fields itself.
          If Not bolistime AndAlso floadreceipt.HasFile AndAlso Not String.IsNullOrEmpty(HiddenEmpName.Value) Then
            gf_CreateRecipt(ParamDB_Obj, lnkrcpt, floadreceipt, filenamechanged, ParamFieldList, _IsUpdate)
          Else
            If _IsUpdate AndAlso Not bolistime Then
              ' When an updated expense slip has a receipt but the hidden name was cleared on the
              ' form, the file named in lnkrcpt is deleted and the flag and display name are
              ' cleared.
              If ParamDB_Obj.flag_receipt = 1 AndAlso String.IsNullOrEmpty(hdnreceiptName.Value) Then

                lf_DeleteRecipt(ParamDB_Obj.project_id.ToString, lnkrcpt.Text, _IsUpdate)
                ParamDB_Obj.flag_receipt = 0
                ParamFieldList.Add("flag_receipt")
                ParamDB_Obj.clc_display_receipt_attached = Nothing
                ParamFieldList.Add("clc_display_receipt_attached")
              End If
            Else
              ' IF THE USER HAS CHANGED A 'TIME' SLIP_TYPE TO 'EXPENSE', THEN THE FLAG_RECEIPT FIELD IS REMOVED FROM 'ParamFieldList' SO FLAG_RECIEPT IS NOT UPDATED IN THE DB
              ' BUT WE ALSO DOESN/T WANT TO DELETE THE RECEIPT FILE EVEN FOR A 'TIME' SLIP TYPE BECAUSE THEN IT WOULD BE TOO EASY TO DELETE FILES BY MISTAKE
              ' PLUS DELETING IT MIGHT COMPROMISE OTHER USERS
              If _IsUpdate Then
                If bolistime Then
                  ParamDB_Obj.flag_receipt = 0
                  ParamFieldList.Add("flag_receipt")
                  ParamDB_Obj.clc_display_receipt_attached = Nothing
                  ParamFieldList.Add("clc_display_receipt_attached")
                End If
              End If
            End If
          End If
        Catch ex As Exception

        End Try

        ' The list is attached before rounding, and rounding changes only the values. For example,
        ' a total of 200.12345 is saved as 200.123, and hours are rounded to two places.
        ParamDB_Obj.ParamList = ParamFieldList
        ParamDB_Obj.total = Math.Round(ParamDB_Obj.total, 3)
        ParamDB_Obj.total_with_tax = Math.Round(ParamDB_Obj.total_with_tax, 3)
        ParamDB_Obj.hours = Math.Round(ParamDB_Obj.hours, 2)
        ParamDB_Obj.bill_rate = Math.Round(ParamDB_Obj.bill_rate, 3)
        ParamDB_Obj.cost_rate = Math.Round(ParamDB_Obj.cost_rate, 3)
      End If

      ' Approval runs only when requested, with a complete or no-charge image and a charge status
      ' other than Hold. This test sits outside the permission block, so for a user who failed
      ' that check the image is the one already on the object.
      If ((setApproved AndAlso ParamDB_Obj.completion_image = "../AO_Images/slip_complete.png") Or (setApproved AndAlso ParamDB_Obj.completion_image = "../AO_Images/slip_nocharge.png")) AndAlso ddChargeStatus.SelectedValue <> "-1" Then
        ParamDB_Obj.charge_status_id = ddChargeStatus.SelectedValue
        If chkrequireApproval.Checked AndAlso ParamDB_Obj.charge_status_id <> "-1" Then
          ' flag_approved and the approved image also need the approval checkbox, but the approver
          ' and date below are set either way.
          ParamDB_Obj.flag_approved = 1
          ParamDB_Obj.completion_image = "../AO_Images/slip_approved.png"
          setapproveby()

        End If

        ParamDB_Obj.approved_by_id = New Guid(Session("gs_user_id").ToString)
        ParamDB_Obj.approved_date = Date.Now

        '' If the popup "Mark this Time Slip as Approved" by click  "yes" button 
        '' completion_image, time_expense_id, approved_by_id, approved_date, charge_status_id, flag_approved

        If Not ParamFieldList.Contains("completion_image") Then ParamFieldList.Add("completion_image")
        ' These fields are forced into the list so the approval is written even when the
        ' permission block added nothing.
        If Not ParamFieldList.Contains("time_expense_id") Then ParamFieldList.Add("time_expense_id")
        If Not ParamFieldList.Contains("approved_by_id") Then ParamFieldList.Add("approved_by_id")
        If Not ParamFieldList.Contains("approved_date") Then ParamFieldList.Add("approved_date")
        If Not ParamFieldList.Contains("charge_status_id") Then ParamFieldList.Add("charge_status_id")
        If Not ParamFieldList.Contains("flag_approved") Then ParamFieldList.Add("flag_approved")
        hdnBufferState.Value = "0"
      End If
      ' State is read before the save so the message reflects whether the slip was new when
      ' submitted.
      Dim _prestate = ParamDB_Obj.State
      ' A zero return from the save becomes an exception, so the failure message shows and the
      ' success steps below are skipped.
      If ParamDB_Obj.CreateUpdateTimeExpense(_IsUpdate, False) = 0 Then Throw New ApplicationException("The slip could not be saved.")
      ' An expense slip resets _istime, so Page_PreRender marks the entry as EXPENSE.
      If ParamDB_Obj.slip_type_id = 2 Then

        _istime = False
      End If

      ' This uses the same type and key as the failure message. ClientScriptManager keeps only the
      ' first block for a given type and key, so if a later step throws, the success message is
      ' the one shown.
      Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), _
                         "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & _
                         If((_prestate = BoState.New), " Time/Expense Saved Successfully.", " Time/Expense Updated Successfully.") & "','MID'); </script>")

      If IsApprovedTimeExpense AndAlso ParamDB_Obj.completion_image.Contains("slip_complete.png") AndAlso ParamDB_Obj.charge_status_id <> -1 Then
        pnlApprovedcontrols.Visible = True
        pnlApprovedcontrols.Enabled = True

      End If

      Hiddenstate.Value = "SAVED"
      datastate.Value = "NEW"
      Label1.Focus()

      ' Refreshes the day grid so the saved slip appears; fp_FillTEGrid does nothing outside
      ' ENTERPRISE.
      fp_FillTEGrid("ALL")

      ' The slip type just saved becomes the user's preferred type: 1 gives "Time" and anything
      ' else "EXPENSE".
      If Session("UserTEPref") IsNot Nothing Then
        Dim TEpref As TimeAndExpense.UserTESetting = Session("UserTEPref")
        Select Case True
          Case ParamDB_Obj.slip_type_id = 1
            TEpref.time_expense_slip_type = "Time"
          Case Else
            TEpref.time_expense_slip_type = "EXPENSE"
        End Select
        Session("UserTEPref") = TEpref
      End If

    Catch ex As Exception
      Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense could not be saved.','MID'); </script>")
    Finally

      ' Runs after success and failure alike, logging the view with the page's _timeexpenseObj id.
      gf_SaveUserPageView(Me, SecModules.TimeExpense, "TEDetail", _timeexpenseObj.time_expense_id.ToString)
    End Try
  End Sub


  ''' <summary>
  ''' Deletes one receipt file from the project's Expense_Receipts folder. Path.GetFileName drops
  ''' any directory part, so "a/b.pdf" removes only b.pdf from that folder. Empty, "." and ".."
  ''' names, or an empty project id, do nothing. The folder is created if missing, and all errors
  ''' are swallowed.
  ''' </summary>
  Public Shared Sub lf_DeleteRecipt(ByVal project_id As String, ByVal receiptName As String, ByVal _IsUpdate As Boolean)
    Try
      If (String.IsNullOrEmpty(receiptName)) Or (String.IsNullOrEmpty(project_id)) Then Exit Sub
      receiptName = Path.GetFileName(receiptName)
      If String.IsNullOrEmpty(receiptName) OrElse receiptName = "." OrElse receiptName = ".." Then Exit Sub

      Dim receiptpath As String = Document.gf_GetProjectDocPath(project_id)


      If (Not (Directory.Exists(receiptpath & "/Expense_Receipts"))) Then
        Directory.CreateDirectory(receiptpath & "/Expense_Receipts")
      End If

      If File.Exists(receiptpath & "/Expense_Receipts" & "/" & receiptName) Then
        System.IO.File.Delete(receiptpath & "/Expense_Receipts" & "/" & receiptName)
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Replaces the slip's receipt. It deletes the file named in lnkrcpt, makes sure the folder
  ''' exists, saves the upload under a free name and then lists flag_receipt and the display name.
  ''' The fields are added only after SaveAs, so a failed save leaves them out; errors are
  ''' swallowed.
  ''' </summary>
  Public Shared Sub gf_CreateRecipt(ByVal obj As Time_Expense, ByVal lnkrcpt As LinkButton, ByVal floadreceipt As FileUpload, ByRef filenamechanged As HiddenField, ByRef ParamFieldList As ArrayList, ByVal _IsUpdate As Boolean)
    Try
      '------------------ To delete old image if update receipt image

      ' Allow an update to Expense but without sending a considered ‘new’ Receipt.
      lf_DeleteRecipt(obj.project_id.ToString, lnkrcpt.Text, _IsUpdate)

      Dim receiptpath As String = Document.get_DocumentPath(obj.project_id.ToString(), DocumentType.Project)
      ' if  project does not contains "Expense_Receipts"  folder create new.

      If (Not (Directory.Exists(receiptpath & "/Expense_Receipts"))) Then
        Directory.CreateDirectory(receiptpath & "/Expense_Receipts")
      End If

      ' if  project contains "Expense_Receipts" Delete old receipt file and save a new 
      If Not String.IsNullOrEmpty(receiptpath) AndAlso floadreceipt.HasFile Then
        'change file name and copy a new file to projectid folder.
        'document file for project
        Dim filename = Path.GetFileName(floadreceipt.FileName)
        If String.IsNullOrEmpty(filename) OrElse filename = "." OrElse filename = ".." Then Exit Sub
        ' Takes the text after the last dot; a name with no dot keeps the whole name, since
        ' LastIndexOf returns -1.
        Dim extention = filename.Substring(filename.LastIndexOf(".") + 1)
        'do some file name checking
        receiptpath = receiptpath.Replace("/", "\")
        Dim n As Integer = 1
        ' Each pass drops the last five characters of the posted name and appends the counter and
        ' the extension. For example, "receipt.jpeg" gives "receipt1.jpeg", then "receipt2.jpeg",
        ' while "scan.pdf" gives "sca1.pdf". A posted name shorter than five characters makes Left
        ' throw, and no file is saved. filenamechanged ends up holding the last name tried.
        Do While File.Exists(receiptpath & "/Expense_Receipts" & "/" & filename)
          Dim postedName As String = Path.GetFileName(floadreceipt.PostedFile.FileName)
          filename = Left(postedName, postedName.Length - 5) & n.ToString & "." & extention
          filenamechanged.Value = "An Expense Receipt file with the same name already exists for this Project at:" & receiptpath & "\Expense_Receipts" & ".  The new Expense Receipt file  has been renamed to:[" & filename & "]"
          n += 1
        Loop

        ' Reached only once the loop has found a name not already on disk.
        floadreceipt.SaveAs(receiptpath & "/Expense_Receipts" & "/" & filename)

        obj.flag_receipt = 1
        ParamFieldList.Add("flag_receipt")
        obj.clc_display_receipt_attached = filename
        ParamFieldList.Add("clc_display_receipt_attached")


      End If


    Catch ex As Exception

    End Try
  End Sub


  ''' <summary>
  ''' Moves the grid's day forward one day, refills the grid and shows the date as short day name,
  ''' day, short month name and year. An open existing slip is reloaded through fp_InitilizeControl,
  ''' while a new unsaved one keeps what was typed. Errors are swallowed.
  ''' </summary>
  Private Sub cmdNextDayGrid_Click(sender As Object, e As ImageClickEventArgs) Handles cmdNextDayGrid.Click
    Try
      Session("gridDate") = DateAdd(DateInterval.Day, 1, Session("gridDate"))
      fp_FillTEGrid("ALL")
      txtGridDate.Text = CDate(Session("gridDate")).DayOfWeek.ToString.Substring(0, 3) & ", " & CDate(Session("gridDate")).Day & " " & CDate(Session("gridDate")).ToString("MMM") & ", " & CDate(Session("gridDate")).Year

      If Not (_timeexpenseObj Is Nothing) Then
        If Not (_timeexpenseObj.State = BoState.New) Then fp_InitilizeControl()
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Works like the next-day handler, but moves one day back.
  ''' </summary>
  Private Sub cmdPrevDayGrid_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrevDayGrid.Click
    Try
      Session("gridDate") = DateAdd(DateInterval.Day, -1, Session("gridDate"))
      fp_FillTEGrid("ALL")
      txtGridDate.Text = CDate(Session("gridDate")).DayOfWeek.ToString.Substring(0, 3) & ", " & CDate(Session("gridDate")).Day & " " & CDate(Session("gridDate")).ToString("MMM") & ", " & CDate(Session("gridDate")).Year
      If Not (_timeexpenseObj Is Nothing) Then
        If Not (_timeexpenseObj.State = BoState.New) Then fp_InitilizeControl()
      End If
    Catch ex As Exception

    End Try
  End Sub

End Class

' Saves the project billing options page back to storage. fp_SaveAll drives the save: unless the
' selected invoice method value is "mod/DPE" or "HourlyRate", it first walks the nested phase
' grids through fp_SaveGridDetails. It then fills one project_bill from the controls of the chosen
' invoice method and the shared invoice, terms and notes controls, writes invoice dates to
' settings, and updates the bill. It passes that same object to fp_SaveTaxDets, which adds tax
' rates, saves per-job-code tax rows through fp_SaveGridTax and updates the bill again. Every step
' reads the bill id from ViewState("pbID"), so that must be set before a save.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class ProjectOptions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Adds the tax fields to a bill object already filled by fp_SaveAll. The percent signs are
    ''' removed from the text boxes themselves, so the page shows the values without them
    ''' afterwards. lvTaxRate starts at 0, so a non-numeric entry stores a rate of 0. For example,
    ''' "13%" becomes "13" and then 0.13.
    ''' </summary>
    Private Sub fp_SaveTaxDets(ByVal obj As project_bill)
        Dim lvTaxRate As Double
        ' ViewState gives Nothing when the key is absent, and appending "" turns that into an
        ' empty string, which skips the update at the end.
        Dim lvProjBillID As String = ViewState("pbID") & ""
        txtapplyPST.Text = txtapplyPST.Text.Replace("%", "")
        txtapplyGST.Text = txtapplyGST.Text.Replace("%", "")
        ' The "no_tax" branch sets no rate fields; only tax_method is assigned further down.
        If ddlTaxType.SelectedValue = "flat_rate" Then
            If IsNumeric(txtapplyPST.Text.Trim()) = True Then
                lvTaxRate = CDbl(txtapplyPST.Text.Trim) / 100
            End If
            obj.tax_rate1 = lvTaxRate
        ElseIf ddlTaxType.SelectedValue = "no_tax" Then
        ElseIf ddlTaxType.SelectedValue = "two_rates" Then
            ' The per-job-code checkbox choices are saved to their own rows before the two header
            ' rates are read.
            fp_SaveGridTax("two_rates")
            If IsNumeric(txtapplyPST.Text.Trim()) = True Then
                lvTaxRate = CDbl(txtapplyPST.Text.Trim) / 100
            End If
            obj.tax_rate1 = lvTaxRate
            ' This reset lets a non-numeric second rate store 0 instead of reusing the first rate.
            lvTaxRate = 0
            If IsNumeric(txtapplyGST.Text.Trim()) = True Then
                lvTaxRate = CDbl(txtapplyGST.Text.Trim) / 100
            End If
            obj.tax_rate2 = lvTaxRate
        ElseIf ddlTaxType.SelectedValue = "slip_specific" Then
            txtTimeTxt.Text = txtTimeTxt.Text.Replace("%", "")
            txtExpTxt.Text = txtExpTxt.Text.Replace("%", "")
            fp_SaveGridTax("slip_specific")
            If IsNumeric(txtTimeTxt.Text.Trim()) = True Then
                lvTaxRate = CDbl(txtTimeTxt.Text.Trim)
            End If
            ' The division sits outside the If, so an empty or non-numeric box still gives 0 / 100
            ' = 0.
            lvTaxRate = lvTaxRate / 100
            obj.tax_rate_time = lvTaxRate
            lvTaxRate = 0
            If IsNumeric(txtExpTxt.Text.Trim()) = True Then
                lvTaxRate = CDbl(txtExpTxt.Text.Trim)
            End If
            lvTaxRate = lvTaxRate / 100
            obj.tax_rate_exp = lvTaxRate
        End If
        ' tax_method and the update are applied only when a bill id exists. fp_SaveAll calls this
        ' method only inside the same check.
        If lvProjBillID <> "" Then
            obj.tax_method = ddlTaxType.SelectedValue
            obj.Update_project_bill(Guid.Parse(lvProjBillID))
            fp_SetCtrlVals()

        End If
    End Sub


    ''' <summary>
    ''' Looks up to four grids on the page, named gridDetails, gridDetails2, gridDetails3 and
    ''' gridDetails4, as the counter runs from 1 to 4. Grids not on the page are skipped. Each row
    ''' builds a fresh project_job_code keyed by its jcid hidden field. Only the fields for the
    ''' given tax type are set, and then that job code is updated.
    ''' </summary>
    Private Sub fp_SaveGridTax(ByVal pTaxType As String)
        Dim lvGridName As String = "gridDetails"
        Dim lvGridView As GridView
        Dim lvGridRow As GridViewRow
        Dim lvProjJobID As String
        Dim lvTaxSlip As project_job_code
        Dim lvRate As Double
        Dim lvCounter As Integer = 1
        Dim lvTextValue As String
        Do While lvCounter < 5
            ' On the first pass the counter is 1, so the base name is used without a suffix.
            If lvCounter > 1 Then
                lvGridName = "gridDetails" & lvCounter
            End If
            If FindControl(lvGridName) IsNot Nothing Then
                lvGridView = DirectCast(FindControl(lvGridName), GridView)
                For Each lvGridRow In lvGridView.Rows
                    lvTaxSlip = New project_job_code
                    lvProjJobID = (DirectCast(lvGridRow.FindControl("jcid"), HiddenField)).Value
                    ' Slip-specific rates are stored as fractions, so "5%" becomes 0.05. A row
                    ' whose rate is not numeric is skipped entirely by Continue For, and its job
                    ' code is not updated.
                    If pTaxType = "slip_specific" Then
                        lvTextValue = DirectCast(lvGridRow.FindControl("txtRate"), TextBox).Text.Trim()
                        lvTextValue = lvTextValue.Replace("%", "")
                        If IsNumeric(lvTextValue) = True Then
                            lvRate = CDbl(lvTextValue)
                            lvRate = lvRate / 100
                            lvTaxSlip.tax_slipspecific_rate = lvRate
                        Else
                            Continue For
                        End If
                    Else
                        ' In VB, True converts to -1, so multiplying by -1 gives 1 for checked and
                        ' 0 for unchecked. The same flag pattern is used throughout this class.
                        lvTaxSlip.tax_tworates_userate1 = (CType(DirectCast(lvGridRow.FindControl("chkPST"), CheckBox).Checked, Integer)) * -1
                        lvTaxSlip.tax_tworates_userate2 = (CType(DirectCast(lvGridRow.FindControl("chkGST"), CheckBox).Checked, Integer)) * -1
                    End If
                    ' Guid.Parse throws if the jcid hidden field is empty or not a GUID.
                    lvTaxSlip.Update_project_job_code(Guid.Parse(lvProjJobID))
                Next
            End If
            lvCounter = lvCounter + 1
        Loop
    End Sub


    ''' <summary>
    ''' Saves each row of a phase grid and then recurses into its child grid. Each row builds a new
    ''' project_phase from hidden fields. Non-numeric values mostly become 0, but remaining fees,
    ''' invoice percent and the expanded flag are left unset. The child grid id is derived from
    ''' gv.ID: ProjectPhaseGrd becomes ProjectPhaseGrd1, and that becomes ProjectPhaseGrd2. The
    ''' method recurses only when that child grid exists in the row and has rows.
    ''' </summary>
    Private Sub fp_SaveGridDetails(ByVal gv As GridView)
        Dim lvGridRow As GridViewRow
        Dim lvProjPhaseID As String
        Dim lvProjPhase As project_phase
        ' This prefix is never assigned, so every control id below is used exactly as written.
        Dim lvRegCntrlID As String = ""
        Dim lvGVID As String
        Dim lvLastChar As String
        For Each lvGridRow In gv.Rows
            lvProjPhase = New project_phase
            lvProjPhaseID = (DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnphaseid"), HiddenField)).Value
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdncurramt"), HiddenField)).Value) Then
                lvProjPhase.invoice_bill_fees = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdncurramt" & lvRegCntrlID), HiddenField)).Value)
            Else
                lvProjPhase.invoice_bill_fees = 0
            End If
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnremamt"), HiddenField)).Value) Then
                lvProjPhase.clc_invoiced_fees_remaining = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnremamt"), HiddenField)).Value)
            End If
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdncurrinvpct"), HiddenField)).Value) Then
                lvProjPhase.invoice_bill_percent = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdncurrinvpct"), HiddenField)).Value)
            End If
            ' The checkbox uses the same -1 times True pattern, so checked is stored as 1 and
            ' unchecked as 0.
            lvProjPhase.flag_show_on_invoice = (CType(DirectCast(lvGridRow.FindControl(lvRegCntrlID & "showchkbox"), CheckBox).Checked, Integer)) * -1

            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnPastPercent"), HiddenField)).Value) Then
                lvProjPhase.clc_invoiced_percent = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnPastPercent"), HiddenField)).Value)
            Else
                lvProjPhase.clc_invoiced_percent = 0
            End If
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnlastinvoiced"), HiddenField)).Value) Then
                lvProjPhase.clc_invoiced_fees_fixed = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnlastinvoiced"), HiddenField)).Value)
            Else
                lvProjPhase.clc_invoiced_fees_fixed = 0
            End If
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnActPerc"), HiddenField)).Value) Then
                lvProjPhase.clc_actual_percent = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnActPerc"), HiddenField)).Value)
            Else
                lvProjPhase.clc_actual_percent = 0
            End If
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnActHrs"), HiddenField)).Value) Then
                lvProjPhase.clc_actual_fees_total = CDbl((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnActHrs"), HiddenField)).Value)
            Else
                lvProjPhase.clc_actual_fees_total = 0
            End If
            If IsNumeric((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnExpanded"), HiddenField)).Value) Then
                lvProjPhase.node_expanded_for_billing = CShort((DirectCast(lvGridRow.FindControl(lvRegCntrlID & "hdnExpanded"), HiddenField)).Value)
            End If
            ' The row is updated before its child grid is visited, so parent phases are written
            ' before their sub-phases.
            lvProjPhase.Update_project_phase(Guid.Parse(lvProjPhaseID), False)
            lvGVID = gv.ID
            ' A trailing digit marks a nested level; the base grid id has none.
            lvLastChar = lvGVID.Substring(lvGVID.Length - 1, 1)
            If IsNumeric(lvLastChar) Then
                lvLastChar = lvGVID.Substring(lvGVID.Length - 1, 1)
                ' The digit string plus 1 is converted back to text in the id. For example,
                ' "ProjectPhaseGrd1" becomes "ProjectPhaseGrd2".
                lvGVID = lvGVID.Replace(lvLastChar, CType(lvLastChar, Double) + 1)
            Else
                ' The top-level grid has no digit, so its children are looked up as "<id>1".
                lvGVID = lvGVID & "1"
            End If

            Dim subGridview As GridView = lvGridRow.FindControl(lvGVID)
            If subGridview IsNot Nothing Then
                If subGridview.Rows.Count > 0 Then
                    fp_SaveGridDetails(subGridview)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Main save routine. Phase grids are saved first, even when no bill id exists, because that
    ''' call sits outside the bill check. The bill fields for the selected invoice method come next,
    ''' then the adjustment check, the settings dates, the general invoice fields, the bill update
    ''' and finally the tax save. An early exit from the adjustment check leaves the phase grids and
    ''' any budget reset already saved.
    ''' </summary>
    Private Sub fp_SaveAll()
        Dim lvAdjValue As Decimal
        Dim lvProjBill As project_bill
        Dim lvAmount As String
        Dim lvDbValue As String
        Dim lvPOCPercent As String
        Dim lvProjBillID As String
        'Invoice Method Start
        If Not InvoiceMethodLst.SelectedValue = "mod/DPE" And Not InvoiceMethodLst.SelectedValue = "HourlyRate" Then
            fp_SaveGridDetails(ProjectPhaseGrd)
        End If

        lvProjBill = New project_bill
        lvProjBillID = ViewState("pbID") & ""
        If ViewState("pbID") & "" <> "" Then
            ' The Select Case matches the display text of the selected item, while the grid check
            ' above matches its value.
            lvProjBill.invoice_method = InvoiceMethodLst.SelectedItem.ToString
            Select Case lvProjBill.invoice_method
                Case "Hourly Rate"
                    lvProjBill.flag_cap = (CType(hourlyCapChk.Checked, Integer)) * -1
                    ' Currency-formatted text is converted to a plain decimal string before the
                    ' numeric test; anything non-numeric becomes 0.
                    lvAmount = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(hourlyAmountTxb.Text.Trim())
                    lvProjBill.hourly_cap_amount = CDbl(If(IsNumeric(lvAmount), Decimal.Parse(lvAmount), 0D))
                    ' CShort throws if the selected value is not a number that fits in a Short.
                    lvProjBill.adjustment_type = CShort(hourlySlpAdjLst.SelectedValue)
                    lvProjBill.adjustment_by = CShort(hourlyAdjbyLst.SelectedValue)
                    lvProjBill.adjustment_apply_to = CShort(hourlyApplytoLst.SelectedValue)
                    lvProjBill.adjustment_amount = If(IsNumeric(hourlyAdjTxb.Text.Trim), CDbl(hourlyAdjTxb.Text.Trim()), 0)
                    lvProjBill.adjustment_description = hourlyAdjDescTxb.Text
                Case "Stipulated Sum"
                    lvProjBill.adjustment_by = CShort(ssAdjbyLst.SelectedValue)
                    lvProjBill.adjustment_apply_to = CShort(ssApplytoLst.SelectedValue)
                    If IsNumeric(ssAdjTxb.Text.Trim()) Then
                        lvProjBill.adjustment_amount = If(IsNumeric(ssAdjTxb.Text.Trim), CDbl(ssAdjTxb.Text.Trim()), 0)
                    Else
                        lvProjBill.adjustment_amount = 0
                    End If
                    lvProjBill.adjustment_type = CShort(ssAdjLst.SelectedValue)
                    lvProjBill.adjustment_description = ssAdjDescTxb.Text
                Case "Multiple of DSE/DPE"
                    lvProjBill.adjustment_by = CShort(modAdjbyLst.SelectedValue)
                    lvProjBill.adjustment_type = CShort(modAdjLst.SelectedValue)
                    lvProjBill.adjustment_apply_to = CShort(modApplytoLst.SelectedValue)
                    ' The DSE/DPE cap amount is parsed directly with CDbl, without the currency
                    ' conversion used for the hourly cap.
                    lvProjBill.hourly_cap_amount = If(IsNumeric(modAmountTxb.Text.Trim), CDbl(modAmountTxb.Text.Trim()), 0)
                    lvProjBill.adjustment_description = modAdjDescTxb.Text
                    lvProjBill.flag_cap = (CType(modcapChk.Checked, Integer)) * -1
                    lvProjBill.dsedpe_type = modLst.SelectedValue
                    lvProjBill.dsedpe_rate = If(IsNumeric(modrateTxb.Text.Trim), CDbl(modrateTxb.Text.Trim), 0)
                    If IsNumeric(modAdjVal.Text.Trim()) Then
                        lvProjBill.adjustment_amount = CDbl(modAdjVal.Text.Trim())
                    Else
                        lvProjBill.adjustment_amount = 0
                    End If
                Case "Percent of Construction"
                    lvProjBill.adjustment_by = CShort(pocAdjbyLst.SelectedValue)
                    lvProjBill.adjustment_type = CShort(pocAdjLst.SelectedValue)
                    lvProjBill.adjustment_apply_to = CShort(pocApplyLst.SelectedValue)
                    lvProjBill.adjustment_amount = If(IsNumeric(pocAdjTxb.Text.Trim), CDbl(pocAdjTxb.Text.Trim()), 0)
                    lvProjBill.adjustment_description = pocDescTxb.Text
                    lvPOCPercent = pocPercentTxb.Text.Replace("%", "").Trim()
                    ' The construction percent is stored as a fraction and multiplied by the
                    ' construction value. For example, "8%" and 500000 give 0.08 × 500000 = 40000
                    ' in fees.
                    lvProjBill.poc_percent = If(IsNumeric(lvPOCPercent), CDbl(lvPOCPercent) / 100, 0)
                    lvPOCPercent = pocValueTxb.Text.Trim()
                    lvProjBill.poc_value = CDbl(If(IsNumeric(lvPOCPercent), Decimal.Parse(lvPOCPercent), 0D))
                    lvProjBill.poc_fees_clc = lvProjBill.poc_percent * lvProjBill.poc_value
                    ' The calculated fee is written back to the fee box so the page shows it.
                    pocfeeTxb.Text = lvProjBill.poc_fees_clc
                    If lvProjBill.poc_fees_clc IsNot Nothing Then
                        ' The budget reset receives the calculated fee with True, and this happens
                        ' before the bill itself is updated.
                        project_phase.gf_ResetBudget(lvProjBill.poc_fees_clc, True)
                    End If
                Case "Unit Cost"
                    lvProjBill.adjustment_by = CShort(unitcostAdjbyLst.SelectedValue)
                    lvProjBill.adjustment_type = CShort(ucAdjLst.SelectedValue)
                    lvProjBill.adjustment_apply_to = CShort(unitcostApplyLst.SelectedValue)
                    lvProjBill.adjustment_amount = If(IsNumeric(unitcostAdjTxt.Text.Trim), CDbl(unitcostAdjTxt.Text.Trim()), 0)
                    lvProjBill.adjustment_description = unitcostDescTxt.Text
                    lvProjBill.unit_cost_units = unitcostsizeLst.SelectedItem.ToString
                    lvProjBill.unit_cost_rate = If(IsNumeric(unitcostrateTxb.Text.Trim), CDbl(unitcostrateTxb.Text.Trim()), 0)
                    lvProjBill.unit_cost_size = If(IsNumeric(unitcostsizeTxb.Text.Trim), CDbl(unitcostsizeTxb.Text.Trim()), 0)
                    ' lvAdjValue stays 0 when the hidden unit cost amount is not numeric.
                    If IsNumeric(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(hdnUCAmt.Value)) Then
                        lvAdjValue = AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(hdnUCAmt.Value)
                    End If
                    ' Reads the bill's stored poc_value, with single quotes in the id doubled. The
                    ' budget is reset only when the hidden amount differs from the stored value.
                    ' For example, a stored 0 and a new 1200 trigger a reset with 1200 and False.
                    ' A non-numeric stored value counts as 0.
                    lvDbValue = "SELECT poc_value FROM project_bill WHERE project_bill_id = '" & lvProjBillID.Replace("'", "''") & "'"
                    lvDbValue = mdlData.gf_ExecuteQueryScalar(lvDbValue, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If Not IsNumeric(lvDbValue) Then lvDbValue = 0
                    If CDbl(lvDbValue) <> lvAdjValue Then
                        project_phase.gf_ResetBudget(CDbl(lvAdjValue), False)
                    End If
            End Select
            'Invoice Method end
            'Adjustment amt control
            If lvProjBill.adjustment_type Then
                ' A non-zero adjustment type is treated as True. Paired with a zero amount, it
                ' registers a client alert and exits before the dates, the bill update and the tax
                ' save.
                If lvProjBill.adjustment_amount = 0 Then
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert Message", "<script language=Javascript> ShowMessage('Adjustment of 0 cannot be applied.') </script>")
                    Exit Sub
                End If
            End If
            'Adjustment amt control end
            'invoice details writing in settings
            gf_WriteSettings("", "INVOICEDATE", AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value))
            ' The invoice date and cutoff end date are converted to system format. The start date
            ' is converted only when present; otherwise an empty value is written, which clears
            ' the setting.
            gf_WriteSettings("", "CUTOFENDDATE", AOCulture.gf_ConvertToSystemDate(hdncutofenddate.Value))
            If hdncutofstartdate.Value <> "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", AOCulture.gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If
            'invoice deatils writing in project_bill table
            With lvProjBill
                ' Inside this With block, both .member and lvProjBill.member refer to the same
                ' object.
                .invoice_message = invoicemessageTxt.Text
                .invoice_title = invoicetitleTxt.Text
                .invoice_summarize_by = CShort(invoicesummarizebyLst.SelectedValue)
                .flag_invoice_time = (CType(invoicetimeslipChk.Checked, Integer)) * -1
                .invoice_time_method = CShort(invoicetimeslipLst.SelectedValue)
                ' The hidden field is kept in step with the list selection being saved.
                hdnInvTimeLst.Value = invoicetimeslipLst.SelectedValue
                .flag_invoice_time_showhrs = (CType(showhoursChk.Checked, Integer)) * -1
                .flag_invoice_time_showrate = (CType(showrateChk.Checked, Integer)) * -1
                .flag_invoice_exp = (CType(invoiceexpenceChk.Checked, Integer)) * -1
                .invoice_exp_method = CShort(invoiceexpenceLst.SelectedValue)
                hdnInvExpLst.Value = invoiceexpenceLst.SelectedValue
                .flag_invoice_exp_qtyrate = (CType(showquntyrateChk.Checked, Integer)) * -1
                .flag_invoice_msg_top = (CType(displayattopChk.Checked, Integer)) * -1
                ' Output format codes are 0 for the PDF radio, 1 for the RTF radio and 2 for
                ' anything else.
                If PdfRdo.Checked Then
                    .invoice_output = 0
                ElseIf rtfRdo.Checked Then
                    .invoice_output = 1
                Else
                    .invoice_output = 2
                End If
                .flag_include_statement = (CType(includeStatementChk.Checked, Integer)) * -1
                .flag_show_retainer = (CType(showretainerChk.Checked, Integer)) * -1
                .flag_show_fee_calc = (CType(showfeeCalculationChk.Checked, Integer)) * -1
                .expense_markup_by = CShort(pmarkupLst.SelectedValue)
                If IsNumeric(expmarkupTxb.Text) Then
                    ' A markup type value of 0 stores the entry as a fraction, so "15" becomes
                    ' 0.15. Any other type stores the number exactly as entered.
                    If CDbl(pmarkupLst.SelectedValue) = 0 Then
                        .expense_markup_amount = CDbl(CDbl(expmarkupTxb.Text) / 100)
                    Else
                        .expense_markup_amount = CDbl(CDbl(expmarkupTxb.Text))
                    End If
                Else
                    .expense_markup_amount = 0
                End If
                .flag_include_statement = (CType(includeStatementChk.Checked, Integer)) * -1
                .flag_show_retainer = (CType(showretainerChk.Checked, Integer)) * -1
                .flag_show_fee_calc = (CType(showfeeCalculationChk.Checked, Integer)) * -1
                .invoice_balance_due = (CType(showinvoicetotalRdo.Checked, Integer)) * -1
                ' Guid.Parse throws if the selected template value is not a GUID.
                .invoice_report = Guid.Parse(invoicetemplateLst.SelectedValue)
                ' Payment Terms
                If ddlpaymentterm.Text <> "" Then
                    ' When the list text is empty, the terms are set to Nothing instead of being
                    ' parsed.
                    .payment_terms = Guid.Parse(ddlpaymentterm.SelectedValue)
                Else
                    .payment_terms = Nothing
                End If

                If ddlInterestTerm.Text <> "" Then
                    .interest_terms = Guid.Parse(ddlInterestTerm.SelectedValue)
                Else
                    .interest_terms = Nothing
                End If

                If IsNumeric(txtannualrate.Text.Trim.Replace("%", "")) Then
                    ' After stripping "%", the annual interest rate is stored as entered, so "12%"
                    ' becomes 12. It is not divided by 100 like the tax and construction
                    ' percentages.
                    lvProjBill.interest_rate = CDbl(txtannualrate.Text.Trim.Replace("%", ""))
                Else
                    lvProjBill.interest_rate = 0
                End If
                lvProjBill.flag_compound_interest = (CType(chkompoundintrest.Checked, Integer)) * -1

                'Task and Detail Draft
                lvProjBill.Flag_Show_Task = (CType(showTaskForTime.Checked, Integer)) * -1
                lvProjBill.Flag_Show_Detailed_Draft = (CType(showDetailedDraftChk.Checked, Integer)) * -1
                'Task and Detail Draft end

                'Project Specific Invoice Number
                lvProjBill.flag_use_project_specific_inv_num = (CType(chkUseProjSpcInvNo.Checked, Integer)) * -1
                lvProjBill.invoice_number = txtPSInvoiceNum.Text

                'Billing Notes
                lvProjBill.billing_note = txtBillingNotes.Text
                lvProjBill.flag_show_basic = (CType(chkShowBasic.Checked, Integer)) * -1
                lvProjBill.flag_show_additional = (CType(chkShowAdditional.Checked, Integer)) * -1

                ' This first update writes the general fields. fp_SaveTaxDets then sets the rate
                ' fields and tax_method on the same object and updates it again, so the tax values
                ' are saved only by that second call. The phase list is refilled after both
                ' updates.
                .Update_project_bill(Guid.Parse(ViewState("pbID").ToString))
                fp_SaveTaxDets(lvProjBill)
                lf_fillprojectPhase()
            End With

        End If
    End Sub

End Class

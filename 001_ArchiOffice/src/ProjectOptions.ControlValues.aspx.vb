' Loads the billing options of the project whose id is in Session("pid") and copies them into the
' page's controls, then fills the retainer controls, the pending draft invoice number and the
' dates. A single project_bill row supplies every invoice-method panel: hourly, stipulated sum,
' DSE/DPE multiple, percent of construction and unit cost. Each panel is filled from the same
' adjustment columns, so they all show the same adjustment. Hidden fields keep raw, unformatted
' values next to the formatted text boxes. The Save link hands all saving to fp_SaveAll.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Class ProjectOptions
	Inherits System.Web.UI.Page

#Region "Setting controls values"

	''' <summary>
	''' Fills the controls from the first project_bill row of the session project, joined to project
	''' for its type label. If there is no row the controls keep their current values, but the
	''' retainer controls, draft invoice lookup and date filling still run afterwards.
	''' </summary>
	Private Sub fp_SetCtrlVals()
		Dim cmdTmp As New SQLNative
		Dim rdoTmp As SqlDataReader
		Dim strSQL As String
		Dim tblProjBud As New DataTable

		' Appending "" turns a missing session value into an empty string, and single quotes are
		' doubled before the id is placed inside the quoted literal.
		strSQL = "SELECT pb.*, project_type_display FROM project_bill pb INNER JOIN project p ON pb.project_id=p.project_id WHERE pb.project_id = " & "'" & Replace(Session("pid") & "", "'", "''") & "'"
		rdoTmp = cmdTmp.ExecuteSqlReader(strSQL)
		If rdoTmp.HasRows = True Then
			rdoTmp.Read()

			' ViewState keeps the bill row id across postbacks for this page.
			ViewState.Add("projBillId", rdoTmp("project_bill_id"))
			If IsNumeric(rdoTmp("invoice_summarize_by").ToString) Then
				Me.invoicesummarizebyLst.SelectedValue = rdoTmp("invoice_summarize_by")
			End If

			' Maps the stored method label to a list value. Any other text, including an empty or
			' null column, selects HourlyRate.
			Select Case (rdoTmp("invoice_method") & "")
				Case "Stipulated Sum"
					Me.InvoiceMethodLst.SelectedValue = "ss"
				Case "Multiple of DSE/DPE"
					Me.InvoiceMethodLst.SelectedValue = "mod/DPE"
				Case "Percent of Construction"
					Me.InvoiceMethodLst.SelectedValue = "poc"
				Case "Unit Cost"
					Me.InvoiceMethodLst.SelectedValue = "UnitCost"
				Case Else
					Me.InvoiceMethodLst.SelectedValue = "HourlyRate"
			End Select
			hdnInvMethod.Value = Me.InvoiceMethodLst.SelectedValue
			' Flag columns are compared as text against "1". A null becomes "" and so leaves the
			' box unchecked.
			If (rdoTmp("flag_cap") & "") = "1" Then
				Me.hourlyCapChk.Checked = True
			Else
				Me.hourlyCapChk.Checked = False
			End If
			Me.hourlyAmountTxb.Text = rdoTmp("hourly_cap_amount") & ""
			Me.hourlySlpAdjLst.SelectedValue = (rdoTmp("adjustment_type") & "")
			Me.hourlyAdjbyLst.SelectedValue = (rdoTmp("adjustment_by") & "")
			Me.hourlyApplytoLst.SelectedValue = (rdoTmp("adjustment_apply_to") & "")
			Me.hourlyAdjTxb.Text = rdoTmp("adjustment_amount") & ""
			Me.hourlyAdjDescTxb.Text = rdoTmp("adjustment_description") & ""

			tblProjBud = New DataTable
			' The budget totals come from a separate call. The stipulated sum amount shows
			' ssTotalBudFee with two decimals when at least one budget row exists.
			tblProjBud = Invoice.gf_GetProjBudDetails()
			If tblProjBud IsNot Nothing Then
				If tblProjBud.Rows.Count > 0 Then
					ssamountTxb.Text = AOCulture.gf_ApplyCurrencyFormat(tblProjBud.Rows(0).Item("ssTotalBudFee").ToString, 2)
				End If
			End If

			' The stipulated sum, percent-of-construction and unit-cost adjustment lists are set
			' only when adjustment_type is numeric. Otherwise they keep their current selection.
			If IsNumeric(rdoTmp("adjustment_type").ToString) Then
				Me.ssAdjLst.SelectedValue = rdoTmp("adjustment_type").ToString
			End If
			Me.ssAdjbyLst.SelectedValue = (rdoTmp("adjustment_by") & "")
			Me.ssApplytoLst.SelectedValue = (rdoTmp("adjustment_apply_to") & "")
			Me.ssAdjTxb.Text = rdoTmp("adjustment_amount") & ""
			Me.ssAdjDescTxb.Text = (rdoTmp("adjustment_description") & "")

			Me.modAdjLst.SelectedValue = (rdoTmp("adjustment_type") & "")
			Me.modAdjbyLst.SelectedValue = (rdoTmp("adjustment_by") & "")
			Me.modApplytoLst.SelectedValue = (rdoTmp("adjustment_apply_to") & "")
			Me.modAdjVal.Text = (rdoTmp("adjustment_amount") & "")
			' The DSE/DPE panel reuses hourly_cap_amount and flag_cap, so it shows the same cap as
			' the hourly panel.
			Me.modAmountTxb.Text = (rdoTmp("hourly_cap_amount") & "")
			Me.modAdjDescTxb.Text = (rdoTmp("adjustment_description") & "")

			If (rdoTmp("flag_cap") & "") = "1" Then
				Me.modcapChk.Checked = True
			Else
				Me.modcapChk.Checked = False
			End If
			Me.modLst.SelectedValue = (rdoTmp("dsedpe_type") & "")
			Me.modrateTxb.Text = (rdoTmp("dsedpe_rate") & "")

			If IsNumeric(rdoTmp("adjustment_type").ToString) Then
				Me.pocAdjLst.SelectedValue = rdoTmp("adjustment_type").ToString
			End If
			Me.pocAdjbyLst.SelectedValue = (rdoTmp("adjustment_by") & "")
			Me.pocApplyLst.SelectedValue = (rdoTmp("adjustment_apply_to") & "")
			Me.pocAdjTxb.Text = (rdoTmp("adjustment_amount") & "")
			Me.pocDescTxb.Text = (rdoTmp("adjustment_description") & "")
			Me.pocfeeTxb.Text = (rdoTmp("poc_fees_clc") & "")

			If IsNumeric(rdoTmp("poc_percent") & "") Then
				' poc_percent is held as a fraction and shown as a percent number, for example
				' 0.05 shows as 5.
				Me.pocPercentTxb.Text = (rdoTmp("poc_percent") * 100)
			End If
			Me.pocValueTxb.Text = (rdoTmp("poc_value") & "")

			If IsNumeric(rdoTmp("adjustment_type").ToString) Then
				Me.ucAdjLst.SelectedValue = rdoTmp("adjustment_type").ToString
			End If
			Me.unitcostAdjbyLst.SelectedValue = (rdoTmp("adjustment_by") & "")
			Me.unitcostApplyLst.SelectedValue = (rdoTmp("adjustment_apply_to") & "")
			Me.unitcostAdjTxt.Text = (rdoTmp("adjustment_amount") & "")
			Me.unitcostDescTxt.Text = (rdoTmp("adjustment_description") & "")
			' Both the rate-unit and size-unit lists take the same unit_cost_units value.
			Me.unitcostRateLst.SelectedValue = (rdoTmp("unit_cost_units") & "")
			Me.unitcostsizeLst.SelectedValue = (rdoTmp("unit_cost_units") & "")
			Me.unitcostrateTxb.Text = (rdoTmp("unit_cost_rate") & "")
			Me.unitcostsizeTxb.Text = (rdoTmp("unit_cost_size") & "")

			' The unit cost amount is rate times size, for example 120 * 2500 = 300000. It is
			' computed only when both boxes hold numbers.
			If IsNumeric(Me.unitcostrateTxb.Text.Trim()) = True AndAlso IsNumeric(Me.unitcostsizeTxb.Text.Trim()) = True Then
				Me.unitcostamountTxb.Text = CDbl(Me.unitcostrateTxb.Text.Trim()) * CDbl(Me.unitcostsizeTxb.Text.Trim())
			End If
			' A blank amount, or "0" when poc_value is numeric, falls back to the
			' percent-of-construction value. A blank amount with a blank poc_value stays blank.
			If Me.unitcostamountTxb.Text.Trim() = "" Or (Me.unitcostamountTxb.Text = "0" AndAlso IsNumeric(Me.pocValueTxb.Text.Trim()) = True) Then
				Me.unitcostamountTxb.Text = Me.pocValueTxb.Text
			End If
			If IsNumeric(Me.unitcostamountTxb.Text) Then
				' The hidden field keeps the plain number before the text box is reformatted as
				' currency.
				hdnUCAmt.Value = Me.unitcostamountTxb.Text
				Me.unitcostamountTxb.Text = AOCulture.gf_ApplyCurrencyFormat(Me.unitcostamountTxb.Text, 2)
			End If

			' An empty markup type defaults to 1.
			Me.pmarkupLst.SelectedValue = If((rdoTmp("expense_markup_by") & "") <> "", (rdoTmp("expense_markup_by") & ""), 1)
			' With markup type "0" the amount is stored as a fraction and shown times 100, so 0.15
			' shows as 15. Any other type shows the stored value as is.
			If Me.pmarkupLst.SelectedValue = "0" And IsNumeric(rdoTmp("expense_markup_amount") & "") Then
				Me.expmarkupTxb.Text = rdoTmp("expense_markup_amount") * 100
			Else
				Me.expmarkupTxb.Text = rdoTmp("expense_markup_amount") & ""
			End If

			If (rdoTmp("flag_include_statement") & "") = "1" Then
				Me.includeStatementChk.Checked = True
			Else
				Me.includeStatementChk.Checked = False
			End If
			If (rdoTmp("flag_show_retainer") & "") = "1" Then
				Me.showretainerChk.Checked = True
			Else
				Me.showretainerChk.Checked = False
			End If
			If (rdoTmp("flag_show_fee_calc") & "") = "1" Then
				Me.showfeeCalculationChk.Checked = True
			Else
				Me.showfeeCalculationChk.Checked = False
			End If
			' "1" selects the invoice-total option. Any other value, including null, selects
			' project balance.
			If (rdoTmp("invoice_balance_due") & "") = "1" Then
				Me.showinvoicetotalRdo.Checked = True
			Else
				Me.showprojectbalanceRdo.Checked = True
			End If
			If rdoTmp("invoice_report").ToString <> "" Then
				Me.invoicetemplateLst.SelectedValue = rdoTmp("invoice_report").ToString
			End If
			Me.invoicemessageTxt.Text = rdoTmp("invoice_message") & ""
			If (rdoTmp("flag_invoice_msg_top") & "") = "1" Then
				Me.displayattopChk.Checked = True
			Else
				Me.displayattopChk.Checked = False
			End If
			Me.invoicetitleTxt.Text = rdoTmp("invoice_title") & ""
			' Only "1" selects RTF output. "0", empty and every other value select PDF.
			If (rdoTmp("invoice_output") & "") = "0" Then
				Me.PdfRdo.Checked = True
			ElseIf (rdoTmp("invoice_output") & "") = "" Then
				Me.PdfRdo.Checked = True
			ElseIf (rdoTmp("invoice_output") & "") = "1" Then
				Me.rtfRdo.Checked = True
			Else
				Me.PdfRdo.Checked = True
			End If

			If (rdoTmp("flag_invoice_time") & "") = "1" Then
				Me.invoicetimeslipChk.Checked = True
			Else
				Me.invoicetimeslipChk.Checked = False
			End If
			If (rdoTmp("flag_invoice_exp") & "") = "1" Then
				Me.invoiceexpenceChk.Checked = True
			Else
				Me.invoiceexpenceChk.Checked = False
			End If
			hdnInvTimeLst.Value = (rdoTmp("invoice_time_method") & "")
			hdnInvExpLst.Value = (rdoTmp("invoice_exp_method") & "")
			' BudByPerc is read from the first row of the budget table loaded above.
			hdnBudFeeType.Value = (tblProjBud.Rows(0).Item("BudByPerc") & "")
			If (rdoTmp("flag_invoice_time_showhrs") & "") = "1" Then
				Me.showhoursChk.Checked = True
			Else
				Me.showhoursChk.Checked = False
			End If
			If (rdoTmp("flag_invoice_time_showrate") & "") = "1" Then
				Me.showrateChk.Checked = True
			Else
				Me.showrateChk.Checked = False
			End If
			If (rdoTmp("flag_invoice_exp_qtyrate") & "") = "1" Then
				Me.showquntyrateChk.Checked = True
			Else
				Me.showquntyrateChk.Checked = False
			End If

			Dim tblTax As DataTable 'This tax table gets the label from the tax table instead of project bills
			tblTax = tax.Get_Tax(tax.TaxFrom.TaxTable, "") 'Blank taxid because fresh selection each time
			' Without a tax table row, fixed PST/GST and Time/Expense labels are used.
			If tblTax IsNot Nothing AndAlso tblTax.Rows.Count > 0 Then
				lblCstmTaxPST.Text = tblTax.Rows(0).Item("tax_label1").ToString()
				lblCstmTaxGST.Text = tblTax.Rows(0).Item("tax_label2").ToString()
				lblTimeTax.Text = tblTax.Rows(0).Item("tax_label1").ToString() & "(%) :"
				lblExpTax.Text = tblTax.Rows(0).Item("tax_label2").ToString() & "(%) :"
			Else
				lblCstmTaxPST.Text = "PST"
				lblCstmTaxGST.Text = "GST"
				lblTimeTax.Text = "Time (%) :"
				lblExpTax.Text = "Expense (%) :"
			End If

			txtapplyPST.Text = (rdoTmp("tax_rate1") & "")
			txtapplyGST.Text = (rdoTmp("tax_rate2") & "")
			txtTimeTxt.Text = (rdoTmp("tax_rate_time") & "")
			txtExpTxt.Text = (rdoTmp("tax_rate_exp") & "")

			' "P6" multiplies by 100 and adds a percent sign under the current culture, so 0.05
			' becomes 5.000000 with a percent sign. Non-numeric text is left as loaded.
			If IsNumeric(txtapplyPST.Text) Then txtapplyPST.Text = Decimal.Parse(txtapplyPST.Text).ToString("P6")
			If IsNumeric(txtapplyGST.Text) Then txtapplyGST.Text = Decimal.Parse(txtapplyGST.Text).ToString("P6")
			If IsNumeric(txtTimeTxt.Text) Then txtTimeTxt.Text = Decimal.Parse(txtTimeTxt.Text).ToString("P6")
			If IsNumeric(txtExpTxt.Text) Then txtExpTxt.Text = Decimal.Parse(txtExpTxt.Text).ToString("P6")


			ddlTaxType.SelectedValue = (rdoTmp("tax_method") & "")
			' Builds six values, each followed by Chr(254): the two tax labels, then the four raw
			' rate columns. The rates are unformatted, unlike the text boxes.
			hdnTaxArr.Value = lblCstmTaxPST.Text & Chr(254)
			hdnTaxArr.Value += lblCstmTaxGST.Text & Chr(254)
			hdnTaxArr.Value += rdoTmp("tax_rate1").ToString() & Chr(254)
			hdnTaxArr.Value += rdoTmp("tax_rate2").ToString() & Chr(254)
			hdnTaxArr.Value += rdoTmp("tax_rate_time").ToString() & Chr(254)
			hdnTaxArr.Value += rdoTmp("tax_rate_exp").ToString() & Chr(254)
			hdnProjType.Value = rdoTmp("project_type_display").ToString()
			' A null or empty Guid leaves the payment term list unchanged. The interest term below
			' follows the same rule.
			If Not IsDBNull(rdoTmp("payment_terms")) Then
				If rdoTmp("payment_terms") <> System.Guid.Empty Then ddlpaymentterm.SelectedValue = rdoTmp("payment_terms").ToString()
			End If
			If Not IsDBNull(rdoTmp("interest_terms")) Then
				If rdoTmp("interest_terms") <> System.Guid.Empty Then
					ddlInterestTerm.SelectedValue = rdoTmp("interest_terms").ToString()
				End If
			End If
			' The annual rate is filled only when the stored value is numeric.
			If IsNumeric(rdoTmp("interest_rate").ToString) Then
				txtannualrate.Text = rdoTmp("interest_rate")
			End If
			If (rdoTmp("flag_compound_interest") & "") = "1" Then
				Me.chkompoundintrest.Checked = True
			Else
				Me.chkompoundintrest.Checked = False
			End If
			' The null check comes first, so a null flag leaves the box unchecked.
			If IsDBNull(rdoTmp("Flag_Show_Task")) = False AndAlso (rdoTmp("Flag_Show_Task") & "") = "1" Then
				Me.showTaskForTime.Checked = True
			Else
				Me.showTaskForTime.Checked = False
			End If

			If IsDBNull(rdoTmp("Flag_Show_Detailed_Draft")) = False AndAlso (rdoTmp("Flag_Show_Detailed_Draft") & "") = "1" Then
				Me.showDetailedDraftChk.Checked = True
			Else
				Me.showDetailedDraftChk.Checked = False
			End If
			If IsDBNull(rdoTmp("flag_use_project_specific_inv_num")) = False AndAlso (rdoTmp("flag_use_project_specific_inv_num") & "") = "1" Then
				Me.chkUseProjSpcInvNo.Checked = True
			Else
				Me.chkUseProjSpcInvNo.Checked = False
			End If

			' ToString gives an empty box when the invoice number or note is null.
			Me.txtPSInvoiceNum.Text = rdoTmp("invoice_number").ToString()
			Me.txtBillingNotes.Text = rdoTmp("billing_note").ToString()

			If IsDBNull(rdoTmp("flag_show_basic")) = False AndAlso (rdoTmp("flag_show_basic") & "") = "1" Then
				Me.chkShowBasic.Checked = True
			Else
				Me.chkShowBasic.Checked = False
			End If
			If IsDBNull(rdoTmp("flag_show_additional")) = False AndAlso (rdoTmp("flag_show_additional") & "") = "1" Then
				Me.chkShowAdditional.Checked = True
			Else
				Me.chkShowAdditional.Checked = False
			End If
		End If

		' Runs whether or not a bill row was found.
		Call fp_setRetainerCtrls()

		' Looks up draft invoices of the same project with ol_client_id = 1. It uses the
		' connection kept in Session("cnGlobal").
		strSQL = "SELECT invoice_number, ISNULL(flag_detaileddraft,0) AS flag_detaileddraft " _
				 & " FROM invoice " _
				 & "WHERE project_id = '" & Replace(Session("pid") & "", "'", "''") & "'"
		strSQL = strSQL + " AND ol_client_id=1 AND flag_draft=1"
		Dim dt As DataTable
		dt = mdlData.gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlConnection), strSQL)
		If dt IsNot Nothing Then
			If dt.Rows.Count > 0 Then
				' The first draft's number is stored. With no draft the hidden field is left
				' unchanged.
				hdnDraftInvNo.Value = dt.Rows(0).Item("invoice_number")
			End If
		End If

		Call fp_fillDates()

	End Sub
#End Region

	''' <summary>
	''' Saving is done entirely by fp_SaveAll.
	''' </summary>
	Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click


		fp_SaveAll()  '*** Save All
	End Sub
End Class

Imports System.Data.SqlClient
Imports System.Data
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TEFilter
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs when the multi-update link is clicked. Each ticked grid row that is a draft slip, is
    ''' not reimbursable, is not skipped by the method and flag checks, and has non-zero hours goes
    ''' through the same sequence. Its edits are written to time_expense. Its total, tax total,
    ''' invoiced amount, markup and adjustment are then recomputed. Finally the invoice amounts, tax
    ''' amounts, cap amounts, line items, remaining and balance are brought in line. A second pass
    ''' over every grid row then rebuilds each draft invoice's total adjustment. The grid is
    ''' refilled at the end.
    ''' </summary>
    Private Sub lnkMultiUpdate_Click(sender As Object, e As EventArgs) Handles lnkMultiUpdate.Click
        Dim strSQLString As String
        Dim strSlipID As String
        Dim strDesc As String
        Dim strTimeHours As String
        Dim decHours As Decimal
        Dim dbInvoiceAmount, dbOldInvoiceAmount As Double
        Dim iSlipTypeID As Integer
        Dim strJobCodeID As String
        Dim strPhaseID As String
        Dim strInvoiceID As String
        Dim strJobCodeName As String
        Dim strOldJobCodeName As String
        Dim iJobCodeCapFlag, iPhaseFlatFlag As Integer
        Dim iNewJobCodeCapFlag As Integer
        Dim bDescChanged As Boolean
        Dim strDraftInvoiceAmt As String
        Dim strInvoicedAmount As String
        Dim dbInvoicedAmount, dbTE_InvoicedAmount, dbExpMarkup As Double
        Dim dtExpMarkupDetails As New DataTable
        Dim iExpMarkupFlag, iExpMarkupType As Integer
        Dim iRateTypeID As Integer
        Dim dblExpRateTE As Double
        Dim dblUnits As Double
        Dim dbHourlyRate As Double
        Dim iUpdate As Integer
        Dim dtCheckTax As DataTable
        Dim iChecktax1, iChecktax2 As Integer
        Dim dbDraftInvoiceAmt, dbHourlyIAmount, dbFlatFeeAmount, dbAdjustHours As Double
        Dim iChargeStatusID As Integer
        Dim dtInvoiceAdjust As DataTable
        Dim iAdjustmentType, iAdjustmentBy, iAdjustApplyTo, iUpdateMarkup, iUpdateTotal As Integer
        Dim dbAdjustAmt, dbInvoiceTotal, dbDisbursements, dbTotalAmount1, dbTotalAmount2, dbInvoicedFees As Double
        Dim strInvMethod As String
        Dim dbInvoiceLineItemAmt, dbExpTotal, dbExpMarkupAmount, dbAdjTotalChrg, dbInvRemaining, dbAccBalance As Double
        Dim strSQL As String
        Dim bDraft As Boolean
        Dim strInvoicingMethod As String

        '--Start--Added on 05Jul16 for task predecessor------------------

        Dim bInvFlatFeeMethod As Boolean
        ' Both flags are overwritten for every processed row before they are read. They come from
        ' the slip's phase (flag_hourly_fee) and job code (flag_cap), and together with the
        ' invoice method they decide whether the slip is skipped.
        Dim bInvHourlyFeeMethod As Boolean
        '--End--Added on 05Jul16 for task predecessor--------------------

        strSQLString = ""
        ' Every ticked row resets these again inside the loop, so these starting values matter
        ' only for variables that are read after the loop.
        strSlipID = ""
        strDesc = ""
        decHours = Nothing
        strTimeHours = ""
        strJobCodeID = ""
        dbInvoiceAmount = 0
        dbInvoicedAmount = 0

        ' Only rows in the grid's current rows are visited, and an unticked row is ignored in this
        ' pass.
        For iCount As Integer = 0 To gridTimeExpense.Rows.Count - 1
            If CType(gridTimeExpense.Rows(iCount).FindControl("chkSelect"), CheckBox).Checked = True Then
                ' A failure in one row is caught per row, so the remaining ticked rows are still
                ' processed. Statements already executed for the failing row are not undone here.
                Try
                    '-- Initialize variables
                    strSlipID = ""
                    strPhaseID = ""
                    strDesc = ""
                    decHours = Nothing
                    dbInvoiceAmount = 0
                    strJobCodeID = ""
                    strInvoiceID = ""
                    strSQLString = ""
                    strTimeHours = ""
                    strJobCodeName = ""
                    strOldJobCodeName = ""
                    iJobCodeCapFlag = 0
                    iPhaseFlatFlag = 0
                    iSlipTypeID = 0
                    bDescChanged = False
                    dbInvoicedAmount = 0
                    dbOldInvoiceAmount = 0
                    strDraftInvoiceAmt = ""
                    strInvoicedAmount = ""
                    dbTE_InvoicedAmount = 0
                    iRateTypeID = 0
                    dblExpRateTE = 0
                    dblUnits = 0
                    dbExpMarkup = 0
                    dbExpMarkupAmount = 0
                    iExpMarkupFlag = 0
                    iExpMarkupType = 0
                    dbHourlyRate = 0
                    dbDraftInvoiceAmt = 0
                    dbAdjustHours = 0
                    iAdjustmentType = 0
                    dbAdjustAmt = 0
                    iAdjustmentBy = 0
                    iChargeStatusID = 0
                    dbInvoiceTotal = 0
                    iAdjustApplyTo = 0
                    iChecktax1 = 0
                    iChecktax2 = 0
                    dbTotalAmount1 = 0
                    dbTotalAmount2 = 0
                    strInvMethod = ""
                    dbInvoicedFees = 0
                    ' The new cap flag starts at -1 while the old one starts at 0. When no job
                    ' code is entered, the two therefore differ, and the cap/no-cap recompute
                    ' below still runs. For example, with Job_Code empty the check 0 <> -1 is
                    ' true.
                    iNewJobCodeCapFlag = -1
                    dbInvoiceLineItemAmt = 0
                    dbExpTotal = 0
                    dbInvRemaining = 0
                    dbAccBalance = 0
                    bDraft = False

                    ' Single quotes are doubled because the slip ID is embedded directly inside
                    ' quoted SQL literals in every query below.
                    strSlipID = CType(gridTimeExpense.Rows(iCount).FindControl("slipid"), HiddenField).Value.Replace("'", "''")

                    '--Start--Added on 28Jun16 for task predecessor
                    strSQL = "select 'True' from time_expense where time_expense_id = '" & strSlipID & "' and completion_image like '%slip_draft%' "

                    ' The query returns 'True' only when the slip's completion_image contains
                    ' slip_draft. For any other slip it returns no row, so the comparison fails
                    ' and the slip counts as not draft.
                    If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = "True" Then
                        bDraft = True
                    Else
                        bDraft = False
                    End If

                    ' Only draft slips are edited here. Any other slip in a ticked row is passed
                    ' over without a message.
                    If bDraft = False Then
                        Continue For
                    End If
                    'Check invoicing method
                    strSQL = "select I.invoice_method from invoice I inner join time_expense TE on I.invoice_id = TE.invoice_id " & _
                                " where TE.time_expense_id ='" & strSlipID & "'"

                    ' The invoice method is read through the slip's own invoice_id, and it is used
                    ' only for the skip rule below.
                    strInvoicingMethod = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))


                    'Check flag_hourly_fee of TE
                    strSQL = "select isnull(project_phase.flag_hourly_fee,0) as 'flag_hourly_fee' " &
                            "from project_phase " &
                            "inner join time_expense on project_phase.project_phase_id = time_expense.phase_id " &
                            "where time_expense.time_expense_id = '" & strSlipID & "'"

                    ' A missing phase flag is read as 0, so a slip whose phase has no hourly flag
                    ' counts as not hourly.
                    If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = 0 Then
                        bInvHourlyFeeMethod = False
                    Else
                        bInvHourlyFeeMethod = True
                    End If

                    'Check flag_cap of TE
                    strSQL = "select isnull(PJC.flag_cap,0) as flag_cap from project_job_code PJC " & _
                    " inner join time_expense TE on PJC.project_job_code_id = TE.job_code_id" & _
                    " where TE.time_expense_id = '" & strSlipID & "'"

                    ' A missing job code cap flag is read as 0, so the slip counts as uncapped.
                    If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = 0 Then
                        bInvFlatFeeMethod = False
                    Else
                        bInvFlatFeeMethod = True
                    End If


                    ' Outside the Hourly Rate and Multiple of DSE/DPE methods, a slip on a capped
                    ' job code in a phase without the hourly flag is left unchanged. For example,
                    ' flag_cap 1 with flag_hourly_fee 0 skips the slip, while flag_hourly_fee 1
                    ' lets it continue.
                    If strInvoicingMethod <> "Hourly Rate" AndAlso strInvoicingMethod <> "Multiple of DSE/DPE" Then
                        If bInvFlatFeeMethod = True AndAlso bInvHourlyFeeMethod = False Then
                            Continue For
                        End If
                    End If

                    '--End--Added on 28Jun16 for task predecessor
                    'Check reimbursable flag of TE
                    strSQL = "select isnull(flag_reimbursable,0) from time_expense where time_expense_id = '" & strSlipID & "'"

                    ' Reimbursable slips never reach the amount recalculation below. A NULL flag
                    ' is read as 0 here, so such slips continue.
                    If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = 1 Then
                        '---If flag_reimbursable flag=1, does not update disbursement
                        Continue For
                    End If


                    ' The description is quote-escaped like the IDs because it is placed inside a
                    ' SQL string literal in the update statement.
                    strDesc = CType(gridTimeExpense.Rows(iCount).FindControl("txtDescription"), TextBox).Text.Replace("'", "''")
                    decHours = CType(gridTimeExpense.Rows(iCount).FindControl("HiddenHours"), HiddenField).Value
                    ' This is the slip's invoiced amount as it was when the grid was rendered. It
                    ' is subtracted from the invoice before the new amount is added.
                    dbOldInvoiceAmount = CType(gridTimeExpense.Rows(iCount).FindControl("hdnOldInvoiceAmount"), HiddenField).Value
                    strInvoiceID = CType(gridTimeExpense.Rows(iCount).FindControl("hdnInvoiceID"), HiddenField).Value.Replace("'", "''")
                    ' The hidden field text is converted to Boolean, and the description is
                    ' written back only when it is True.
                    bDescChanged = CType(gridTimeExpense.Rows(iCount).FindControl("hdnDescriptionChanged"), HiddenField).Value
                    ' The slip type drives the later branches. Type 1 goes through the fee
                    ' adjustment and cap steps, and type 2 through the markup and expense steps.
                    iSlipTypeID = CType(gridTimeExpense.Rows(iCount).FindControl("slip_type_id"), Label).Text '--Added on 26Apr2017
                    ' This value replaces the one read from HiddenHours, so the Hours text box
                    ' decides what is saved. Text that is not numeric, including an empty box,
                    ' fails the Decimal conversion and lands in the row's Catch. An entry of "0"
                    ' converts and is skipped by the check below.
                    decHours = CType(gridTimeExpense.Rows(iCount).FindControl("Hours"), TextBox).Text
                    strTimeHours = CType(gridTimeExpense.Rows(iCount).FindControl("Hours"), TextBox).Text
                    strJobCodeName = CType(gridTimeExpense.Rows(iCount).FindControl("Job_Code"), TextBox).Text
                    ' A row with no hours is left as it is; the other ticked rows are still updated.
                    If decHours = Nothing Then
                        Continue For
                    End If

                    ' When a job code is entered, the job code and its display-name fragment are
                    ' added to the SET list. Both cap flags are captured before the update: the
                    ' new one from the chosen job code, and the current one through the slip's
                    ' existing job code. This lets a change of cap status be detected after the
                    ' update. A NULL flag on either side reads as -1.
                    If Not String.IsNullOrEmpty(strJobCodeName) Then
                        strJobCodeID = CType(gridTimeExpense.Rows(iCount).FindControl("HiddenJobCodeName"), HiddenField).Value.Replace("'", "''")
                        strSQLString = "job_code_id = '" & strJobCodeID & "' , "
                        strSQLString = strSQLString & "clc_display_jobcodename = (select job_code_name from project_job_code where project_job_code_id = '" & strJobCodeID & "') , "
                        'To update cap flag
                        strSQL = "select isnull(flag_cap,-1) from project_job_code where project_job_code_id = '" & strJobCodeID & "'"
                        iNewJobCodeCapFlag = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                        strSQL = "select isnull(flag_cap,-1) from time_expense inner join project_job_code on time_expense.job_code_id = project_job_code.project_job_code_id " & _
                        " where time_expense_id = '" & strSlipID & "'"
                        iJobCodeCapFlag = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                    End If

                    ' The phase fragment is added under the same Job_Code text test, so the phase
                    ' is written only together with a job code.
                    If Not String.IsNullOrEmpty(CType(gridTimeExpense.Rows(iCount).FindControl("Job_Code"), TextBox).Text) Then
                        strPhaseID = CType(gridTimeExpense.Rows(iCount).FindControl("HiddenPhaseName"), HiddenField).Value.Replace("'", "''") 'get phase ID
                        strSQLString = strSQLString & "phase_id = '" & strPhaseID & "' ,"
                        strSQLString = strSQLString & "clc_display_phasename = (select phase_name from project_phase where project_phase_id  = '" & strPhaseID & "') "
                    End If

                    '-- Get the total and invoiced amount required to adjust the invoice amount
                    strSQL = "select isnull(total_with_tax,0) from time_expense where time_expense_id = '" & strSlipID & "'"
                    dbExpTotal = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    ' This is the invoice total before any change in this row. It is reused at the
                    ' end to swap the old total for the new one in invoice_remaining and
                    ' account_balance.
                    strSQL = "select isnull(invoice_amount,0) from invoice where invoice_id = '" & strInvoiceID & "'"
                    dbInvoiceAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    '-- Update the changed values in time_expense table
                    strSQLString = "update time_expense set " + IIf(bDescChanged = True, " description = '" & strDesc & "',", " ") + "hours = '" & decHours & "' , " & strSQLString & " where time_expense_id = '" & strSlipID & "' and completion_image not like '%slip_billed%' "
                    ' Everything that follows recomputes amounts from the stored row, so this
                    ' update must run before them.
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQLString)

                    '--Start--Added on 28Jun16 for task predecessor
                    'Update cap_amount and no_cap_amont of invoice table as per cap and non-cap of old jobcode and new jobcode
                    If iJobCodeCapFlag <> iNewJobCodeCapFlag Then
                        '--- Update cap_amount based on cap flag
                        strSQL = "update invoice set cap_amount = (select isnull(sum(invoiced_amount),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id " & _
                        "where invoice_id = '" & strInvoiceID & "' " & _
                        " and flag_cap = 1 and slip_type_id = 1) where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        strSQL = "update invoice set no_cap_amount = (select isnull(sum(invoiced_amount),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id " & _
                        "where invoice_id = '" & strInvoiceID & "' " & _
                        " and flag_cap = 0 and slip_type_id = 1) where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                    End If
                    '--End--Added on 28Jun16 for task predecessor

                    '--------------Update Total,Total with tax and Invoiced Amount of TE-----------------
                    strSQL = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END " & _
                   " where time_expense_id = '" & strSlipID & "'"

                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    ' This must run after the total update because it reads total. NO_TAX keeps
                    ' total, TWO_RATES adds both taxes, and any other method adds tax1 only. For
                    ' example, total 250 with tax1 0.05 gives 262.5.
                    strSQL = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END " & _
                   " where time_expense_id = '" & strSlipID & "'"

                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    ' A charged slip (status 1) passes its pre-tax total on, while status 0
                    ' contributes nothing. Other status values get NULL.
                    strSQL = "Update time_expense Set invoiced_amount = CASE charge_status_id WHEN 1 THEN total WHEN 0 THEN 0 END" & _
                             " where time_expense_id = '" & strSlipID & "'"


                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    '--------Update Invoice Amount for Previous Invoice-----------------------------
                    strSQL = "update invoice set invoice_amount = invoice_amount -  " & dbOldInvoiceAmount & _
                       "  where invoice_id = '" & strInvoiceID & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    '--------Update Invoice Amount for Current Invoice--------------------------------
                    strSQL = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strSlipID & "'"
                    ' The amount is read back from the database because the CASE above decides it,
                    ' not this code.
                    dbInvoicedAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    strSQL = "update invoice set invoice_amount = invoice_amount +  " & dbInvoicedAmount & _
                       "  where invoice_id = '" & strInvoiceID & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)


                    '--Added on 26Apr2017
                    If iSlipTypeID = 2 Then
                        'update expense markup only for Disbursement,flag_markup is not null


                        strSQL = "select isnull(flag_markup,0) from time_expense  where time_expense_id = '" & strSlipID & "'"
                        iExpMarkupFlag = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                        'Fetch expense_markup_by and expense_markup_amount from invoice_options
                        strSQL = "select isnull(expense_markup_by,-1) as expense_markup_by , isnull(expense_markup_amount,0) as expense_markup_amount from invoice_options " & _
                                " where invoice_id = '" & strInvoiceID & "'"

                        ' Invoice options supply the markup kind and size. A missing row leaves
                        ' both at 0. A NULL markup type reads as -1, which matches neither branch
                        ' below.
                        dtExpMarkupDetails = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

                        If dtExpMarkupDetails IsNot Nothing Then
                            If dtExpMarkupDetails.Rows.Count > 0 Then
                                iExpMarkupType = dtExpMarkupDetails.Rows(0)("expense_markup_by")
                                dbExpMarkup = dtExpMarkupDetails.Rows(0)("expense_markup_amount")
                            End If
                        End If

                        ' Type 0 treats the amount as a fraction of the invoiced amount, so 80
                        ' with 0.1 gives 8. Type 1 adds the fixed amount once per slip, but only
                        ' when the slip has a non-zero invoiced amount.
                        If iExpMarkupType = 0 AndAlso iExpMarkupFlag = 1 Then 'See for pcnt_markup
                            dbExpMarkupAmount = dbInvoicedAmount * dbExpMarkup
                        ElseIf iExpMarkupType = 1 AndAlso iExpMarkupFlag = 1 AndAlso dbInvoicedAmount <> 0 Then
                            dbExpMarkupAmount = dbExpMarkup
                        Else
                            dbExpMarkupAmount = 0
                        End If

                        '--update markup field in time_expense
                        strSQL = "update time_expense set markup = '" & dbExpMarkupAmount & "' " & _
                            " where time_expense_id = '" & strSlipID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        ' The invoice's markup total is re-summed over every slip on the invoice,
                        ' so it also reflects markup set earlier on other slips.
                        strSQL = "update invoice set expense_markup_amount =  (select SUM(markup) from time_expense where invoice_id = '" & strInvoiceID & "') where invoice_id = '" & strInvoiceID & "' "
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        ' The markup is folded into the slip's invoiced amount after it has been
                        ' stored separately in the markup column.
                        strSQL = "update time_expense set invoiced_amount = invoiced_amount + '" & dbExpMarkupAmount & "' " & _
                            " where time_expense_id = '" & strSlipID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)


                        '--------Update Invoice Amount for Previous Invoice-----------------------------
                        dbOldInvoiceAmount = dbInvoicedAmount
                        strSQL = "update invoice set invoice_amount = invoice_amount -  " & dbOldInvoiceAmount & _
                           "  where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        '--------Update Invoice Amount for Current Invoice--------------------------------
                        strSQL = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strSlipID & "'"
                        dbInvoicedAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                        strSQL = "update invoice set invoice_amount = invoice_amount +  " & dbInvoicedAmount & _
                           "  where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        ' The rendered amount is restored so later steps that rely on it see the
                        ' original value rather than the pre-markup one.
                        dbOldInvoiceAmount = CType(gridTimeExpense.Rows(iCount).FindControl("hdnOldInvoiceAmount"), HiddenField).Value
                    End If '--End --Added on 26Apr2017

                    '------------------------Update Invoice Total Charges------------------------------------------
                    strSQL = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options " & _
                             " where invoice_id = '" & strInvoiceID & "'"

                    ' Adjustment settings for the invoice are read here. A missing row leaves type
                    ' 0, so no adjustment is applied. A NULL adjustment_by becomes -1, which
                    ' matches neither the percentage nor the fixed branch.
                    dtInvoiceAdjust = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

                    If dtInvoiceAdjust IsNot Nothing Then
                        If dtInvoiceAdjust.Rows.Count > 0 Then
                            iAdjustmentType = IIf(Convert.ToString(dtInvoiceAdjust.Rows(0)("adjustment_type")) = "", 0, dtInvoiceAdjust.Rows(0)("adjustment_type"))
                            dbAdjustAmt = dtInvoiceAdjust.Rows(0)("adjustment_amount")
                            iAdjustmentBy = dtInvoiceAdjust.Rows(0)("adjustment_by")
                        End If
                    End If

                    '--------Update Invoice Amount for Current Invoice--------------------------------
                    strSQL = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strSlipID & "'"
                    ' The amount is reread so it includes any markup just added for disbursements.
                    dbInvoicedAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    If iAdjustmentType <> 0 Then 'get adjustment by %/fixed
                        ' A fee adjustment is applied per slip. By percentage, the amount is
                        ' divided by 100, so 250 at 10 gives 25. A fixed amount is added as is.
                        ' The result is added to the slip's invoiced amount.
                        If iAdjustmentType = 1 AndAlso dbAdjustAmt <> 0 AndAlso iSlipTypeID = 1 Then 'For Fees
                            If iAdjustmentBy = 0 Then 'by %
                                dbAdjustHours = dbInvoicedAmount * dbAdjustAmt / 100
                            ElseIf iAdjustmentBy = 1 Then 'fixed
                                dbAdjustHours = dbAdjustAmt
                            End If

                            strSQL = "update time_expense set invoiced_amount = invoiced_amount + '" & dbAdjustHours & "' " & _
                            " where time_expense_id = '" & strSlipID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        ElseIf iAdjustmentType = 2 AndAlso dbAdjustAmt <> 0 Then 'For Total
                            strSQL = "select isnull(adjustment_apply_to,-1) from invoice_options " & _
                                     " where invoice_id = '" & strInvoiceID & "'"
                            iAdjustApplyTo = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                            If iAdjustApplyTo = 0 Then 'Fees
                                '-- Get the adjusted amount and update the Invoice Exp amount
                                strSQL = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                            ElseIf iAdjustApplyTo = 1 Then 'Disbursement
                                strSQL = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                            ElseIf iAdjustApplyTo = 2 Then 'Both
                                strSQL = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                            End If
                            dbDraftInvoiceAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                            If iAdjustmentBy = 0 Then 'by %
                                dbAdjustHours = dbDraftInvoiceAmt * dbAdjustAmt / 100
                            ElseIf iAdjustmentBy = 1 Then 'fixed
                                dbAdjustHours = dbAdjustAmt
                            End If
                        End If

                        ' For a fee adjustment, the invoice is moved by the difference again, this
                        ' time from the pre-adjustment amount to the adjusted one, so it gains
                        ' exactly the adjustment.
                        If iAdjustmentType = 1 AndAlso dbAdjustAmt <> 0 AndAlso iSlipTypeID = 1 Then 'For Fees
                            '--------Update Invoice Amount for Previous Invoice-----------------------------
                            dbOldInvoiceAmount = dbInvoicedAmount
                            strSQL = "update invoice set invoice_amount = invoice_amount -  " & dbOldInvoiceAmount & _
                               "  where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                            '--------Update Invoice Amount for Current Invoice--------------------------------
                            strSQL = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strSlipID & "'"
                            dbInvoicedAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                            strSQL = "update invoice set invoice_amount = invoice_amount +  " & dbInvoicedAmount & _
                               "  where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                            dbOldInvoiceAmount = CType(gridTimeExpense.Rows(iCount).FindControl("hdnOldInvoiceAmount"), HiddenField).Value

                        ElseIf iAdjustmentType = 2 AndAlso dbAdjustAmt <> 0 Then
                            ' For a total adjustment, invoice_amount is replaced outright by the
                            ' sum of charged draft slips plus the adjustment, rather than moved by
                            ' a difference. The adjustment is also stored in adjust_total_charges.
                            strSQL = "update invoice set invoice_amount = (select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + '" & dbAdjustHours & "' where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                            strSQL = "update invoice set adjust_total_charges = '" & dbAdjustHours & "' " & _
                                 " where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                        End If
                    End If

                    '--------- Recalculate TAX for Expense---------------------------
                    strSQL = "select isnull(flag_tax1,0) as flag_tax1 , isnull(flag_tax2,0) as flag_tax2  from time_expense where time_expense_id = '" & strSlipID & "'"
                    ' The tax flags of this slip decide whether the invoice's tax amounts are
                    ' recomputed. A missing row leaves both flags at 0.
                    dtCheckTax = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

                    If dtCheckTax IsNot Nothing Then
                        If dtCheckTax.Rows.Count > 0 Then
                            iChecktax1 = dtCheckTax.Rows(0)("flag_tax1")
                            iChecktax2 = dtCheckTax.Rows(0)("flag_tax2")
                        End If
                    End If

                    If iChecktax1 = 1 Or iChecktax2 = 1 Then
                        '--Multiple taxes cases
                        '-- Update TAX amount
                        strSQL = "update invoice set tax_amount1 =  (select SUM(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax1,0) else 0  END) + " & IIf(iAdjustmentType = 2, dbAdjustHours, 0) & " * MAX(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(tax1,0) else 0 END) as 'TotalTax1' from time_expense "
                        strSQL = strSQL & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = '" & strInvoiceID & "')" & _
                        " where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        strSQL = "update invoice set tax_amount2 =  (select SUM(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax2,0) else 0  END) + " & IIf(iAdjustmentType = 2, dbAdjustHours, 0) & " * MAX(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(tax2,0) else 0 END) as 'TotalTax2' from time_expense "
                        strSQL = strSQL & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = '" & strInvoiceID & "')" & _
                        " where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        '--- Update Invoice Table
                        strSQL = "update invoice set invoice_amount = (select SUM(invoiced_amount) + " & IIf(iAdjustmentType = 2, dbAdjustHours, 0) & " from time_expense  where invoice_id = '" & strInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + tax_amount1 + tax_amount2" & _
                        " where invoice_id = '" & strInvoiceID & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                    End If

                    '--- Update Invoice Cap Amount
                    strSQL = "select isnull(flag_cap,-1) from time_expense inner join project_job_code on time_expense.job_code_id = project_job_code.project_job_code_id " & _
                          " where time_expense_id = '" & strSlipID & "'"
                    ' The cap flag is reread after the update because the job code may have just
                    ' changed.
                    iJobCodeCapFlag = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))


                    'Updating cap and no cap amt
                    If iSlipTypeID = 1 Then
                        ' For fee slips on a capped or uncapped job code, the cap split is rebuilt
                        ' from the totals of charged fee slips. A slip without a job code reads -1
                        ' and skips this.
                        If iJobCodeCapFlag = 0 OrElse iJobCodeCapFlag = 1 Then
                            strSQL = "update invoice set cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id " & _
                            "where invoice_id = '" & strInvoiceID & "' " & _
                            " and flag_cap = 1 and slip_type_id = 1 and charge_status_id = 1) " & _
                            " where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                            strSQL = "update invoice set no_cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id " & _
                            "where invoice_id = '" & strInvoiceID & "' " & _
                            " and flag_cap = 0 and slip_type_id = 1  and charge_status_id = 1) where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                        End If
                    End If

                    If iSlipTypeID = 2 Then
                        '--- Update Invoice Expenses
                        'Check reimbursable flag = 0
                        strSQL = "select isnull(flag_reimbursable,-1) from time_expense where time_expense_id = '" & strSlipID & "'"
                        ' Only a flag of exactly 0 updates expenses. A NULL reimbursable flag
                        ' reads as -1 here, so such slips skip this step. The expense amount
                        ' excludes the invoice's markup total, which keeps the markup separate.
                        If CInt(gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))) = 0 Then
                            strSQL = "update invoice set expense_amount = (select isnull(sum(invoiced_amount),0) from time_expense where invoice_id =  '" & strInvoiceID & "' and slip_type_id = 2 and charge_status_id = 1) - expense_markup_amount from invoice" & _
                            " where invoice_id = '" & strInvoiceID & "'"
                            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                        End If
                    End If

                    strSQL = "select isnull(invoice_method,'') from invoice where invoice_id = '" & strInvoiceID & "'"
                    strInvMethod = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    'update Invoice Fees of Invoice Line Items table for same project jobcode/phase and flat method
                    If iJobCodeCapFlag = 0 Then
                        strSQL = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                        strSQL = strSQL & "FROM time_expense TE "
                        strSQL = strSQL & "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                        strSQL = strSQL & "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "
                        strSQL = strSQL & "WHERE PJC.project_job_code_id = (select job_code_id from time_expense where time_expense_id = '" & strSlipID & "') "
                        strSQL = strSQL & "AND te.invoice_id = '" & strInvoiceID & "' "
                        strSQL = strSQL & "AND te.charge_status_id = 1 AND PJC.flag_cap = 0 "
                        dbInvoicedFees = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                        strSQL = "update invoice_lineitems set amount = " & dbInvoicedFees & " where invoice_id = '" & strInvoiceID & "' and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = '" & strSlipID & "') "
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        strSQL = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & strInvoiceID & "' and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = '" & strSlipID & "') "
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
                    ElseIf strInvMethod = "Hourly Rate" AndAlso iJobCodeCapFlag = 1 Then
                        strSQL = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                        strSQL = strSQL & "FROM time_expense TE "
                        strSQL = strSQL & "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                        strSQL = strSQL & "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "
                        strSQL = strSQL & "WHERE p.project_phase_id = (select phase_id from time_expense where time_expense_id = '" & strSlipID & "') "
                        strSQL = strSQL & "AND te.invoice_id = '" & strInvoiceID & "' "
                        strSQL = strSQL & "AND te.charge_status_id = 1 AND PJC.flag_cap = 1 "
                        dbInvoicedFees = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                        strSQL = "update invoice_lineitems set amount = " & dbInvoicedFees & " where invoice_id = '" & strInvoiceID & "' and project_phase_id = (select phase_id from time_expense where time_expense_id = '" & strSlipID & "') "
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                        strSQL = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & strInvoiceID & "' and project_phase_id = (select phase_id from time_expense where time_expense_id = '" & strSlipID & "') "
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    End If

                    'update previous invoice amount of Invoice_Remaining and Account_Balance fields of Invoice table
                    strSQL = "update invoice set invoice_remaining = invoice_remaining -  " & dbInvoiceAmount & _
                       "  where invoice_id = '" & strInvoiceID & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    '--------Update Invoice Amount for Current Invoice--------------------------------
                    strSQL = "update invoice set invoice_remaining = invoice_remaining + (Select isnull(invoice_amount,0) from invoice where invoice_id = '" & strInvoiceID & "') " & _
                        " where invoice_id = '" & strInvoiceID & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    strSQL = "update invoice set account_balance = account_balance -  " & dbInvoiceAmount & _
                      "  where invoice_id = '" & strInvoiceID & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                    '--------Update Invoice Amount for Current Invoice--------------------------------
                    strSQL = "update invoice set account_balance = account_balance + (Select isnull(invoice_amount,0) from invoice where invoice_id = '" & strInvoiceID & "') " & _
                        " where invoice_id = '" & strInvoiceID & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                Catch ex As Exception
                    ' Registered under the same key, this keeps the success message below from being shown.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense(s) could not be updated.','TOP'); </script>")
                End Try
            End If
        Next

        '---Recalculate total_adjustment for Invoice table

        Try
            ' The second pass visits every grid row, ticked or not. It accumulates one total
            ' adjustment per draft invoice, keyed by invoice ID, and writes them after the loop.
            Dim dicAdjTotalChrg As New Dictionary(Of String, Double)
            For iCount As Integer = 0 To gridTimeExpense.Rows.Count - 1
                dbAdjustHours = 0
                ' The adjustment is reset for every row so a row that qualifies for nothing adds
                ' 0.
                strSlipID = CType(gridTimeExpense.Rows(iCount).FindControl("slipid"), HiddenField).Value.Replace("'", "''")

                'Check draft invoice flag
                strSQL = "select 'True' from time_expense where time_expense_id = '" & strSlipID & "' and completion_image like '%slip_draft%' "

                If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = "True" Then
                    bDraft = True
                Else
                    bDraft = False
                End If

                ' Only draft slips count toward the adjustment totals.
                If bDraft = True Then
                    strInvoiceID = CType(gridTimeExpense.Rows(iCount).FindControl("hdnInvoiceID"), HiddenField).Value
                    ' Rows without an invoice, or with the empty GUID, are skipped. Text that is
                    ' not a GUID throws, which the outer Catch turns into the failure message and
                    ' ends this pass.
                    If Not String.IsNullOrEmpty(strInvoiceID) AndAlso Not Guid.Parse(strInvoiceID) = Guid.Empty Then
                        ' Each invoice starts at 0 so the accumulation below always has an entry
                        ' to add to.
                        If Not dicAdjTotalChrg.ContainsKey(strInvoiceID) Then dicAdjTotalChrg(strInvoiceID) = 0

                        ' The adjustment base here is the slip's pre-adjustment total, not its
                        ' invoiced amount.
                        strSQL = "select isnull(charge_status_id,-1) as charge_status_id , isnull(slip_type_id,-1) as slip_type_id , isnull(total,0) as total " & _
                                    " from time_expense " & _
                                    " where time_expense_id = '" & strSlipID & "'"

                        dtInvoiceAdjust = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

                        If dtInvoiceAdjust IsNot Nothing Then
                            If dtInvoiceAdjust.Rows.Count > 0 Then
                                iChargeStatusID = dtInvoiceAdjust.Rows(0)("charge_status_id")
                                iSlipTypeID = dtInvoiceAdjust.Rows(0)("slip_type_id")
                                dbInvoicedAmount = dtInvoiceAdjust.Rows(0)("total")
                            End If
                        End If

                        ' Only charged slips contribute. Note that values such as iChargeStatusID
                        ' carry over from the previous row when this query returns no row.
                        If iChargeStatusID = 1 Then
                            strSQL = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options " & _
                                     " where invoice_id = '" & strInvoiceID & "'"

                            dtInvoiceAdjust = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)

                            If dtInvoiceAdjust IsNot Nothing Then
                                If dtInvoiceAdjust.Rows.Count > 0 Then
                                    iAdjustmentType = IIf(Convert.ToString(dtInvoiceAdjust.Rows(0)("adjustment_type")) = "", 0, dtInvoiceAdjust.Rows(0)("adjustment_type"))
                                    dbAdjustAmt = dtInvoiceAdjust.Rows(0)("adjustment_amount")
                                    iAdjustmentBy = dtInvoiceAdjust.Rows(0)("adjustment_by")
                                End If
                            End If

                            If iAdjustmentType <> 0 Then 'get adjustment by %/fixed
                                ' Fee adjustments are per slip and add up across the invoice. For
                                ' example, fee totals of 100 and 200 at 10 percent give 10 + 20 =
                                ' 30.
                                If iAdjustmentType = 1 AndAlso dbAdjustAmt <> 0 AndAlso iSlipTypeID = 1 Then 'For Fees
                                    If iAdjustmentBy = 0 Then 'by %
                                        dbAdjustHours = dbInvoicedAmount * dbAdjustAmt / 100
                                    ElseIf iAdjustmentBy = 1 Then 'fixed
                                        dbAdjustHours = dbAdjustAmt
                                    End If
                                ElseIf iAdjustmentType = 2 AndAlso dbAdjustAmt <> 0 Then 'For Total
                                    strSQL = "select isnull(adjustment_apply_to,-1) from invoice_options " & _
                                             " where invoice_id = '" & strInvoiceID & "'"
                                    iAdjustApplyTo = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                                    If iAdjustApplyTo = 0 Then 'Fees
                                        '-- Get the adjusted amount and update the Invoice Exp amount
                                        strSQL = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                    ElseIf iAdjustApplyTo = 1 Then 'Disbursement
                                        strSQL = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                    ElseIf iAdjustApplyTo = 2 Then 'Both
                                        strSQL = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & strInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                    End If

                                    ' The query text variable is reused for the result. An empty
                                    ' result, as when no slip matches the SUM, is treated as 0.
                                    strSQL = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                                    dbDraftInvoiceAmt = If(strSQL = "", 0, strSQL)

                                    If iAdjustmentBy = 0 Then 'by %
                                        dbAdjustHours = dbDraftInvoiceAmt * dbAdjustAmt / 100
                                    ElseIf iAdjustmentBy = 1 Then 'fixed
                                        dbAdjustHours = dbAdjustAmt
                                    End If

                                    dicAdjTotalChrg(strInvoiceID) = dbAdjustHours
                                    Continue For

                                End If
                            End If
                            dicAdjTotalChrg(strInvoiceID) = dicAdjTotalChrg(strInvoiceID) + dbAdjustHours
                        End If
                    End If
                End If
            Next

            ' Both invoice columns receive the same accumulated value for each invoice seen in
            ' this pass.
            For Each strInvoiceID In dicAdjTotalChrg.Keys
                dbAdjTotalChrg = dicAdjTotalChrg(strInvoiceID)
                strSQL = "update invoice set adjust_total_charges = " & dbAdjTotalChrg & _
                       "  where invoice_id = '" & strInvoiceID & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

                strSQL = "update invoice set clc_total_adjustment = " & dbAdjTotalChrg & _
                       "  where invoice_id = '" & strInvoiceID & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
            Next
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense(s) could not be updated.','TOP'); </script>")
        End Try

        ' This is registered after both passes even when no row was ticked or every row was
        ' skipped.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Time/Expense(s) updated successfully.','TOP'); </script>")

        ' The phase and job code lists and the grid are refilled so they show the recomputed
        ' values.
        fp_FillProjectPhase("")
        fp_FillProjectJobCode()
        fp_FillGrid(0)
    End Sub
End Class

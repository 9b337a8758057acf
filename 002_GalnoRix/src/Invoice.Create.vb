Imports System.Web
Imports System.Data.SqlClient

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Imports System.Web.UI.HtmlControls

Imports System.Web.Services
Imports System.Web.Mail
Imports System.Configuration
Imports System.Drawing

Partial Public Class Invoice

    Public Shared Function gf_CreateInvoice(ByVal lb_FromProject As Boolean, ByVal objInv As Invoice, ByVal bCutOffStart As Boolean, ByVal lb_ShowRetainer As Boolean, ByVal ls_TextonTop As String, Optional ByRef pInvNo As String = "", Optional ByVal pPermitted As Boolean = False, Optional ByVal pPreview As Boolean = True)
        Dim ls_projID As String = objInv.project_id.ToString
        iTotal = 0

        Dim lb_ApprovalReq As Boolean = fnSlipApprovalRequird(ls_projID)

        ' Return codes are 1 for an existing draft, 4 for incomplete slips, 5 for unapproved, 6
        ' for on hold and 7 for no template. This check runs before any number is taken or any
        ' slip status is changed.
        If HasDraftInvoice(ls_projID, "1") > 0 Then
            gf_CreateInvoice = 1
            Exit Function
        End If

        'Invalid if slip detail incomplete
        If lb_FromProject And pPermitted = False Then

            If checkSlipsIncomplete(ls_projID, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                gf_CreateInvoice = 4
                Exit Function
            Else
                'Invalid if approval req'd and slips incomplete
                If lb_ApprovalReq Then
                    lb_ApprovalReq = True
                    If checkSlipsUnapproved(ls_projID, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                        gf_CreateInvoice = 5
                        Exit Function
                    End If
                End If
                'Invalid if slip on hold
                If checkSlipsOnHold(ls_projID, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                    gf_CreateInvoice = 6
                    Exit Function
                End If
                'Valid if invoice template exists (only needed from project)
                If fnCheckForInvTemplate("1", ls_projID) <= 0 Then
                    gf_CreateInvoice = 7
                    Exit Function
                End If
            End If
        End If
        '******************************************
        objInv.invoice_id = Guid.NewGuid

        objInv.project_id = Guid.Parse(ls_projID)
        objInv.numberPrevious = getLastInvoiceNumber(ls_projID)

        If objInv.alt_invoice_number = String.Empty Then
            objInv.alt_invoice_number = invoiceNumber_increment(True)
        End If

        ' Angle brackets mark the draft number. This is the value handed back through pInvNo and
        ' used for the preview.
        objInv.invoice_number = "<" + gf_AutoIncrement(System.Web.HttpContext.Current.Session, "DRAFT") + ">"

        If fp_checkInvoiceNumberInUse(objInv.alt_invoice_number) Then
            ' Keeps drawing new numbers until one is not in use. It stops only when
            ' invoiceNumber_increment yields an unused value.
            While fp_checkInvoiceNumberInUse(objInv.alt_invoice_number)
                objInv.alt_invoice_number = invoiceNumber_increment(True)
            End While
        End If

        objInv.timeTotal = 0
        objInv.expenseTotal = 0
        objInv.total = 0
        objInv.slipAdjustment = 0
        objInv.slipAdjustmentBasic = 0
        objInv.slipAdjustmentAdditional = 0
        objInv.timeAdjustment = 0
        objInv.expenseAdjustment = 0
        objInv.showTimeAdj = "0"
        'Show fee calc is checked and invoice method is percent of construction or unit cost. Do not check object variable if blank
        If (objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") And objInv.showFeeCalc Then
            objInv.showFeeCalc = True
        Else
            objInv.showFeeCalc = False
        End If

        dtBillDefaults = project_bill.gf_GetProjectTaxDetail(objInv.project_id)

        If dtBillDefaults.Rows.Count > 0 Then
            If dtBillDefaults.Rows(0)("payment_terms").ToString <> "" Then
                objInv.payment_terms = dtBillDefaults.Rows(0)("payment_terms")
            End If
        End If

        ' These three methods bill fixed fees. All other methods get zeroed fixed-fee fields.
        If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
            '**********************
            'FIXED FEES BEGIN
            '**********************
            getFixedFees(objInv, ls_projID, objInv.ol_client_id)

            '**********************
            'TIME BEGIN
            '**********************
            getBasicSer_FixFee_HourlyPhases(ls_projID, objInv.ol_client_id, lb_ApprovalReq, objInv.cutOffStart, objInv.cutOffEnd, objInv)

            ' Nothing or empty becomes the literal text NULL, which matches what getBasicServices
            ' stores when no slips are found.
            If objInv.hourlyBasicSvcSQLQuery Is Nothing Or objInv.hourlyBasicSvcSQLQuery = String.Empty Then objInv.hourlyBasicSvcSQLQuery = "NULL"
            setDraftStatus_time_expense(objInv, "Time", "Basic")

            'Child of elapsed time function. If Basic svc frm hrly phases has no charge statuses, then deactivate the no charge auto statuses setting
            applyNoCharge(objInv, "Time", "Basic", False)

            'Child of elapsed time function. Add adjustment to Basic services from hourly phase line items
            applyAdjustment(objInv, "Time", "Basic")

            'Child of elapsed time function. Add time cap amount
            applyHourlyBasicSvcCap(objInv.ol_client_id, ls_projID, objInv)

            'Child of elapsed time function. Calculate time taxes ; Sets variables timeTax1 - timeTax2 - timetaxtotal
            applyTax_time(objInv, "Basic")

            'Child of elapsed time function.
            calculateHourlyBasicSvcTotal(objInv)

            calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)
        Else
            objInv.fixedFeeSQLQuery = vbNullString
            objInv.fixedFeeTotal = 0
            objInv.fixedFeeTotalBudgetPer = 0
            objInv.fixedFeeTotalBudget = 0
            objInv.fixedFeeTotalPreviousPer = 0
            objInv.fixedFeeTotalPrevious = 0
            objInv.fixedFeeTotalBillPer = 0
            objInv.fixedFeeTotalBill = 0
            objInv.fixedFeeTotalRemain = 0
            objInv.fixedFeeTax1 = 0
            objInv.fixedFeeTax2 = 0
            objInv.fixedFeeTotal_withTax = 0
        End If

        'This statement is just checking to see if time should be billed and you do get to parent function if hourlyrate. This return all approved or incomplete charge status slips that are unbilled
        If (objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") Or (objInv.timeShow) Then

            'Child Function of elapsed time. Returns all hourly phases and basic services and deletes hourly phases with basic services
            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                getHourlyBasicSrvcs(ls_projID, objInv.ol_client_id, lb_ApprovalReq, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            Else
                getHourlyBasicSrvcs_hourly(ls_projID, objInv.ol_client_id, lb_ApprovalReq, objInv.cutOffStart, objInv.cutOffEnd, objInv)
            End If

            If objInv.hourlyBasicSvcSQLQuery Is Nothing Or objInv.hourlyBasicSvcSQLQuery = String.Empty Then objInv.hourlyBasicSvcSQLQuery = "NULL"
            'Child Function of elapsed time. Sets stat to draft for invoice time slips
            setDraftStatus_time_expense(objInv, "Time", "Basic")

            'Child Function of elapsed time. Applies DSE/DPE rate to basic service hours
            If objInv.invoice_method = "Multiple of DSE/DPE" Then
                applyDseDpeRate(objInv, "Basic")
            End If

            'Child Function of elapsed rime. Applies no charge statuses to basic service components
            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                applyNoCharge(objInv, "Time", "Basic", True)
            Else
                applyNoCharge(objInv, "Time", "Basic", False)
            End If

            'Child Function of elapsed time. Applies time adjustment to basic service components
            applyAdjustment(objInv, "Time", "Basic")

            'Child Function of elapsed time. Applies time cap
            applyHourlyBasicSvcCap(objInv.ol_client_id, ls_projID, objInv)

            'applyTotalTimecap
            If (objInv.invoice_method = "Hourly Rate" Or objInv.invoice_method = "Multiple of DSE/DPE") And objInv.cap = 1 And objInv.capAmount > 0 Then
                ' The total time cap applies only to Hourly Rate and Multiple of DSE/DPE with cap
                ' = 1 and a positive capAmount.
                applyTotalTimeCap(objInv.ol_client_id, ls_projID, objInv)
            End If

            'Calculates tax amount on basic services components
            applyTax_time(objInv, "Basic")

            'Sums basic service components ; Sets hourlyBasicSvcTotal to sum of basic service components
            calculateHourlyBasicSvcTotal(objInv)

            'Calculates the tax charges added to the adjustment - total billable Hours * hourly Rate * Tax Rate
            calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)
        Else
            objInv.hourlyBasicSvcSQLQuery = ""
            objInv.hourlyBasicSvcTax1 = 0
            objInv.hourlyBasicSvcTax2 = 0
            objInv.hourlyBasicSvcTaxTotal = 0
            objInv.hourlyBasicSvcTotal = 0
            objInv.hourlyBasicSvcTotal_withTax = 0
        End If

        If objInv.timeShow Then

            'ALL time slips per project
            getUnbilledTimeSlips(ls_projID, objInv, objInv.ol_client_id, lb_ApprovalReq, True)

            If objInv.timeSQLQuery Is Nothing Or objInv.timeSQLQuery = String.Empty Then objInv.timeSQLQuery = "NULL"

            If objInv.invoice_method = "Multiple of DSE/DPE" Then
                applyDseDpeRate(objInv, "Time")
            End If

            'Parent Function of elapsed time. Applies no charge statuses to the function
            applyNoCharge(objInv, "Time", "Time", False)

            'Parent Function of elapsed time. Applies time adjustment to the function result
            applyAdjustment(objInv, "Time", "Time")

            'Parent Function of elapsed time. Applies tax to the function result
            applyTax_time(objInv, "Time")

            'Parent Function of elapsed time. Sums up the total time amounts (including tax)
            getTotal_time(objInv)

            'Child of elapsed time function. Adjusts time adjustment variable to final adjusted time ; Sets timeadjustment variable to the adjustment months set to time. This is the final current time adjustment
            If ((objInv.invoice_method <> "Multiple of DSE/DPE" And objInv.invoice_method <> "Hourly Rate" And (objInv.adjustmentApplyTo = 0)) Or ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And objInv.adjustmentApplyTo = 0)) And objInv.adjustmentMethod = 2 Then
                objInv.timeAdjustment = objInv.adjustmentValue
            Else
                objInv.timeAdjustment = 0
            End If

            'Parent Function of elapsed time. Sets stat to draft for invoice time slips
            setDraftStatus_time_expense(objInv, "Time", "Time")
        Else
            If Not (objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") Then
                objInv.hourlyBasicSvcSQLQuery = "NULL"
                objInv.hourlyBasicSvcTax1 = 0
                objInv.hourlyBasicSvcTax2 = 0
                objInv.hourlyBasicSvcTaxTotal = 0
                objInv.hourlyBasicSvcTotal = 0
                objInv.hourlyBasicSvcTotal_withTax = 0
                objInv.timeTotal = 0
            End If
            objInv.timeTax1 = 0
            objInv.timeTax2 = 0
            objInv.timeTaxTotal = 0
            objInv.timeTaxTotal = 0
        End If

        If objInv.expenseShow Then

            'Parent Child of Elapsed Time
            getUnbilledExpenseSlips(objInv, objInv.cutOffStart, objInv.cutOffEnd)

            'Parent Child of Elapsed Time
            If objInv.expenseSQLQuery Is Nothing Or objInv.expenseSQLQuery = String.Empty Then objInv.expenseSQLQuery = "NULL"

            'Child Function of elapsed time function. Sets the draft status on expenses
            setDraftStatus_time_expense(objInv, "Expense", "")

            'Child of elapsed time function. Applies no charge allocation to expense balance
            applyNoCharge(objInv, "Expense", "", False)

            'Child of elapsed time function. Applies admin non reimb charge + adjusts expense detle if expense is non reimb
            setNonReimbExpenses(objInv)

            'Child of elapsed time function. Updates expensesMarkup$ and ExpenseTotal$ with markup
            applyExpMarkup(objInv)

            'Child of elapsed time function. Calculates expense taxes ; Sets variables expenseTax1 - expenseTax2 - expensetaxtotal
            applyTax_expense(objInv)

            'Child of elapsed time function ; Sets expensetotal_withtax variable to final expenst total
            getTotal_expense(objInv)

            'Child of elapsed time function. Adjusts expense adjustment variable to final adjusted expense
            If ((objInv.invoice_method <> "Multiple of DSE/DPE" And objInv.invoice_method <> "Hourly Rate" And objInv.adjustmentApplyTo = 1) Or ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 1)) Then
                objInv.expenseAdjustment = objInv.adjustmentValue
            Else
                objInv.expenseAdjustment = 0
            End If
        Else
            objInv.expenseSQLQuery = "NULL"
            objInv.expenseMarkup = 0
            objInv.expenseTax1 = 0
            objInv.expenseTax2 = 0
            objInv.expenseTaxTotal = 0
            objInv.expenseAdjustment = 0
            objInv.expenseTotal = 0
            objInv.expenseTotal_withTax = 0
        End If

        'Run past due balance calculator for all project values
        calculatePastDueInterest(objInv)

        'Run payments calculator for all project values
        calculatePayments(objInv)
        '*************************************************
        ' Gets retainer billed this invoice
        ' Sets variables for retainer_from, retainer_from_for_invoice, and retainer_from_before_invoice
        '*************************************************
        calculateRetainer_to(objInv)

        'Run retained calculator for all project values ; sets objInv.baseChargeRefunds, objInv.expenseChargeRefunds, objInv.expenseNonRembChargeRefunds, objInv.timeChargeRefunds, all variables are 0
        calculateRetainer_from(objInv)

        'Run retained calculator for all project values ; sets objInv.baseChargeRefunds, objInv.expenseChargeRefunds, objInv.expenseNonRembChargeRefunds, objInv.timeChargeRefunds, all variables are 0
        calculateRetainerRefund(objInv)

        'Run retained calculator for all project values ; sets objInv.baseChargeRefunds, objInv.expenseChargeRefunds, objInv.expenseNonRembChargeRefunds, objInv.timeChargeRefunds, all variables are 0
        calculateRetainerBalance(objInv)

        'Run credit calculator for all project values ; sets baseChargeCredits
        calculateCredits(objInv)

        'Run refund calculator for all project values ; sets refunds
        calculateRefunds(objInv)

        'Run tax calculator for project values ; sets objInv.fixedFeeTax1 - objInv.baseChargeTax2 - objInv.leaveOnHoldChargeTax1 - objInv.leaveOnHoldChargeTax2 - objInv.expenseChargeTax1 - objInv.expenseChargeTax2 - objInv.expenseNonRembChargeTax1 - objInv.expenseNonRembChargeTax2 - objInv.timeChargeTax1 - objInv.timeChargeTax2 - tax1_total - tax2_total - taxtotal
        calculateTax(objInv)

        'Calculates invoice due date
        objInv.dueDate = ff_CalcDueDate(objInv)

        'Total Adjustment Rules
        'Stip sum/POC and Adjustment method is fixed dollar amount, Normal adjustment methods, Unit Cost is used then total adjustment is = to adjustment value
        If ((objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction") And objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 2) Or ((objInv.invoice_method <> "Stipulated Sum" Or objInv.invoice_method <> "Percent of Construction") And objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 2) Or (objInv.invoice_method = "Unit Cost" And objInv.adjustmentApplyTo = 2) Then
            objInv.totalAdjustment = objInv.adjustmentValue
        Else
            objInv.totalAdjustment = 0
        End If

        objInv.previousBalance = calculatePreviousBalance(objInv.ol_client_id, objInv.project_id.ToString)
        'Sets the invoice balance due to the original value entered and edited in the project invoice (pre-project invoice) - universal
        objInv.invoiceBalanceDue = ls_TextonTop

        ' Interest may be Nothing. It is set to 0 before the totals add it.
        If objInv.interest Is Nothing Then objInv.interest = 0.0

        'iTotal is the true subtotal. Pulling the true subtotal to another variable so that the flat fee is not used when flat rate is false and flat fee amount is not entered.
        iTotal = CDbl(objInv.fixedFeeTotal) + objInv.timeTotal + objInv.expenseTotal

        objInv.total = CDbl(objInv.fixedFeeTotal) + objInv.timeTotal + objInv.expenseTotal + objInv.taxTotal + objInv.interest

        If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
            ' The halved value is what stays in objInv.timeAdjustment. The subtotal below
            ' multiplies it by 2 under the same condition, so both places must test the same two
            ' fields.
            objInv.timeAdjustment = objInv.timeAdjustment / 2
        End If

        'If time adjustment is not empty, then apply the calculation
        If objInv.timeAdjustment <> 0 And objInv.timeTotal > 0 Then
            'Take the existing time adjustment variable and divide it by the time total
            If objInv.adjustmentBy = "%" Then
                objInv.timeAdjustment = (objInv.timeTotal * objInv.timeAdjustment) / 100
            End If
        Else
            'Wipe out the time adjustment if timeTotal is 0 (no applicable amounts to adjust)
            objInv.timeAdjustment = 0
        End If

        'Apply same logic for expenses, if amount is present then apply percentage amount. If not then wipe out the amount.
        If objInv.expenseAdjustment <> 0 And objInv.expenseTotal > 0 Then
            If objInv.adjustmentBy = "%" Then
                objInv.expenseAdjustment = (objInv.expenseTotal * objInv.expenseAdjustment) / 100
            End If
        Else
            'Wipe out the expense adjustment if expenseTotal is 0 (no applicable amounts to adjust)
            objInv.expenseAdjustment = 0
        End If

        'Apply same logic for totals, if amount is present then apply percentage amount. If not then wipe out the amount.
        If objInv.totalAdjustment <> 0 And objInv.total > 0 Then
            'Take the existing total adjustment variable and divide it by the total total
            'Can't use objInv.total because subtotal is the variable and that is only calculated in this function and is computed further down
            If objInv.adjustmentBy = "%" Then
                ' The percentage base is iTotal (fixed fee + time + expense), not objInv.total, so
                ' tax and interest are not adjusted. For example, iTotal 2000 and a value of -10
                ' give -200.
                objInv.totalAdjustment = (iTotal * objInv.totalAdjustment) / 100
            End If
        Else
            'Wipe out the total adjustment if total is 0 (no applicable amounts to adjust)
            objInv.totalAdjustment = 0
        End If

        'Get Subtotals of totals then apply the adjustment then calculate the tax
        If objInv.totalAdjustment <> 0 Or objInv.timeAdjustment <> 0 Or objInv.expenseAdjustment <> 0 Then

            ' Taxes and interest are stripped off to get the pre-tax subtotal that the adjustments
            ' apply to. Interest is added back unchanged at the end.
            Dim lTotal = objInv.total - objInv.tax1Total - objInv.tax2Total

            Dim newTotal As Double = lTotal - objInv.interest

            Dim evaluatedSubTotal As Double

            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                ' The time adjustment was halved above when both additionalTotal and
                ' hourlyBasicSvcTotal are positive, so it is doubled back here. For example, 100
                ' is stored as 50 on the invoice, but the full 100 still reaches the subtotal.
                evaluatedSubTotal = newTotal + objInv.totalAdjustment + (objInv.timeAdjustment * 2) + objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                evaluatedSubTotal = newTotal + objInv.totalAdjustment + objInv.timeAdjustment + objInv.expenseAdjustment + objInv.slipAdjustment
            End If


            ' This guards the division in the tax rescale. With a zero pre-tax subtotal both taxes
            ' are set to 0.
            If newTotal <> 0 Then
                ' Each tax is rescaled in proportion to the adjusted subtotal, so no tax rule is
                ' rerun. For example, newTotal 1000, tax1Total 80 and evaluatedSubTotal 900 give
                ' tax1Total 72.
                objInv.tax1Total = (evaluatedSubTotal * objInv.tax1Total) / newTotal
                objInv.tax2Total = (evaluatedSubTotal * objInv.tax2Total) / newTotal
            Else
                objInv.tax1Total = 0 'retains the currency format or choice, up to caller to format it
                objInv.tax2Total = 0
            End If

            objInv.total = evaluatedSubTotal + objInv.tax1Total + objInv.tax2Total + objInv.interest
        End If

        ' The total goes through Decimal so it rounds to 2 places away from zero, where Math.Round
        ' on a Double would use banker's rounding. For example, 10.125 becomes 10.13.
        Dim rndTotal = Decimal.Round(CDec(objInv.total), 2, MidpointRounding.AwayFromZero)

        objInv.total = Convert.ToDouble(rndTotal)

        objInv.showRetainer = lb_ShowRetainer

        If objInv.showRetainer Then
            ' Payments, credits and retainer amounts are added with the sign they already carry,
            ' and refunds are subtracted. The retainer terms count only when showRetainer is set.
            objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits + objInv.creditsForInvoice + objInv.retainerFromForInvoice + objInv.retainerFrom - objInv.refunds
        Else
            objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits + objInv.creditsForInvoice - objInv.refunds
        End If

        objInv.projectBalance = objInv.balance

        ' At this point, there is a draft invoice (and a completed latest stage for every phase) AND there have been changes since the last iteration

        '*******************************************
        If completeNewInvoiceRecord(ls_projID, objInv, objInv.user_id) = False Then
            gf_CreateInvoice = False
            Exit Function
        End If

        'Insert Line Items
        createInvoiceLineItems(objInv)

        setTransactionsOnInvoice(objInv.ol_client_id, ls_projID, objInv.invoice_id)

        pInvNo = objInv.invoice_number

        If pPreview Then
            gf_PreviewInvoice(objInv.invoice_number, False, "")
        End If

        gf_CreateInvoice = 0
    End Function

    Private Shared Function getBasicServices(ByVal objInv As Invoice, ByVal pApprovalReq As Boolean) As Boolean
        Dim sSQL As String
        Dim dt As New DataTable
        Dim fields As New System.Collections.ArrayList
        Dim TimeExpense As New Time_Expense
        ' Selects complete, approved or no-charge time slips with charge_status_id 1 and
        ' slip_type_id 1, on phases not flagged hourly. Values are concatenated into the SQL text.
        sSQL = "SELECT TE.time_expense_id" &
            " FROM time_expense TE, [user_table] U, contact C" &
            " WHERE TE.ol_client_id = " & objInv.ol_client_id &
            " AND TE.project_id = '" & objInv.project_id.ToString & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') AND TE.charge_status_id = 1 AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id" &
            " AND TE.phase_id IN" &
            " (SELECT DISTINCT PP.project_phase_id" &
            " FROM project_phase PP WHERE  PP.project_id = '" & objInv.project_id.ToString & "'" &
            " AND PP.ol_client_id = " & objInv.ol_client_id & " AND (PP.flag_hourly_fee IS NULL OR PP.flag_hourly_fee = 0))"

        If pApprovalReq Then
            sSQL = sSQL & " AND TE.flag_approved = 1 "
        End If

        ' A date range is used only when both cutoffs parse as dates. Otherwise only the end
        ' cutoff limits the slips.
        If IsDate(gf_GetMeDate(objInv.cutOffStart)) And IsDate(gf_GetMeDate(objInv.cutOffEnd)) Then
            sSQL = sSQL & " AND TE.slip_date >= '" & Replace(objInv.cutOffStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(objInv.cutOffEnd, "'", "''") & "' "
        Else
            sSQL = sSQL & " AND TE.slip_date <= '" & Replace(objInv.cutOffEnd, "'", "''") & "' "
        End If

        sSQL = sSQL & "ORDER BY TE.phase_id asc, TE.job_code_id asc"


        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        If dt IsNot Nothing Then

            ' One Time_Expense object is reused for every row. Each slip's invoiced_amount is
            ' reset to 0 and saved.
            For R As Integer = 0 To dt.Rows.Count - 1
                TimeExpense.invoiced_amount = 0
                fields.Add("invoiced_amount")

                TimeExpense.time_expense_id = dt.Rows(R)("time_expense_id")
                fields.Add("time_expense_id")
                TimeExpense.CreateUpdateTimeExpense(True, False)
                ' Builds a list of quoted ids, each followed by ", ". It appends to whatever
                ' timeSQLQuery already holds.
                objInv.timeSQLQuery &= "'"
                objInv.timeSQLQuery &= TimeExpense.time_expense_id.ToString
                objInv.timeSQLQuery &= "'"
                objInv.timeSQLQuery &= ", "
            Next
        End If
        If objInv.timeSQLQuery <> "" Then
            ' Cutting at the last comma drops the trailing ", ". For example, "'a', 'b', " becomes
            ' "'a', 'b'".
            objInv.timeSQLQuery = objInv.timeSQLQuery.Remove(objInv.timeSQLQuery.LastIndexOf(","))
        Else
            objInv.timeSQLQuery = "NULL"
        End If
        Return True
    End Function


    Private Shared Function calculateFixedFeeTax(ByRef objinv As Invoice) As Boolean
        ' Invoices record fixedFeeTax1 and fixedFeeTax2 (calculateFixedFeeTax)

        If objinv.projectTaxModel = "flat_rate" Then
            ' Tax rates are multiplied directly, so they are fractions. For example, a total of
            ' 1000 at 0.05 gives 50.
            objinv.fixedFeeTax1 = objinv.fixedFeeTotal * objinv.projectTaxRate1
            objinv.fixedFeeTax2 = 0

        ElseIf objinv.projectTaxModel = "two_rates" Then
            objinv.fixedFeeTax1 = objinv.fixedFeeTotal * objinv.projectTaxRate1
            objinv.fixedFeeTax2 = objinv.fixedFeeTotal * objinv.projectTaxRate2

        Else 'objinv.projectTaxModel = "no_tax" 
            objinv.fixedFeeTax1 = 0
            objinv.fixedFeeTax2 = 0
        End If

        objinv.fixedFeeTotal_withTax = CDbl(objinv.fixedFeeTotal) + CDbl(objinv.fixedFeeTax1) + CDbl(objinv.fixedFeeTax2)

        Return True
    End Function

    Public Sub UpdateTimeExpense(ByVal TimeExpense As Time_Expense, ByVal fields As ArrayList)
        TimeExpense.CreateUpdateTimeExpense(True)
    End Sub


End Class

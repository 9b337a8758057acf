' Builds a draft invoice for one project and stores it. gf_CreateInvoice first runs gate checks
' and returns a numeric code if one fails. Otherwise it fills the Invoice object in stages: fixed
' fees, hourly basic services, additional time, expenses, then payments, retainers, credits,
' refunds and tax, then adjustments, rounding and balances. It then saves the record, line items
' and transactions. The shared iTotal and dtBillDefaults are written during the build.
' getBasicServices gathers eligible time slips into a quoted id list, and calculateFixedFeeTax
' applies the project tax model to the fixed-fee total.
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Partial Public Class Invoice

    ''' <summary>
    ''' Returns 1 when a draft already exists, 4, 5, 6 or 7 when a gate check fails, and 0 on
    ''' success. The slip and template gates run only when lb_FromProject is True and pPermitted is
    ''' False. pInvNo receives the draft number only on the success path.
    ''' </summary>
    Public Shared Function gf_CreateInvoice(lb_FromProject As Boolean,
                                            objInv As Invoice,
                                            bCutOffStart As Boolean,
                                            lb_ShowRetainer As Boolean,
                                            ls_TextonTop As String,
                                            Optional ByRef pInvNo As String = "",
                                            Optional pPermitted As Boolean = False,
                                            Optional pPreview As Boolean = True)
        ' The project id is kept as a string for the helper queries and parsed back into a Guid
        ' when the invoice fields are set.
        Dim ProjectId As String = objInv.project_id.ToString

        ' iTotal is not declared in this method, so it keeps its value between calls. It is reset
        ' here before being set to the pre-tax sum that percent total adjustments use.
        iTotal = 0
        Dim approvalRequired As Boolean
        ' Read once and reused: it decides whether the unapproved check runs, and it is passed to
        ' the slip fetchers.
        approvalRequired = fnSlipApprovalRequird(ProjectId)

        ' A count above zero stops the method before any field of objInv has been changed.
        If HasDraftInvoice(ProjectId, "1") > 0 Then

            Return 1

        Else

            ' Checks run in a fixed order, so only the first failing condition decides the code
            ' returned.
            If lb_FromProject And Not pPermitted Then

                '***** check if time and expense slips incomplete
                If (checkSlipsIncomplete(ProjectId, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0) Then
                    Return 4
                End If

                '***** ----------------------------------------------------------------------------
                '* check if project time and expense slips completed, approved if required, and 
                '* have charge status "Bill" or "No Charge" (billable) before creating the invoice
                '* parameters: project_id, time expense type (1 if time, 2 if expense) and the cut-off dates
                '* returns 1 for a draft invoice, 4 for incomplete slips, 5 for unapproved slips, 6 for slips on hold
                If (approvalRequired = True) Then
                    '* *************************

                    If checkSlipsUnapproved(ProjectId, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                        Return 5
                    End If
                End If
                ' Unlike the approval check, the on-hold check runs whether or not approval is
                ' required.
                If checkSlipsOnHold(ProjectId, "1", bCutOffStart, objInv.cutOffStart, objInv.cutOffEnd) > 0 Then
                    Return 6
                End If
                '* *************************

                '* Check if a template has been selected - 2012.09.20
                If fnCheckForInvTemplate("1", ProjectId) <= 0 Then
                    Return 7
                End If

            End If

            ' Each call gives a new invoice id, so line items and transactions created later are
            ' tied to this draft only.
            objInv.invoice_id = Guid.NewGuid
            objInv.project_id = Guid.Parse(ProjectId)

            objInv.numberPrevious = getLastInvoiceNumber(ProjectId)

            ' Draft numbers are wrapped in angle brackets, so a counter value of 57 becomes
            ' "<57>". The loop keeps drawing new counter values until one is not already in use.
            objInv.invoice_number = "<" & gf_AutoIncrement(Current.Session, "DRAFT") & ">"
            If fp_checkInvoiceNumberInUse(objInv.invoice_number) Then
                Do While fp_checkInvoiceNumberInUse(objInv.invoice_number)
                    objInv.invoice_number = "<" & gf_AutoIncrement(Current.Session, "DRAFT") & ">"
                Loop
            End If

            ' Totals and adjustments start at zero because the stages below add to them or read
            ' them.
            objInv.timeTotal = 0
            objInv.expenseTotal = 0 '* defaults
            objInv.total = 0
            objInv.slipAdjustment = 0
            objInv.slipAdjustmentBasic = 0
            objInv.slipAdjustmentAdditional = 0
            objInv.timeAdjustment = 0
            objInv.expenseAdjustment = 0
            objInv.showTimeAdj = "0"

            ' showFeeCalc stays True only if it was already True and the method is Percent of
            ' Construction or Unit Cost. For example, a Stipulated Sum invoice with showFeeCalc
            ' True ends with False.
            If (objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") And objInv.showFeeCalc Then
                objInv.showFeeCalc = True
            Else
                objInv.showFeeCalc = False
            End If

            ' dtBillDefaults is shared state. The project's payment terms replace the value on
            ' objInv only when they are non-empty.
            dtBillDefaults = project_bill.gf_GetProjectTaxDetail(objInv.project_id)
            If dtBillDefaults.Rows.Count > 0 Then
                If dtBillDefaults.Rows(0)("payment_terms").ToString <> "" Then
                    objInv.payment_terms = dtBillDefaults.Rows(0)("payment_terms")
                End If
            End If

            ' For the three fixed-fee methods, the hourly basic pipeline runs here for the hourly
            ' phases. It can run again in the timeShow block below. The order is: draft status,
            ' no-charge, adjustment, cap, tax, total, then tax on that total.
            If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then


                getFixedFees(objInv, ProjectId, objInv.ol_client_id)

                If objInv.flag_show_basic = 1 Then
                    getBasicSer_FixFee_HourlyPhases(ProjectId, objInv.ol_client_id, approvalRequired, objInv.cutOffStart, objInv.cutOffEnd, objInv)
                End If
                ' An empty or Nothing list becomes the literal text NULL, the same marker
                ' getBasicServices writes when it finds no slips.
                If If(objInv.hourlyBasicSvcSQLQuery, "") = String.Empty Then objInv.hourlyBasicSvcSQLQuery = "NULL"
                setDraftStatus_time_expense(objInv, "Time", "Basic")
                applyNoCharge(objInv, "Time", "Basic", False)
                applyAdjustment(objInv, "Time", "Basic")
                applyHourlyBasicSvcCap(objInv.ol_client_id, ProjectId, objInv)
                applyTax_time(objInv, "Basic")
                calculateHourlyBasicSvcTotal(objInv)
                calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)
            Else
                ' Non-fixed-fee methods zero every fixed-fee field, so the invoice sums below add
                ' zero for fixed fees.
                objInv.fixedFeeSQLQuery = Nothing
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

            '// Note - When a Stipulated Svc invoice is created, hourly + reimbursable exp svcs are always invoiced with T&E svcs. In a StpSum invoice, they are included in HB.
            '//     - When a Hourly invoice is created, reimbursable exp svcs are always invoiced with T&E svcs. Hourly svcs are invoiced with T&E svcs only if they need to be invoiced (Rev.0816)
            '*****  Hourly basic services
            If objInv.timeShow Then
                ' Fixed-fee methods fetch hourly basic services with getHourlyBasicSrvcs; Hourly
                ' Rate and DSE/DPE use the _hourly variant.
                If objInv.flag_show_basic = 1 Then
                    If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                        getHourlyBasicSrvcs(ProjectId, objInv.ol_client_id, approvalRequired, objInv.cutOffStart, objInv.cutOffEnd, objInv)
                    Else
                        getHourlyBasicSrvcs_hourly(ProjectId, objInv.ol_client_id, approvalRequired, objInv.cutOffStart, objInv.cutOffEnd, objInv)
                    End If
                End If
                If If(objInv.hourlyBasicSvcSQLQuery, "") = String.Empty Then objInv.hourlyBasicSvcSQLQuery = "NULL"
                setDraftStatus_time_expense(objInv, "Time", "Basic")
                If objInv.invoice_method = "Multiple of DSE/DPE" Then applyDseDpeRate(objInv, "Basic")
                If objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost" Then
                    ' The final argument of applyNoCharge is True only for the fixed-fee methods
                    ' here; every other call passes False.
                    applyNoCharge(objInv, "Time", "Basic", True)
                Else
                    applyNoCharge(objInv, "Time", "Basic", False)
                End If
                applyAdjustment(objInv, "Time", "Basic")
                applyHourlyBasicSvcCap(objInv.ol_client_id, ProjectId, objInv)
                ' The total time cap applies only to Hourly Rate and DSE/DPE invoices with cap = 1
                ' and a positive capAmount. It runs after the basic service cap and before tax.
                If (objInv.invoice_method = "Hourly Rate" Or objInv.invoice_method = "Multiple of DSE/DPE") And objInv.cap = 1 And objInv.capAmount > 0 Then applyTotalTimeCap(objInv.ol_client_id, ProjectId, objInv)
                applyTax_time(objInv, "Basic")
                calculateHourlyBasicSvcTotal(objInv)
                calculateHourlyBasicSvcTax(objInv, objInv.adjustmentMethod, objInv.adjustmentApplyTo, objInv.adjustmentValue)
            ElseIf Not (objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction" Or objInv.invoice_method = "Unit Cost") Then
                ' Reached when time is hidden and the method is not fixed-fee. The Else of the
                ' next timeShow block also runs in that case and then replaces this empty string
                ' with NULL.
                objInv.hourlyBasicSvcSQLQuery = ""
                objInv.hourlyBasicSvcTax1 = 0
                objInv.hourlyBasicSvcTax2 = 0
                objInv.hourlyBasicSvcTaxTotal = 0
                objInv.hourlyBasicSvcTotal = 0
                objInv.hourlyBasicSvcTotal_withTax = 0
            End If

            '*****  additional services
            If objInv.timeShow Then
                ' Additional service slips are fetched only when flag_show_additional is 1; the
                ' rest of the pipeline still runs on whatever list is present.
                If objInv.flag_show_additional = 1 Then getUnbilledTimeSlips(ProjectId, objInv, objInv.ol_client_id, approvalRequired, True)
                If If(objInv.timeSQLQuery, "") = String.Empty Then objInv.timeSQLQuery = "NULL"

                If objInv.invoice_method = "Multiple of DSE/DPE" Then applyDseDpeRate(objInv, "Time")
                applyNoCharge(objInv, "Time", "Time", False)
                applyAdjustment(objInv, "Time", "Time")
                applyTax_time(objInv, "Time")
                getTotal_time(objInv)
                ' Because And binds tighter than Or, this reduces to adjustmentApplyTo = 0 and
                ' adjustmentMethod = 2, for any method. With value 10, timeAdjustment becomes 10,
                ' and it is turned into a percent amount later if adjustmentBy is %.
                If ((objInv.invoice_method <> "Multiple of DSE/DPE") And (objInv.invoice_method <> "Hourly Rate") And objInv.adjustmentApplyTo = 0 Or
                    ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And objInv.adjustmentApplyTo = 0)) And
                    objInv.adjustmentMethod = 2 Then
                    objInv.timeAdjustment = objInv.adjustmentValue
                Else
                    objInv.timeAdjustment = 0
                End If
                ' In this stage, draft status is set after the totals; for basic services it is
                ' set first.
                setDraftStatus_time_expense(objInv, "Time", "Time")

            Else
                ' This runs instead of the hourly basic else branch above, since both test
                ' timeShow. When time is hidden, the list is left as NULL rather than empty; the
                ' fixed-fee methods keep the basic services of their hourly phases, billed above.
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

            '*****  expense slips
            If objInv.expenseShow Then
                ' Expense order: fetch, draft status, no-charge, non-reimbursable flags, markup,
                ' tax, total.
                getUnbilledExpenseSlips(objInv, objInv.cutOffStart, objInv.cutOffEnd)
                If If(objInv.expenseSQLQuery, "") = String.Empty Then objInv.expenseSQLQuery = "NULL"
                setDraftStatus_time_expense(objInv, "Expense", "")
                applyNoCharge(objInv, "Expense", "", False)
                setNonReimbExpenses(objInv)
                applyExpMarkup(objInv)
                applyTax_expense(objInv)
                getTotal_expense(objInv)

                ' This reduces to adjustmentApplyTo = 1; the inner test then keeps adjustmentValue
                ' only when adjustmentMethod is 2, otherwise zero.
                If (objInv.invoice_method <> "Multiple of DSE/DPE") And (objInv.invoice_method <> "Hourly Rate") And objInv.adjustmentApplyTo = 1 Or
                    ((objInv.invoice_method = "Multiple of DSE/DPE" Or objInv.invoice_method = "Hourly Rate") And
                        objInv.adjustmentMethod = 2 And objInv.adjustmentApplyTo = 1) Then
                    If objInv.adjustmentMethod = 2 Then
                        objInv.expenseAdjustment = objInv.adjustmentValue
                    Else
                        objInv.expenseAdjustment = 0
                    End If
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
            ' Interest, payments, retainers, credits and refunds are computed after the slip
            ' totals. calculateTax comes last in this group.
            calculatePastDueInterest(objInv)

            calculatePayments(objInv)

            calculateRetainer_to(objInv)

            calculateRetainer_from(objInv)

            calculateRetainerRefund(objInv)

            calculateRetainerBalance(objInv)

            calculateCredits(objInv)

            calculateRefunds(objInv)

            calculateTax(objInv)

            objInv.dueDate = ff_CalcDueDate(objInv)

            If (objInv.adjustmentMethod = 2 And ((objInv.invoice_method = "Stipulated Sum" Or objInv.invoice_method = "Percent of Construction") And
                                                    objInv.adjustmentApplyTo = 2)) Or
                    ((objInv.invoice_method <> "Stipulated Sum" Or objInv.invoice_method <> "Percent of Construction") And objInv.adjustmentMethod = 2 And
                          objInv.adjustmentApplyTo = 2) Or
                    (objInv.invoice_method = "Unit Cost" And objInv.adjustmentApplyTo = 2) Then
                ' This holds the raw adjustment value; it becomes an amount below when
                ' adjustmentBy is %.
                objInv.totalAdjustment = objInv.adjustmentValue
            Else
                objInv.totalAdjustment = 0
            End If

            objInv.previousBalance = calculatePreviousBalance(objInv.ol_client_id, objInv.project_id.ToString)

            objInv.invoiceBalanceDue = ls_TextonTop

            ' A missing interest value is set to zero, so the total and the pre-tax base below get
            ' a zero interest term.
            If objInv.interest Is Nothing Then
                objInv.interest = 0
            End If

            ' Pre-tax, pre-interest base for a percent total adjustment. For example, 1000 + 500 +
            ' 200 = 1700, and a 10% adjustment gives 170.
            iTotal = (objInv.fixedFeeTotal + objInv.timeTotal + objInv.expenseTotal)

            objInv.total = objInv.fixedFeeTotal + objInv.timeTotal + objInv.expenseTotal +
                objInv.taxTotal + objInv.interest

            ' With both additional and basic hourly totals present, the time adjustment is halved
            ' here and doubled again when the adjusted total is built. For example, a flat 100
            ' becomes 50 and adds back 100; 10% becomes 5%, and twice that equals 10% of
            ' timeTotal.
            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                objInv.timeAdjustment = objInv.timeAdjustment / 2
            End If

            ' Each adjustment is kept only when its base is positive. With %, the stored value is
            ' read as a percentage of the base; otherwise it is used as an amount.
            If objInv.timeAdjustment <> 0 And objInv.timeTotal > 0 Then
                If objInv.adjustmentBy = "%" Then
                    objInv.timeAdjustment = objInv.timeTotal * objInv.timeAdjustment / 100
                End If
            Else
                objInv.timeAdjustment = 0
            End If

            If objInv.expenseAdjustment <> 0 And objInv.expenseTotal > 0 Then
                If objInv.adjustmentBy = "%" Then
                    objInv.expenseAdjustment = objInv.expenseTotal * objInv.expenseAdjustment / 100
                End If
            Else
                objInv.expenseAdjustment = 0
            End If

            If objInv.totalAdjustment <> 0 And objInv.total > 0 Then
                If objInv.adjustmentBy = "%" Then
                    objInv.totalAdjustment = iTotal * objInv.totalAdjustment / 100
                End If
            Else
                objInv.totalAdjustment = 0
            End If

            If objInv.totalAdjustment <> 0 Or objInv.timeAdjustment <> 0 Or objInv.expenseAdjustment <> 0 Then
                Dim itot As Double
                Dim adjustedTotal As Double
                ' Base without taxes and interest; the adjustments are added to it and the taxes
                ' are rescaled against it.
                itot = (objInv.total - objInv.tax1Total - objInv.tax2Total) - objInv.interest

                If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                    adjustedTotal = itot + objInv.totalAdjustment + (objInv.timeAdjustment * 2) +
                            objInv.expenseAdjustment + objInv.slipAdjustment
                Else
                    adjustedTotal = itot + objInv.totalAdjustment + objInv.timeAdjustment +
                            objInv.expenseAdjustment + objInv.slipAdjustment
                End If

                Dim taxMethod As String
                ' The tax method is read straight from project_bill on the session connection.
                taxMethod = gf_ExecuteQueryScalar("select tax_method from project_bill where project_id = '" & objInv.project_id.ToString & "'",
                                CType(Current.Session("cnGlobal"), SqlConnection))
                ' For other tax methods, each tax is scaled in proportion to the new base. For
                ' example, itot 1000, tax1 50 and adjusted 900 give tax1 45. A zero itot sets both
                ' taxes to zero instead of dividing. no_tax and slip_specific leave the taxes as
                ' already computed.
                If taxMethod <> "no_tax" And taxMethod <> "slip_specific" Then
                    If itot <> 0 Then
                        objInv.tax1Total = adjustedTotal * objInv.tax1Total / itot
                        objInv.tax2Total = adjustedTotal * objInv.tax2Total / itot
                    Else
                        objInv.tax1Total = 0
                        objInv.tax2Total = 0
                    End If
                End If
                objInv.total = adjustedTotal + objInv.tax1Total + objInv.tax2Total + objInv.interest
            End If

            ' Rounds to cents with halves away from zero, so 12.345 becomes 12.35 and -12.345
            ' becomes -12.35.
            objInv.total = Convert.ToDouble(Decimal.Round(objInv.total, 2, MidpointRounding.AwayFromZero))

            objInv.showRetainer = lb_ShowRetainer
            ' Showing the retainer adds both retainerFromForInvoice and retainerFrom to the
            ' balance. Payments and credits are added as stored, and refunds are subtracted.
            If objInv.showRetainer Then
                objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits +
                    objInv.creditsForInvoice + objInv.retainerFromForInvoice +
                    objInv.retainerFrom - objInv.refunds
            Else
                objInv.balance = objInv.previousBalance + objInv.total + objInv.payments + objInv.credits +
                    objInv.creditsForInvoice - objInv.refunds
            End If
            objInv.projectBalance = objInv.balance

            ' The invoice record is written before line items and transaction links. If it fails,
            ' the method stops and neither of those is created.
            If Not completeNewInvoiceRecord(ProjectId, objInv, objInv.user_id.Value) Then
                Return False
            End If

            createInvoiceLineItems(objInv)
            ' Existing transactions are tied to the new invoice_id only after its record and line
            ' items exist.
            setTransactionsOnInvoice(objInv.ol_client_id, ProjectId, objInv.invoice_id)

            pInvNo = objInv.invoice_number
            ' Preview runs by default; callers pass False to skip it.
            If pPreview Then gf_PreviewInvoice(objInv.invoice_number, False, "", False, False)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Selects the project's time slips (slip_type_id 1, charge_status_id 1) that are complete,
    ''' approved or no-charge, on phases that are not flagged hourly-fee, within the cut-off. It
    ''' resets each slip's invoiced amount to zero and appends its quoted id to timeSQLQuery. It
    ''' always returns True.
    ''' </summary>
    Private Shared Function getBasicServices(objInv As Invoice, pApprovalReq As Boolean) As Boolean
        Dim str As String
        Dim dt As New DataTable
        Dim changedFields As New ArrayList
        ' One Time_Expense object is reused for every row, and only its id and invoiced_amount are
        ' set before each save.
        Dim objSlip As New Time_Expense

        str = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C WHERE TE.ol_client_id = " &
                objInv.ol_client_id & " AND TE.project_id = '" & objInv.project_id.ToString & "' AND " &
                "(TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' " &
                    "OR TE.completion_image LIKE '%nocharge%') AND TE.charge_status_id = 1 AND " &
                "TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND " &
                "TE.user_id = U.user_id AND " &
                "TE.phase_id IN " &
                    "(SELECT DISTINCT PP.project_phase_id " &
                        "FROM project_phase PP " &
                        "WHERE  PP.project_id = '" & objInv.project_id.ToString & "' AND " &
                            "PP.ol_client_id = " & objInv.ol_client_id & " AND " &
                            "(PP.flag_hourly_fee IS NULL OR PP.flag_hourly_fee = 0))"
        ' When approval is required, only approved slips qualify.
        If pApprovalReq Then str = str & " AND TE.flag_approved = 1 "
        ' Both cut-off dates valid gives a date range; otherwise only the end date bounds the
        ' slips.
        If IsDate(gf_GetMeDate(objInv.cutOffStart)) And IsDate(gf_GetMeDate(objInv.cutOffEnd)) Then
            str = str & " AND TE.slip_date >= '" & Replace(objInv.cutOffStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(objInv.cutOffEnd, "'", "''") & "' "
        Else
            str = str & " AND TE.slip_date <= '" & Replace(objInv.cutOffEnd, "'", "''") & "' "
        End If
        str = str & "ORDER BY TE.phase_id asc, TE.job_code_id asc"

        dt = gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), str)
        If Not (dt Is Nothing) Then
            For i As Integer = 0 To dt.Rows.Count - 1
                objSlip.invoiced_amount = 0
                changedFields.Add("invoiced_amount")
                objSlip.time_expense_id = dt.Rows(i)("time_expense_id")
                changedFields.Add("time_expense_id")

                ' Each slip is saved with invoiced_amount 0 before its id is added to the list.
                objSlip.CreateUpdateTimeExpense(True, False)

                ' Ids are appended to any existing text in timeSQLQuery, each quoted and followed
                ' by ", ".
                objInv.timeSQLQuery = objInv.timeSQLQuery & "'" & objSlip.time_expense_id.ToString & "'"
                objInv.timeSQLQuery = objInv.timeSQLQuery & ", "
            Next
        End If
        If objInv.timeSQLQuery <> "" Then
            ' Cuts from the last comma onward, so "'a', 'b', " becomes "'a', 'b'".
            objInv.timeSQLQuery = objInv.timeSQLQuery.Remove(objInv.timeSQLQuery.LastIndexOf(","))
        Else
            ' With no slips, the list becomes the text NULL instead of an empty string.
            objInv.timeSQLQuery = "NULL"
        End If

        Return True
    End Function

    ''' <summary>
    ''' flat_rate uses only rate 1, two_rates applies both rates to the same fixed-fee total, and
    ''' any other model gives no tax. Rates are plain multipliers, so a total of 1000 with 0.05 and
    ''' 0.08 gives 50 and 80.
    ''' </summary>
    Private Shared Function calculateFixedFeeTax(ByRef objinv As Invoice) As Boolean

        If objinv.projectTaxModel = "flat_rate" Then
            objinv.fixedFeeTax1 = objinv.fixedFeeTotal * objinv.projectTaxRate1
            objinv.fixedFeeTax2 = 0
        ElseIf objinv.projectTaxModel = "two_rates" Then
            objinv.fixedFeeTax1 = objinv.fixedFeeTotal * objinv.projectTaxRate1
            objinv.fixedFeeTax2 = objinv.fixedFeeTotal * objinv.projectTaxRate2
        Else
            objinv.fixedFeeTax1 = 0
            objinv.fixedFeeTax2 = 0
        End If

        ' For example, 1000 + 50 + 80 gives a with-tax total of 1130.
        objinv.fixedFeeTotal_withTax = CDbl(objinv.fixedFeeTotal) + CDbl(objinv.fixedFeeTax1) + CDbl(objinv.fixedFeeTax2)

        Return True
    End Function

End Class

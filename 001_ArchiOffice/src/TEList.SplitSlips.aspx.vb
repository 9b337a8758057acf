' Splits one time or expense slip into up to three slips by hours, one for each charge status 1, 0
' and -1, and then rebuilds the amounts of the invoice the slip belongs to. The original row keeps
' the part named by the action and is repriced in SQL. The other two parts are saved as copies
' loaded from it, and the original row is deleted if its own part is 0. Once the slip rows are
' settled, the invoice total moves by the change in the status-1 slip's invoiced amount. Expense
' markup, adjustments, taxes, cap amounts, expense amount, line items and balances are then
' recomputed in that order, each step reading values the earlier ones wrote. Last, the grid rows
' of the same invoice are walked to rebuild the stored total adjustment, and the page grid is
' rebound whether or not the split succeeded.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class TEList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' arrParams holds the slip id, the action (1, 0 or -1, the charge status the original row
    ''' keeps) and three hour values for the parts with status 1, 0 and -1, in that order. Every
    ''' invoice step reuses lsTEID and lsInvoiceID. So lsTEID is moved between the original row and
    ''' its copies, and put back from arrParams(0) wherever a later step needs the original again.
    ''' </summary>
    Private Sub fp_SplitSlips(ByVal arrParams As Array)
        Dim lsTEID As String
        Dim lsInvoiceID As String
        Dim llOldstatus As Integer
        Dim llNewStatus As Integer
        Dim lcTotalHours As Decimal
        Dim lcInvalue1 As Decimal
        Dim lcInvalue2 As Decimal
        Dim lcInvalue3 As Decimal
        Dim lcSlipAmount As Double
        Dim lcSlipInvoicedAmount As Double
        Dim lcInvoiceAmount As Double
        Dim llNewInvoiceStatus As Double
        Dim lnTotalhours As Double
        Dim llInvoiceStatus As Integer
        Dim llAMTSrc As Integer
        Dim lnTotal As Double
        Dim lsInvoiceMethod As String
        Dim llChargeStatus As Integer
        Dim dt As New DataTable
        Dim llCap As Integer
        Dim llSourceType As Integer
        Dim llMarkUpBy As Integer
        Dim llExpenseMarkupBy As Integer
        Dim lcMarkupAmount As Double
        Dim lcMarkup As Double
        Dim llAdjustmentType As Integer
        Dim lcAdjustment As Double
        Dim llAdjustmentApplyTo As Integer
        Dim lcTotalApplicableFees As Double
        Dim lcAdjustmentAmount As Double

        Dim llChargeStatusCurrent As Integer
        Dim llChargeStatusSplit As Integer
        Dim llApplyTo As Integer
        Dim lcTotal As Double
        Dim lcTotalOriginal As Double

        Dim llFlagTax1 As Integer
        Dim llFlagTax2 As Integer
        Dim llCapCurrent As Integer
        Dim llCapSplit As Integer
        Dim llEnterprise As Integer
        Dim llReimbursable As Integer
        Dim lcFees As Double

        Dim lcAdjustAmountChanged As Decimal

        Dim lnAction As Integer
        lsTEID = arrParams(0)
        ' These conversions run before the Try. A non-numeric action or hour value therefore
        ' throws out of the method without the alert, the grid rebind or the session cleanup in
        ' Finally. A blank hour value leaves its part at 0.
        lnAction = Convert.ToInt32(arrParams(1))
        If Not String.IsNullOrEmpty(arrParams(2)) Then lcInvalue1 = Convert.ToDecimal(arrParams(2))
        If Not String.IsNullOrEmpty(arrParams(3)) Then lcInvalue2 = Convert.ToDecimal(arrParams(3))
        If Not String.IsNullOrEmpty(arrParams(4)) Then lcInvalue3 = Convert.ToDecimal(arrParams(4))

        ' The original slip is rewritten with the hours of the part named by the action. A blank
        ' value for that part gives 0 hours, as above. Any other action leaves the hours at 0.
        If lnAction = 1 Then
            lcTotalHours = lcInvalue1 '  txtInreview.Value 
        ElseIf lnAction = 0 Then
            lcTotalHours = lcInvalue2 'txtIndraft.Value 
        ElseIf lnAction = -1 Then
            lcTotalHours = lcInvalue3  ' txtHold.Value
        End If

        Try
            ' Throws on a malformed slip id, which sends control to the Catch alert and then to
            ' the rebind in Finally, before any row is read or changed.
            Guid.Parse(lsTEID)

            Dim lcRateAmount As Double

            Dim lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & lsTEID & "'"
            lcSlipAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            ' lcSlipAmount is the slip's invoiced amount before the split, and it is later
            ' subtracted from the invoice. lcFees keeps a copy so that lcSlipAmount can be
            ' restored after the markup and adjustment steps reuse it.
            lcFees = lcSlipAmount
            If lnAction = 1 Then
                lsSql = "select isnull(total_with_tax,0) from time_expense where time_expense_id = '" & lsTEID & "'"
                lcRateAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            End If

            lsSql = "select invoice_id from time_expense where time_expense_id = '" & lsTEID & "'"
            ' The invoice id and its current amount are read before anything changes.
            ' lcInvoiceAmount is the old total that the balance updates at the end take back out.
            lsInvoiceID = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            lsSql = "select isnull(invoice_amount,0) from invoice where invoice_id = '" & lsInvoiceID & "'"
            lcInvoiceAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            'Update the time_Expense with hours 
            lsSql = "update time_expense set hours = '" & lcTotalHours & "'  where time_expense_id = '" & lsTEID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            ' Rate type 1 prices by hours and rate type 2 keeps bill_rate as a flat total: 3 hours
            ' at a bill rate of 100 gives 300 under type 1 and 100 under type 2. Any other rate
            ' type gets NULL, since the CASE has no ELSE. Hours must be written before this and
            ' total before the next two updates, which read it.
            lsSql = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END  where time_expense_id = '" & lsTEID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            ' NO_TAX or a NULL tax_method copies total, TWO_RATES adds both rates as fractions of
            ' total, and any other method adds only tax1. With total 300, tax1 0.05 and tax2 0.08,
            ' TWO_RATES gives 300 + 15 + 24 = 339.
            lsSql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total " &
                "WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END  where time_expense_id = '" & lsTEID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            ' Status 1 is billed at total and status 0 at 0. For any other status, such as -1, the
            ' CASE yields NULL, which the later reads turn into 0 with isnull.
            lsSql = "Update time_expense Set invoiced_amount = CASE charge_status_id WHEN 1 THEN total WHEN 0 THEN 0 END where time_expense_id = '" & lsTEID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)


            ' Static locals keep their object across calls on the same page instance, but both are
            ' replaced from the database on each call before use. Each copy is read after the
            ' original was repriced, then given its own new id, fresh create and modify dates and
            ' a blank qblinkid.
            Static loTE_Original As New Time_Expense
            Static loTE_ToAdd As New Time_Expense

            loTE_Original = Time_Expense.gf_GetTimeExpenseObject(Guid.Parse(lsTEID))
            loTE_Original.time_expense_id = Guid.NewGuid
            loTE_Original.modify_date = DateTime.Now
            loTE_Original.create_date = DateTime.Now
            loTE_Original.qblinkid = ""
            loTE_ToAdd = Time_Expense.gf_GetTimeExpenseObject(Guid.Parse(lsTEID))
            loTE_ToAdd.time_expense_id = Guid.NewGuid
            loTE_ToAdd.modify_date = DateTime.Now
            loTE_ToAdd.create_date = DateTime.Now
            loTE_ToAdd.qblinkid = ""


            '--------------- Update Slip Amount  start
            If (lnAction = 1 And lcInvalue1 = 0) Or (lnAction = 0 And lcInvalue2 = 0) Or (lnAction = -1 And lcInvalue3 = 0) Then
                ' The original row is removed when the part for the action is 0, so no zero-hour
                ' slip stays behind. Example: action 1 with hours 0, 2 and 1 deletes the original.
                ' Because the status-0 part is above 0, lsTEID becomes loTE_Original's id, the
                ' copy that part is saved into below.
                lsSql = "Delete from time_expense  where time_expense_id = '" & lsTEID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                ' The steps below read the slip by its id, so they read the first copy saved
                ' below in place of the deleted row.
                If IIf(lnAction = 1, lcInvalue2, lcInvalue1) > 0 Then lsTEID = loTE_Original.time_expense_id.ToString Else lsTEID = loTE_ToAdd.time_expense_id.ToString
                ' Writing the id back into arrParams(0) makes the later restores of lsTEID return
                ' to this copy rather than to the deleted row.
                arrParams(0) = lsTEID
            End If

            ' Both copies are stamped with the session user. Without a user id in the session,
            ' they keep the creator values loaded from the original.
            If Session("gs_user_id") IsNot Nothing Then
                loTE_Original.created_by_id = New Guid(Session("gs_user_id").ToString())
                loTE_Original.modified_by_id = loTE_Original.created_by_id
                loTE_ToAdd.created_by_id = New Guid(Session("gs_user_id").ToString())
                loTE_ToAdd.modified_by_id = loTE_Original.created_by_id
            End If
            ' Each branch saves only parts above 0. loTE_Original takes the first of the two parts
            ' the action did not keep, and loTE_ToAdd takes the second. Action 1 saves status 0
            ' and -1, action 0 saves status 1 and -1, and action -1 saves status 1 and 0.
            If lnAction = 1 Then

                If lcInvalue2 > 0 Then
                    loTE_Original.hours = lcInvalue2
                    loTE_Original.charge_status_id = 0
                    loTE_Original.CreateUpdateTimeExpense(False, True)

                End If

                If lcInvalue3 > 0 Then
                    loTE_ToAdd.hours = lcInvalue3
                    loTE_ToAdd.charge_status_id = -1
                    loTE_ToAdd.completion_image = "../AO_Images/slip_hold.png"
                    ' A status -1 copy gets the hold image, and its invoice_id is set to
                    ' Guid.Empty. It is then no longer tied to the invoice that the sums below
                    ' filter on.
                    loTE_ToAdd.invoice_id = New Guid
                    loTE_ToAdd.CreateUpdateTimeExpense(False, True)
                End If
            ElseIf lnAction = 0 Then

                If lcInvalue1 > 0 Then
                    loTE_Original.hours = lcInvalue1
                    loTE_Original.charge_status_id = 1
                    loTE_Original.CreateUpdateTimeExpense(False, True)

                End If

                If lcInvalue3 > 0 Then
                    loTE_ToAdd.hours = lcInvalue3
                    loTE_ToAdd.charge_status_id = -1
                    loTE_ToAdd.completion_image = "../AO_Images/slip_hold.png"
                    loTE_ToAdd.invoice_id = New Guid
                    loTE_ToAdd.CreateUpdateTimeExpense(False, True)
                End If
            ElseIf lnAction = -1 Then

                If lcInvalue1 > 0 Then
                    loTE_Original.hours = lcInvalue1
                    loTE_Original.charge_status_id = 1
                    loTE_Original.CreateUpdateTimeExpense(False, True)

                End If

                If lcInvalue2 > 0 Then
                    loTE_ToAdd.hours = lcInvalue2
                    ' A status 0 copy keeps the original's invoice_id and completion image, so it
                    ' stays on the invoice with an invoiced amount of 0.
                    loTE_ToAdd.charge_status_id = 0
                    loTE_ToAdd.CreateUpdateTimeExpense(False, True)
                End If
            End If

            ' Each copy is repriced with the same three ordered SQL steps as the original. For a
            ' copy that was not saved, the id matches no row and the updates change nothing.
            lsSql = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END  where time_expense_id = '" & Convert.ToString(loTE_Original.time_expense_id) & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total " &
                        "WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END  where time_expense_id = '" & Convert.ToString(loTE_Original.time_expense_id) & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "Update time_expense Set invoiced_amount = CASE charge_status_id WHEN 1 THEN total WHEN 0 THEN 0 END where time_expense_id = '" & Convert.ToString(loTE_Original.time_expense_id) & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END  where time_expense_id = '" & Convert.ToString(loTE_ToAdd.time_expense_id) & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total " &
                        "WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END  where time_expense_id = '" & Convert.ToString(loTE_ToAdd.time_expense_id) & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "Update time_expense Set invoiced_amount = CASE charge_status_id WHEN 1 THEN total WHEN 0 THEN 0 END where time_expense_id = '" & Convert.ToString(loTE_ToAdd.time_expense_id) & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            'Update The Invoice Here
            lsSql = "update invoice set invoice_amount = invoice_amount -  " & lcSlipAmount & "  where invoice_id = '" & lsInvoiceID & "'"
            ' The invoice total moves by the difference between the old invoiced amount and the
            ' new status-1 slip's amount: the old amount is subtracted here and the amount read
            ' below is added. Example: a slip invoiced at 500 split by action 1 into 3, 2 and 0
            ' hours at a rate of 100 gives 500 out and 300 back, so the invoice drops by 200.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            ' select 0 is the fallback when no row with status 1 remains, so nothing is added
            ' back. The branches read whichever row now holds the status-1 part: lsTEID for action
            ' 1, and loTE_Original for actions 0 and -1. For action 1 after a delete, and for
            ' action 0 with no status-1 part, the row read has status 0 or -1 and adds 0.
            lsSql = "select 0"
            If lnAction = 1 Then
                lsSql = "select  isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & lsTEID & "'"
            ElseIf lnAction = 0 Then
                If lcInvalue1 > 0 Then
                    lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & loTE_Original.time_expense_id.ToString & "'"
                ElseIf lcInvalue3 > 0 Then
                    lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & loTE_ToAdd.time_expense_id.ToString & "'"
                End If
            ElseIf lnAction = -1 AndAlso lcInvalue1 > 0 Then
                lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & loTE_Original.time_expense_id.ToString & "'"
            End If

            lcSlipInvoicedAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            lsSql = "update invoice set invoice_amount = invoice_amount +  " & lcSlipInvoicedAmount & "  where invoice_id = '" & lsInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            ' All three rows come from one slip, so any surviving row gives the slip type. Listing
            ' all three ids keeps this read working when the original was deleted or a copy was
            ' not saved.
            lsSql = "select top 1 slip_type_id from time_expense where time_expense_id in ('" & lsTEID & "', '" & loTE_Original.time_expense_id.ToString & "', '" & loTE_ToAdd.time_expense_id.ToString & "')"
            llSourceType = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            ' Expense markup runs only for slip_type_id 2. For action 0 it is applied to
            ' loTE_Original, and lsTEID is restored to the original id (or its copy) afterwards.
            If llSourceType = 2 Then

                If lnAction = 0 Then
                    lsTEID = loTE_Original.time_expense_id.ToString
                End If

                lsSql = "select isnull(flag_markup,0) from time_expense  where time_expense_id = '" & lsTEID & "'"
                ' flag_markup 1 on the slip is required for any markup below; a NULL flag counts
                ' as 0.
                llMarkUpBy = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal")) 'If Markup by in Slip is Applicable or Not then Calculate Markup



                lsSql = "select isnull(expense_markup_by,-1) as expense_markup_by , isnull(expense_markup_amount,0) as expense_markup_amount from invoice_options  where invoice_id = '" & lsInvoiceID & "'"
                dt = gf_GetDataTable2(Session("cnGlobal"), lsSql)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        llExpenseMarkupBy = Convert.ToInt32(dt.Rows(0).Item("expense_markup_by"))
                        lcMarkup = Convert.ToDouble(dt.Rows(0).Item("expense_markup_amount"))
                    End If
                End If

                ' expense_markup_by 0 treats expense_markup_amount as a fraction of the slip's
                ' invoiced amount, with no division by 100: 300 with 0.1 gives 30. A value of 1
                ' adds it as a flat amount, but only when the invoiced amount is not 0. Any other
                ' value gives 0. If invoice_options has no row, both settings stay 0 and the
                ' result is 0.
                If llExpenseMarkupBy = 0 And llMarkUpBy = 1 Then
                    lcMarkupAmount = lcSlipInvoicedAmount * lcMarkup
                ElseIf llExpenseMarkupBy = 1 And llMarkUpBy = 1 And lcSlipInvoicedAmount <> 0 Then
                    lcMarkupAmount = lcMarkup
                Else
                    lcMarkupAmount = 0
                End If

                lsSql = "update time_expense set markup = '" & lcMarkupAmount & "'  where time_expense_id = '" & lsTEID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)


                ' The invoice's markup total is rebuilt as the sum over all status-1 slips on it,
                ' so it reflects the new markup whatever markup the slip carried before.
                lsSql = "update invoice set expense_markup_amount =  (select SUM(markup) from time_expense where invoice_id = '" & lsInvoiceID & "' and charge_status_id = '1' ) where invoice_id = '" & lsInvoiceID & "'  "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                lsSql = "update time_expense set invoiced_amount = invoiced_amount + '" & lcMarkupAmount & "'  where time_expense_id = '" & lsTEID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                ' The markup was just added into the slip's invoiced amount. Swapping the
                ' pre-markup amount for the re-read one therefore moves the invoice total by
                ' exactly the markup, and lcSlipAmount is then set back from lcFees.
                lcSlipAmount = lcSlipInvoicedAmount
                lsSql = "update invoice set invoice_amount = invoice_amount -  " & lcSlipAmount & "  where invoice_id = '" & lsInvoiceID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & lsTEID & "'"
                lcSlipInvoicedAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))


                lsSql = "update invoice set invoice_amount = invoice_amount +  " & lcSlipInvoicedAmount & "  where invoice_id = '" & lsInvoiceID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                lcSlipAmount = lcFees

                If lnAction = 0 Then
                    lsTEID = arrParams(0)
                End If

            End If
            '-----------------change for Adjustment Slip Wise   
            lsSql = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options  where invoice_id = '" & lsInvoiceID & "'"
            ' adjustment_type 0, also used when the value is missing, means no adjustment.
            ' adjustment_by 0 makes adjustment_amount a percentage and 1 makes it a flat amount.
            ' The missing-value default -1 matches neither, so the computed amount stays 0.
            dt = gf_GetDataTable2(Session("cnGlobal"), lsSql)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    llAdjustmentType = IIf(Convert.ToString(dt.Rows(0).Item("adjustment_type")) = "", 0, dt.Rows(0).Item("adjustment_type"))
                    lcAdjustment = Convert.ToDouble(dt.Rows(0).Item("adjustment_amount"))
                    llAdjustmentApplyTo = Convert.ToInt32(dt.Rows(0).Item("adjustment_by"))
                End If
            End If

            ' For action 0, the adjustment follows the status-1 copy if there is one, otherwise
            ' the status -1 copy.
            If lnAction = 0 Then
                If lcInvalue1 > 0 Then
                    lsTEID = loTE_Original.time_expense_id.ToString
                ElseIf lcInvalue3 > 0 Then
                    lsTEID = loTE_ToAdd.time_expense_id.ToString
                End If

            End If
            lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & lsTEID & "'"
            lcSlipInvoicedAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            If llAdjustmentType <> 0 Then
                ' Type 1 is a per-slip adjustment and applies only to slip type 1. Example:
                ' invoiced 300 with 10 by percentage adds 30, so the slip becomes 330.
                If llAdjustmentType = 1 And lcAdjustment <> 0 And llSourceType = 1 Then
                    If llAdjustmentApplyTo = 0 Then
                        lcTotalApplicableFees = lcSlipInvoicedAmount * lcAdjustment / 100  'Total * lcAdjustment
                    ElseIf llAdjustmentApplyTo = 1 Then
                        lcTotalApplicableFees = lcAdjustment
                    End If

                    lsSql = "update time_expense set invoiced_amount = invoiced_amount + '" & lcTotalApplicableFees & "'  where time_expense_id = '" & lsTEID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                ElseIf llAdjustmentType = 2 And lcAdjustment <> 0 Then
                    ' Type 2 is invoice-wide. adjustment_apply_to picks which draft status-1 slips
                    ' form the base: 0 for slip type 1, 1 for slip type 2 and 2 for all.
                    ' adjustment_by again chooses a percentage of that base or a flat amount. Only
                    ' slips whose completion_image contains slip_draft count.
                    lsSql = "select isnull(adjustment_apply_to,-1) from invoice_options  where invoice_id = '" & lsInvoiceID & "'"
                    llApplyTo = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal")) 'Apply To

                    If llApplyTo = 0 Then
                        lsSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                    ElseIf llApplyTo = 1 Then
                        lsSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                    ElseIf llApplyTo = 2 Then
                        lsSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                    End If


                    lcTotal = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

                    If llAdjustmentApplyTo = 0 Then
                        lcAdjustmentAmount = lcTotal * lcAdjustment / 100  'Total * lcAdjustment
                    ElseIf llAdjustmentApplyTo = 1 Then
                        lcAdjustmentAmount = lcAdjustment
                    End If
                End If

                ' For type 1, the invoice total is swapped from the slip's pre-adjustment amount
                ' to its adjusted one, a net change of the adjustment, and lcSlipAmount is then
                ' restored from lcFees.
                If llAdjustmentType = 1 And lcAdjustment <> 0 And llSourceType = 1 Then
                    lcSlipAmount = lcSlipInvoicedAmount
                    lsSql = "update invoice set invoice_amount = invoice_amount -  " & lcSlipAmount & "  where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                    lsSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & lsTEID & "'"
                    lcSlipInvoicedAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

                    lsSql = "update invoice set invoice_amount = invoice_amount +  " & lcSlipInvoicedAmount & "  where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                    lcSlipAmount = lcFees
                ElseIf llAdjustmentType = 2 And lcAdjustment <> 0 Then
                    ' For type 2, the invoice total is rebuilt from scratch as the sum of draft
                    ' status-1 slips plus the adjustment, and the same amount is stored as
                    ' adjust_total_charges. Example: drafts of 300 and 200 at 10 percent give 50,
                    ' so the invoice becomes 550.
                    lsSql = "update invoice set invoice_amount = (select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + '" & lcAdjustmentAmount & "' where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                    lsSql = "update invoice set adjust_total_charges = '" & lcAdjustmentAmount & "'  where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                End If

            End If


            ' Tax flags, the cap flag and the line items below are read from the original slip id
            ' (or its copy) again.
            If lnAction = 0 Then
                lsTEID = arrParams(0)
            End If

            '-----------------/change for Adjustment Slip Wise 
            'Start code with TAX 1 code 
            lsSql = "select isnull(flag_tax1,0) as flag_tax1 , isnull(flag_tax2,0) as flag_tax2  from time_expense where time_expense_id = '" & lsTEID & "'"
            ' Taxes are recalculated only when the slip carries either tax flag. Otherwise the
            ' invoice keeps its stored tax amounts and total.
            dt = gf_GetDataTable2(Session("cnGlobal"), lsSql)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    llFlagTax1 = Convert.ToInt32(dt.Rows(0).Item("flag_tax1"))
                    llFlagTax2 = Convert.ToInt32(dt.Rows(0).Item("flag_tax2"))
                End If
            End If
            If llFlagTax1 = 1 Or llFlagTax2 = 1 Then
                ' Each tax is the sum, over draft status-1 slips flagged for it, of invoiced
                ' amount times rate. A type-2 adjustment times the highest flagged rate is added,
                ' and multiplication binds before the addition. Example: flagged slips of 300 and
                ' 200 at a tax1 of 0.05 with an adjustment of 50 give 25 + 2.5 = 27.5.
                lsSql = "update invoice set tax_amount1 =  (select SUM(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax1,0) else 0  END) + " & IIf(llAdjustmentType = 2, lcAdjustmentAmount, 0) & " * MAX(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(tax1,0) else 0 END) as 'TotalTax1' from time_expense "
                lsSql = lsSql & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = '" & lsInvoiceID & "') where invoice_id = '" & lsInvoiceID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                'End Code with TAX 1 code 
                'Start code with TAX 2 code 
                lsSql = "update invoice set tax_amount2 =  (select SUM(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax2,0) else 0  END) + " & IIf(llAdjustmentType = 2, lcAdjustmentAmount, 0) & " * MAX(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(tax2,0) else 0 END) as 'TotalTax2' from time_expense "
                lsSql = lsSql & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = '" & lsInvoiceID & "') where invoice_id = '" & lsInvoiceID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                ' The invoice total is rebuilt as drafts plus the type-2 adjustment plus both
                ' taxes, using the tax amounts just written. This replaces the totals set by
                ' earlier steps, so both tax updates must run first.
                lsSql = "update invoice set invoice_amount = (select SUM(invoiced_amount) + " & IIf(llAdjustmentType = 2, lcAdjustmentAmount, 0) & " from time_expense  where invoice_id = '" & lsInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + tax_amount1 + tax_amount2 where invoice_id = '" & lsInvoiceID & "'"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
            End If
            ' flag_cap comes from the slip's job code. A NULL flag reads as -1, which matches no
            ' cap branch below.
            lsSql = "select isnull(flag_cap,-1) from time_expense inner join project_job_code on time_expense.job_code_id = project_job_code.project_job_code_id  where time_expense_id = '" & lsTEID & "'"
            llCap = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            If llSourceType = 1 Then
                If llCap = 0 Or llCap = 1 Then
                    ' cap_amount and no_cap_amount are rebuilt from slip total, not invoiced
                    ' amount, over status-1 slips of type 1, split by the job code's cap flag.
                    lsSql = "update invoice set cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id where invoice_id = '" & lsInvoiceID & "' " &
                    " and flag_cap = 1 and slip_type_id = 1 and charge_status_id = 1)  where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                    lsSql = "update invoice set no_cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id where invoice_id = '" & lsInvoiceID & "' " &
                    " and flag_cap = 0 and slip_type_id = 1  and charge_status_id = 1)  where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                End If

            End If

            If llSourceType = 2 Then
                ' When the slip's flag_reimbursable is 0, expense_amount becomes the sum of
                ' status-1 expense slips' invoiced amounts less the invoice's
                ' expense_markup_amount, since markup was added into those invoiced amounts.
                lsSql = "select isnull(flag_reimbursable,-1) from time_expense where time_expense_id = '" & lsTEID & "'"
                llEnterprise = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                If llEnterprise = 0 Then
                    lsSql = "update invoice set expense_amount = (select isnull(sum(invoiced_amount),0) from time_expense where invoice_id =  '" & lsInvoiceID & "'" &
                   " and slip_type_id = 2 and charge_status_id = 1) - expense_markup_amount from invoice where invoice_id = '" & lsInvoiceID & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)
                End If
            End If

            lsSql = "select isnull(invoice_method,'') from invoice where invoice_id = '" & lsInvoiceID & "'"
            lsInvoiceMethod = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            ' With flag_cap 0, the line item is keyed by job code. Its amount becomes the sum of
            ' status-1 uncapped slips on this invoice with the slip's job code. Slips with no
            ' matching project_phase row are left out by the inner join.
            If llCap = 0 Then

                lsSql = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                lsSql &= "FROM time_expense TE "
                lsSql &= "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                lsSql &= "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "

                lsSql &= "WHERE PJC.project_job_code_id = (select job_code_id from time_expense where time_expense_id = '" & lsTEID & "') "
                lsSql &= "AND te.invoice_id = '" & lsInvoiceID & "' "
                lsSql &= "AND te.charge_status_id = 1 AND PJC.flag_cap = 0 "

                lcSlipAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

                lsSql = "update invoice_lineitems set amount = " & lcSlipAmount & " where invoice_id = '" & lsInvoiceID & "' and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = '" & lsTEID & "') "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                ' When clc_budget_fees_fixed is NULL, the subtraction yields NULL, so the
                ' remaining fee stays NULL. Otherwise it is the budget minus the new amount.
                lsSql = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & lsInvoiceID & "' and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = '" & lsTEID & "') "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            ElseIf lsInvoiceMethod = "Hourly Rate" And llCap = 1 Then

                ' For Hourly Rate invoices with capped job codes, the line item is keyed by phase
                ' instead, summing the status-1 capped slips of the slip's phase.
                lsSql = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                lsSql &= "FROM time_expense TE "
                lsSql &= "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                lsSql &= "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "

                lsSql &= "WHERE p.project_phase_id = (select phase_id from time_expense where time_expense_id = '" & lsTEID & "') "
                lsSql &= "AND te.invoice_id = '" & lsInvoiceID & "' "
                lsSql &= "AND te.charge_status_id = 1 AND PJC.flag_cap = 1 "

                lcSlipAmount = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

                lsSql = "update invoice_lineitems set amount = " & lcSlipAmount & " where invoice_id = '" & lsInvoiceID & "' and project_phase_id = (select phase_id from time_expense where time_expense_id = '" & lsTEID & "') "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

                lsSql = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & lsInvoiceID & "' and project_phase_id = (select phase_id from time_expense where time_expense_id = '" & lsTEID & "') "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            End If

            ' invoice_remaining and account_balance move by the change in the invoice total: the
            ' old total read at the start is subtracted and the new stored total is added.
            ' Example: a total of 1000 becoming 800 with 600 remaining leaves 400 remaining.
            lsSql = "update invoice set invoice_remaining = invoice_remaining -  " & lcInvoiceAmount & "  where invoice_id = '" & lsInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update invoice set invoice_remaining = invoice_remaining + (Select isnull(invoice_amount,0) from invoice where invoice_id = '" & lsInvoiceID & "')  where invoice_id = '" & lsInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update invoice set account_balance = account_balance -  " & lcInvoiceAmount & "  where invoice_id = '" & lsInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update invoice set account_balance = account_balance + (Select isnull(invoice_amount,0) from invoice where invoice_id = '" & lsInvoiceID & "')  where invoice_id = '" & lsInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)


            ' Both session values set here stay only until Finally, which clears them after
            ' BindGrid runs.
            Session("IsUpdateSplitSlip") = True

            ' When slipsid already lists ids, the ids of both copies are appended in quotes and
            ' the trailing comma is dropped, so 'a' becomes 'a','b','c'. Comparing a Guid to
            ' Nothing compares it to Guid.Empty, which NewGuid never returns. Both ids are
            ' therefore appended whether or not that copy was saved.
            If Not String.IsNullOrEmpty(Session("slipsid")) Then
                'Removed the Reference of slipsid from class variable to Session
                Session("slipsid") += ","

                If loTE_Original.time_expense_id <> Nothing Then
                    Session("slipsid") += "'" & loTE_Original.time_expense_id.ToString & "',"
                End If
                If loTE_ToAdd.time_expense_id <> Nothing Then
                    Session("slipsid") += "'" & loTE_ToAdd.time_expense_id.ToString & "',"
                End If
                Session("slipsid") = Session("slipsid").ToString().Substring(0, Session("slipsid").ToString().Length - 1)
            End If

            ' Rebuilds the total adjustment from the grid rows of the split slip's invoice. Per-slip adjustments from approved
            ' rows are summed, using total as the base. An invoice-wide adjustment from the first
            ' approved row that has one replaces the sum and ends the loop, since Exit For skips
            ' the addition below.
            Dim lsSplitInvoiceID As String = lsInvoiceID
            For llRowNum As Integer = 0 To gridTE.Rows.Count - 1
                Dim hiddenTEid As HiddenField = gridTE.Rows(llRowNum).FindControl("hiddenTEid")
                ' Both are reset for each row, so a row whose slip is not found contributes 0.
                lcTotalApplicableFees = 0
                llChargeStatus = -1
                lsTEID = hiddenTEid.Value
                Dim lgParsedID As Guid
                ' A hidden slip id that is not a Guid is read as Guid.Empty, which matches no
                ' slip. llChargeStatus then stays -1 and the row adds nothing.
                If Not Guid.TryParse(lsTEID, lgParsedID) Then lsTEID = Guid.Empty.ToString()
                Dim hiddenInvoiceID As HiddenField = gridTE.Rows(llRowNum).FindControl("hdnInvoiceID")
                lsInvoiceID = hiddenInvoiceID.Value
                If Not String.IsNullOrEmpty(lsInvoiceID) Then
                    ' A non-empty invoice id that is not a Guid makes Guid.Parse throw into the
                    ' Catch. Guid.ToString gives lower case, so the compare ignores case to match
                    ' lsSplitInvoiceID however it was written.
                    If Not Guid.Parse(lsInvoiceID) = Guid.Empty AndAlso Guid.Parse(lsInvoiceID).ToString().Equals(lsSplitInvoiceID, StringComparison.OrdinalIgnoreCase) Then

                        lsSql = "select isnull(charge_status_id,-1) as charge_status_id , isnull(slip_type_id,-1) as slip_type_id , isnull(total,0) as total  from time_expense  where time_expense_id = '" & lsTEID & "'"
                        dt = gf_GetDataTable2(Session("cnGlobal"), lsSql)
                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                llChargeStatus = Convert.ToInt32(dt.Rows(0).Item("charge_status_id"))
                                llSourceType = Convert.ToInt32(dt.Rows(0).Item("slip_type_id"))
                                lcSlipInvoicedAmount = Convert.ToDouble(dt.Rows(0).Item("total"))
                            End If
                        End If

                        If llChargeStatus = 1 Then

                            lsSql = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options  where invoice_id = '" & lsInvoiceID & "'"
                            dt = gf_GetDataTable2(Session("cnGlobal"), lsSql)
                            If Not dt Is Nothing Then
                                If dt.Rows.Count > 0 Then
                                    llAdjustmentType = IIf(Convert.ToString(dt.Rows(0).Item("adjustment_type")) = "", 0, dt.Rows(0).Item("adjustment_type"))
                                    lcAdjustment = Convert.ToDouble(dt.Rows(0).Item("adjustment_amount"))
                                    llAdjustmentApplyTo = Convert.ToInt32(dt.Rows(0).Item("adjustment_by"))
                                End If
                            End If

                            If llAdjustmentType <> 0 Then
                                ' This branch follows the per-slip and invoice-wide rules of the
                                ' adjustment step above but writes no slip. Example: approved time
                                ' slips totalling 300 and 200 at 10 percent give 30 + 20 = 50.
                                If llAdjustmentType = 1 And lcAdjustment <> 0 And llSourceType = 1 Then
                                    If llAdjustmentApplyTo = 0 Then
                                        lcTotalApplicableFees = lcSlipInvoicedAmount * lcAdjustment / 100  'Total * lcAdjustment
                                    ElseIf llAdjustmentApplyTo = 1 Then
                                        lcTotalApplicableFees = lcAdjustment
                                    End If
                                ElseIf llAdjustmentType = 2 And lcAdjustment <> 0 Then

                                    lsSql = "select isnull(adjustment_apply_to,-1) from invoice_options  where invoice_id = '" & lsInvoiceID & "'"
                                    llApplyTo = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal")) 'Apply To

                                    If llApplyTo = 0 Then
                                        lsSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                    ElseIf llApplyTo = 1 Then
                                        lsSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                    ElseIf llApplyTo = 2 Then
                                        lsSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & lsInvoiceID & "' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                    End If

                                    ' The SUM result is read into lsSql as text, and a blank
                                    ' result becomes 0 before it is used as the base.
                                    lsSql = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal")) 'Total
                                    lcTotal = IIf(lsSql = "", 0, lsSql)

                                    If llAdjustmentApplyTo = 0 Then
                                        lcTotalApplicableFees = lcTotal * lcAdjustment / 100  'Total * lcAdjustment
                                    ElseIf llAdjustmentApplyTo = 1 Then
                                        lcTotalApplicableFees = lcAdjustment
                                    End If
                                    lcAdjustAmountChanged = lcTotalApplicableFees
                                    Exit For
                                End If
                            End If
                            lcAdjustAmountChanged += lcTotalApplicableFees

                        End If
                    End If
                End If
            Next

            ' Both adjustment columns are written by lsSplitInvoiceID, because the loop overwrote
            ' lsInvoiceID. With no approved rows, they are set to 0.
            lsSql = "update invoice set adjust_total_charges = " & lcAdjustAmountChanged & "  where invoice_id = '" & lsSplitInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

            lsSql = "update invoice set clc_total_adjustment = " & lcAdjustAmountChanged & "  where invoice_id = '" & lsSplitInvoiceID & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSql)

        Catch ex As Exception
            ' Any exception inside the Try ends the split here with this alert, including one from
            ' a database call part-way through the steps.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SplitError", "alert('The slip could not be split.');", True)
        Finally
            ' The grid is rebound and the session values cleared on success and failure alike. The
            ' rebind runs before the clear, so it still sees them.
            BindGrid(hdnButtonFindAllValue.Value, hdnSortingValue.Value, hdnButtonFindValue.Value)
            Session("IsUpdateSplitSlip") = Nothing
            Session("slipsid") = Nothing
        End Try


    End Sub


End Class

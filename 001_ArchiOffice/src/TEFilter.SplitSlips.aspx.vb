Imports System.Data.SqlClient
Imports System.Web.HttpContext

Imports System.Web.UI.WebControls

Partial Public Class TEFilter
    Inherits System.Web.UI.Page

#Region "Split Slips"


    ''' <summary>
    ''' This method is used to split the slip on the invoice tab status
    ''' </summary>
    ''' <param name="arrParams"></param>
    ''' <remarks></remarks>
    Private Sub fp_SplitSlips(ByVal arrParams As Array)
        ' Splits one time/expense slip three ways. The original row keeps the quantity picked by
        ' the split type, and up to two copies take the other two quantities with their own charge
        ' status. After that the method recalculates the totals on each row and then the dependent
        ' invoice figures: invoice amount, expense markup, adjustments, taxes, cap amounts, line
        ' items, remaining and balance. Last, it refills the grid and adds up the adjustments over
        ' the grid rows that belong to the same invoice.
        Dim strTimeExpenseId As String
        Dim kQuote As Decimal
        Dim k As Decimal
        Dim kDraft As Decimal
        Dim kDraftHold As Decimal
        Dim oldInvoicedAmount As Double
        Dim newAmmount As Double
        Dim oldAmount As Double
        Dim splitTotal As Double
        Dim kInvoiceId As String
        Dim intSplitType As Integer
        Dim intExpenseMarkupBy As Integer
        Dim dblExpenseMarkupamount As Double
        Dim intFlagExpensemarkup As Integer
        Dim dblMarkupValue As Double
        Dim dt As New DataTable
        Dim sSql As String
        Dim intSlipType As Integer
        Dim dblInvoice As Double
        Dim intAdjustmentType As Integer
        Dim dblAdjustmentAmount As Double
        Dim intAdjustmentBy As Integer
        Dim adjustedVal As Double
        Dim intApplytoCurrentValue As Integer
        Dim dblCurrentFeesHours As Double
        Dim intFlagTax1 As Integer
        Dim intFlagTax2 As Integer
        Dim intflagcap As Integer
        Dim taxmethod As String
        Dim AppfeesWithAdjust As Double
        Dim AppExpWithAdjust As Double
        Dim dblTotalPreviousInvAdjust As Double

        ' arrParams holds, in order, the slip id, the split type and the kQuote, k and kDraft
        ' quantities. Entry 0 is written back further down when the original row is deleted, so
        ' later reads of arrParams(0) and the caller see the replacement id.
        strTimeExpenseId = arrParams(0)
        intSplitType = Convert.ToInt32(arrParams(1))
        ' An empty or missing quantity leaves its Decimal at its default of zero, which later
        ' means that no copy is saved for it (or that the original row is deleted).
        If Not String.IsNullOrEmpty(arrParams(2)) Then
            kQuote = Convert.ToDecimal(arrParams(2))
        End If
        If Not String.IsNullOrEmpty(arrParams(3)) Then
            k = Convert.ToDecimal(arrParams(3))
        End If
        If Not String.IsNullOrEmpty(arrParams(4)) Then
            kDraft = Convert.ToDecimal(arrParams(4))
        End If

        ' kDraftHold is the quantity the original row keeps. Example: split type 0 with kQuote=2,
        ' k=3, kDraft=1 gives the original 3 hours, a copy of 2 and a copy of 1. A split type
        ' other than 1, 0 or -1 leaves kDraftHold at zero.
        If intSplitType = 1 Then
            kDraftHold = kQuote
        ElseIf intSplitType = 0 Then
            kDraftHold = k
        ElseIf intSplitType = -1 Then
            kDraftHold = kDraft
        End If

        Try
            ' Guid.Parse throws on anything that is not a GUID, which goes to the Catch and then
            ' the Finally. On success the id is rewritten in the standard lowercase hyphenated
            ' form before it is placed into the SQL text below.
            strTimeExpenseId = Guid.Parse(strTimeExpenseId).ToString()

            ' The invoiced amount from before the split is kept so that this slip's old share can
            ' be taken off the invoice amount and the current share added back.
            sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
            oldInvoicedAmount = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            oldAmount = oldInvoicedAmount
            If intSplitType = 1 Then
                sSql = "select isnull(total_with_tax,0) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
                AppfeesWithAdjust = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            End If

            ' The invoice id, slip type and invoice amount are all read before any row changes, so
            ' they describe the invoice as it was before the split.
            sSql = "select invoice_id from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
            kInvoiceId = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            sSql = "select slip_type_id from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
            intSlipType = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            ' dblInvoice is the invoice amount before the split. At the end it is taken off
            ' invoice_remaining and account_balance, and the recalculated amount is added in its
            ' place.
            sSql = "select isnull(invoice_amount,0) from invoice where invoice_id = '" & kInvoiceId & "'"
            dblInvoice = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            'updated default billrate
            sSql = "update time_expense set hours = '" & kDraftHold & "' " & " where time_expense_id = '" & strTimeExpenseId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)


            ' The updates run in this order on purpose: hours, then total from hours, then
            ' total_with_tax from total, then invoiced_amount from total. Example: rate type 1,
            ' bill_rate 100, hours 3 gives total 300. Rate type 2 uses bill_rate as a flat total,
            ' and any other rate type gives NULL.
            sSql = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END " & _
                   " where time_expense_id = '" & strTimeExpenseId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            '' Calculating total_with_tax, Non_billable total_with_tax should be = total
            sSql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total " & _
            "WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END " & _
            " where time_expense_id = '" & strTimeExpenseId & "'"
            ' Example: total 300 with TWO_RATES, tax1 0.05 and tax2 0.08 gives 300*0.08 + 300*0.05
            ' + 300 = 339. Any tax method other than NO_TAX or TWO_RATES applies tax1 only.
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            '' Calculating invoiced_amount, invoiced_amount will be equal to total inv not split invoice
            sSql = "Update time_expense Set invoiced_amount = CASE charge_status_id " & _
                    "WHEN 1 THEN total " & _
                    "WHEN 0 THEN 0 END " & _
                    "where time_expense_id = '" & strTimeExpenseId & "'"
            ' invoiced_amount equals total, without tax, for charge status 1 and is 0 for status
            ' 0. Any other status matches no CASE branch, so the column becomes NULL.
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            'Copy and rename first slip ke.Ends as Data base
            Static objInvoiceDetailsBill As New Time_Expense
            ' Both objects are reassigned just below before they are read, so the values these
            ' Static declarations would keep between calls are never used.
            Static objInvoiceDetailsHold As New Time_Expense

            ' Each copy is loaded from the original row after the recalculation above, so it
            ' starts with the new hours and totals. It then gets a fresh id and current
            ' timestamps, and qblinkid is cleared so it does not share the original's link value.
            objInvoiceDetailsBill = Time_Expense.gf_GetTimeExpenseObject(Guid.Parse(strTimeExpenseId))
            objInvoiceDetailsBill.time_expense_id = Guid.NewGuid
            objInvoiceDetailsBill.modify_date = DateTime.Now
            objInvoiceDetailsBill.create_date = DateTime.Now
            objInvoiceDetailsBill.qblinkid = ""
            objInvoiceDetailsHold = Time_Expense.gf_GetTimeExpenseObject(Guid.Parse(strTimeExpenseId))
            objInvoiceDetailsHold.time_expense_id = Guid.NewGuid
            objInvoiceDetailsHold.modify_date = DateTime.Now
            objInvoiceDetailsHold.create_date = DateTime.Now
            objInvoiceDetailsHold.qblinkid = ""

            ' The original row is removed when the quantity it would keep is zero. Example: split
            ' type 1 with kQuote=0, k=2, kDraft=1 deletes the row, and because IIf picks k=2 > 0,
            ' the Bill copy's id takes its place. For split types 0 and -1 the test uses kQuote
            ' instead. IIf evaluates both of its arguments.
            If (intSplitType = 1 AndAlso kQuote = 0) OrElse (intSplitType = 0 AndAlso k = 0) OrElse (intSplitType = -1 AndAlso kDraft = 0) Then
                sSql = "Delete from time_expense " & _
                       " where time_expense_id = '" & strTimeExpenseId & "'"

                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                ' The steps below read the slip by its id, so they read the first copy saved
                ' below in place of the deleted row.
                If IIf(intSplitType = 1, k, kQuote) > 0 Then strTimeExpenseId = objInvoiceDetailsBill.time_expense_id.ToString Else strTimeExpenseId = objInvoiceDetailsHold.time_expense_id.ToString
                arrParams(0) = strTimeExpenseId
            End If

            ' When the session has no user id, both copies keep the created_by and modified_by
            ' values loaded from the original. Both copies get the same user id.
            If Session("gs_user_id") IsNot Nothing Then
                objInvoiceDetailsBill.created_by_id = New Guid(Session("gs_user_id").ToString)
                objInvoiceDetailsBill.modified_by_id = objInvoiceDetailsBill.created_by_id


                objInvoiceDetailsHold.created_by_id = New Guid(Session("gs_user_id").ToString)
                objInvoiceDetailsHold.modified_by_id = objInvoiceDetailsBill.created_by_id
            End If

            ' Split type 1: Bill copy gets k with status 0, and Hold copy gets kDraft with status
            ' -1, the hold image and no invoice. Split type 0: Bill gets kQuote with status 1, and
            ' Hold gets kDraft as on hold. Split type -1: Bill gets kQuote with status 1, and Hold
            ' gets k with status 0, keeping the original's invoice and image. A copy whose
            ' quantity is not above zero is never saved.
            If intSplitType = 1 Then
                If k > 0 Then
                    objInvoiceDetailsBill.hours = k
                    objInvoiceDetailsBill.charge_status_id = 0
                    objInvoiceDetailsBill.CreateUpdateTimeExpense(False, True)
                End If
                If kDraft > 0 Then
                    objInvoiceDetailsHold.hours = kDraft
                    objInvoiceDetailsHold.charge_status_id = -1
                    objInvoiceDetailsHold.completion_image = "../AO_Images/slip_hold.png"
                    objInvoiceDetailsHold.invoice_id = Guid.Empty
                    objInvoiceDetailsHold.CreateUpdateTimeExpense(False, True)
                End If
            ElseIf intSplitType = 0 Then
                If kQuote > 0 Then
                    objInvoiceDetailsBill.hours = kQuote
                    objInvoiceDetailsBill.charge_status_id = 1
                    objInvoiceDetailsBill.CreateUpdateTimeExpense(False, True)
                End If
                If kDraft > 0 Then
                    objInvoiceDetailsHold.hours = kDraft
                    objInvoiceDetailsHold.charge_status_id = -1
                    objInvoiceDetailsHold.completion_image = "../AO_Images/slip_hold.png"
                    objInvoiceDetailsHold.invoice_id = Guid.Empty
                    objInvoiceDetailsHold.CreateUpdateTimeExpense(False, True)
                End If
            ElseIf intSplitType = -1 Then
                If kQuote > 0 Then
                    objInvoiceDetailsBill.hours = kQuote
                    objInvoiceDetailsBill.charge_status_id = 1
                    objInvoiceDetailsBill.CreateUpdateTimeExpense(False, True)
                End If
                If k > 0 Then
                    objInvoiceDetailsHold.hours = k
                    objInvoiceDetailsHold.charge_status_id = 0
                    objInvoiceDetailsHold.CreateUpdateTimeExpense(False, True)
                End If
            End If

            'updated default billrate
            ' Changed Slip Amout Calculations for non billable slips

            sSql = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END " & _
                   " where time_expense_id = '" & Convert.ToString(objInvoiceDetailsBill.time_expense_id) & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            '' Calculating total_with_tax, Non_billable total_with_tax should be = total
            sSql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total " & _
            "WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END " & _
            " where time_expense_id = '" & Convert.ToString(objInvoiceDetailsBill.time_expense_id) & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            '' Calculating invoiced_amount, invoiced_amount will be equal to total inv not split invoice
            sSql = "Update time_expense Set invoiced_amount = CASE charge_status_id " & _
                    "WHEN 1 THEN total " & _
                    "WHEN 0 THEN 0 END " & _
                    "where time_expense_id = '" & Convert.ToString(objInvoiceDetailsBill.time_expense_id) & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            '' Calculating Draft/Hold totals after spliting the slips
            sSql = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END " & _
                   " where time_expense_id = '" & Convert.ToString(objInvoiceDetailsHold.time_expense_id) & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            sSql = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total " & _
            "WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END " & _
            " where time_expense_id = '" & Convert.ToString(objInvoiceDetailsHold.time_expense_id) & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            sSql = "Update time_expense Set invoiced_amount = CASE charge_status_id " & _
                    "WHEN 1 THEN total " & _
                    "WHEN 0 THEN 0 END " & _
                    "where time_expense_id = '" & Convert.ToString(objInvoiceDetailsHold.time_expense_id) & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            'to update the invoice amount 
            sSql = "update invoice set invoice_amount = invoice_amount -  " & oldAmount & "  where invoice_id = '" & kInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            ' The default of select 0 makes newAmmount zero when no branch below applies, for
            ' example split type -1 with kQuote=0. Split type 1 reads the original row or its
            ' replacement. Split type 0 reads the Bill copy, or the Hold copy when kQuote is zero.
            sSql = "select 0"
            If intSplitType = 1 Then
                sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
            ElseIf intSplitType = 0 Then
                If kQuote > 0 Then
                    sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & objInvoiceDetailsBill.time_expense_id.ToString & "'"
                ElseIf kDraft > 0 Then
                    sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & objInvoiceDetailsHold.time_expense_id.ToString & "'"
                End If
            ElseIf intSplitType = -1 AndAlso kQuote > 0 Then
                sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & objInvoiceDetailsBill.time_expense_id.ToString & "'"
            End If
            newAmmount = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            sSql = "update invoice set invoice_amount = invoice_amount +  " & newAmmount & "  where invoice_id = '" & kInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            '**Update invoice amount and also Expense Markup Amount
            If intSlipType = 2 Then
                If intSplitType = 0 Then
                    strTimeExpenseId = objInvoiceDetailsBill.time_expense_id.ToString
                End If
                sSql = "select isnull(flag_markup,0) from time_expense  where time_expense_id = '" & strTimeExpenseId & "'"
                intFlagExpensemarkup = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

                ' Without an invoice_options row, both markup values stay at zero, so the markup
                ' computed below is zero.
                sSql = "select isnull(expense_markup_by,-1) as expense_markup_by , isnull(expense_markup_amount,0) as expense_markup_amount from invoice_options  where invoice_id = '" & kInvoiceId & "'"
                dt = gf_GetDataTable2(Session("cnGlobal"), sSql)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        intExpenseMarkupBy = dt.Rows(0)("expense_markup_by")
                        dblExpenseMarkupamount = CDbl(dt.Rows(0)("expense_markup_amount"))
                    End If
                End If

                ' Markup by 0 multiplies: 300 * 0.1 = 30. Markup by 1 adds the stored amount as a
                ' flat figure, but only when the slip has a nonzero amount. A slip whose
                ' flag_markup is not 1 gets no markup.
                If intExpenseMarkupBy = 0 AndAlso intFlagExpensemarkup = 1 Then
                    dblMarkupValue = newAmmount * dblExpenseMarkupamount
                ElseIf intExpenseMarkupBy = 1 AndAlso intFlagExpensemarkup = 1 AndAlso newAmmount <> 0 Then
                    dblMarkupValue = dblExpenseMarkupamount
                Else
                    dblMarkupValue = 0
                End If

                sSql = "update time_expense set markup = '" & dblMarkupValue & "'  where time_expense_id = '" & strTimeExpenseId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                ' The invoice markup total is the sum of markup over every status 1 slip on the
                ' invoice. It must be set before expense_amount is recalculated further down,
                ' because that step subtracts it.
                sSql = "update invoice set expense_markup_amount =  (select SUM(markup) from time_expense where invoice_id = '" & kInvoiceId & "' and charge_status_id = '1' ) where invoice_id = '" & kInvoiceId & "' "
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                ' The markup is added to the slip's invoiced amount and the invoice amount is
                ' moved by the difference. Example: 300 becomes 330, so the invoice loses 300 and
                ' gains 330.
                sSql = "update time_expense set invoiced_amount = invoiced_amount + '" & dblMarkupValue & "'  where time_expense_id = '" & strTimeExpenseId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                oldAmount = newAmmount
                sSql = "update invoice set invoice_amount = invoice_amount -  " & oldAmount & "  where invoice_id = '" & kInvoiceId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
                newAmmount = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

                sSql = "update invoice set invoice_amount = invoice_amount +  " & newAmmount & "  where invoice_id = '" & kInvoiceId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                ' oldAmount and, for split type 0, the slip id are reset so the adjustment and tax
                ' steps below start from the same values they would have had without markup.
                oldAmount = oldInvoicedAmount
                If intSplitType = 0 Then
                    strTimeExpenseId = arrParams(0)
                End If
            End If
            '***This code is seperated because If in invoice Adjustment tab is selected only when it has to be added to invoice amount not invoiced amount
            sSql = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options  where invoice_id = '" & kInvoiceId & "'"
            ' Without an invoice_options row, intAdjustmentType stays zero and the adjustment
            ' block is skipped.
            dt = gf_GetDataTable2(Session("cnGlobal"), sSql)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    intAdjustmentType = IIf(Convert.ToString(dt.Rows(0)("adjustment_type")) = "", 0, dt.Rows(0)("adjustment_type"))
                    dblAdjustmentAmount = dt.Rows(0)("adjustment_amount")
                    intAdjustmentBy = dt.Rows(0)("adjustment_by")
                End If
            End If

            ' For split type 0 the adjustment goes on the Bill copy when kQuote is set, otherwise
            ' on the Hold copy. For the other split types it goes on the row already selected.
            If intSplitType = 0 Then
                If kQuote > 0 Then
                    strTimeExpenseId = objInvoiceDetailsBill.time_expense_id.ToString
                ElseIf kDraft > 0 Then
                    strTimeExpenseId = objInvoiceDetailsHold.time_expense_id.ToString
                End If
            End If
            sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
            newAmmount = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            ' Type 1 applies only to fee slips (slip type 1) and adds to the slip itself:
            ' adjustment by 0 is a percentage, so 300 * 10 / 100 = 30, and adjustment by 1 is a
            ' flat amount. Type 2 computes one value from an invoice-wide base and does not touch
            ' the slip.
            If intAdjustmentType <> 0 Then
                If intAdjustmentType = 1 AndAlso dblAdjustmentAmount <> 0 AndAlso intSlipType = 1 Then
                    If intAdjustmentBy = 0 Then
                        adjustedVal = (newAmmount * dblAdjustmentAmount) / 100
                    ElseIf intAdjustmentBy = 1 Then
                        adjustedVal = dblAdjustmentAmount
                    End If
                    sSql = "update time_expense set invoiced_amount = invoiced_amount + '" & adjustedVal & "'  where time_expense_id = '" & strTimeExpenseId & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
                ElseIf intAdjustmentType = 2 AndAlso dblAdjustmentAmount <> 0 Then
                        '***for fee Budget
                        sSql = "select isnull(adjustment_apply_to,0) from invoice_options  where invoice_id = '" & kInvoiceId & "'"
                        intApplytoCurrentValue = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                        ' The base for type 2 is the sum of invoiced_amount over status 1 slips on
                        ' the invoice that carry the draft image. Apply-to 0 limits the sum to
                        ' slip type 1, 1 limits it to slip type 2, and 2 includes all slip types.
                        If intApplytoCurrentValue = 0 Then
                            sSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                        ElseIf intApplytoCurrentValue = 1 Then
                            sSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                        ElseIf intApplytoCurrentValue = 2 Then
                            sSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                        End If
                        dblCurrentFeesHours = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                    If intAdjustmentBy = 0 Then
                        adjustedVal = (dblCurrentFeesHours * dblAdjustmentAmount) / 100
                    ElseIf intAdjustmentBy = 1 Then
                        adjustedVal = dblAdjustmentAmount
                    End If
                End If
                ' For type 1 the invoice amount is moved by the slip's change from the adjustment.
                ' For type 2 the invoice amount is rebuilt as the draft slip sum plus the
                ' adjustment. Example: 1000 + 5% gives 1050.
                If intAdjustmentType = 1 AndAlso dblAdjustmentAmount <> 0 AndAlso intSlipType = 1 Then
                    oldAmount = newAmmount
                    sSql = "update invoice set invoice_amount = invoice_amount -  " & oldAmount & "  where invoice_id = '" & kInvoiceId & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                    sSql = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
                    newAmmount = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

                    sSql = "update invoice set invoice_amount = invoice_amount +  " & newAmmount & "  where invoice_id = '" & kInvoiceId & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
                    oldAmount = oldInvoicedAmount
                ElseIf intAdjustmentType = 2 AndAlso dblAdjustmentAmount <> 0 Then
                    sSql = "update invoice set invoice_amount = (select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%') " & _
                           "+ '" & adjustedVal & "' where invoice_id = '" & kInvoiceId & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
                End If
            End If

            '' Creating tax1 & Tax2 amount  and calculating invoice amount
            If intSplitType = 0 Then
                ' The tax flags are read from the original slip, or from its replacement if the
                ' original was deleted, even for split type 0.
                strTimeExpenseId = arrParams(0)
            End If
            sSql = "select isnull(flag_tax1,0) as flag_tax1 , isnull(flag_tax2,0) as flag_tax2  from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
            dt = gf_GetDataTable2(Session("cnGlobal"), sSql)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    intFlagTax1 = dt.Rows(0)("flag_tax1")
                    intFlagTax2 = dt.Rows(0)("flag_tax2")
                End If
            End If

            ' Taxes are recomputed for the whole invoice only when this slip carries a tax flag.
            ' The type 2 adjustment is taxed at the highest flagged rate. Example: slips 400 and
            ' 600 at tax1 0.05 with a 50 adjustment give 1000*0.05 + 50*0.05 = 52.5.
            If intFlagTax1 = 1 Or intFlagTax2 = 1 Then

                sSql = "update invoice set tax_amount1 =  (select SUM(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax1,0) else 0 " & _
                         " END) + " & IIf(intAdjustmentType = 2, adjustedVal, 0) & " * MAX(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(tax1,0) else 0 END) as 'TotalTax1' from time_expense "
                sSql = sSql & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = '" & kInvoiceId & _
                                                    "') where invoice_id = '" & kInvoiceId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                sSql = "update invoice set tax_amount2 =  (select SUM(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax2,0) else 0 " & _
                         " END) + " & IIf(intAdjustmentType = 2, adjustedVal, 0) & " * MAX(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(tax2,0) else 0 END) as 'TotalTax2' from time_expense "
                sSql = sSql & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = '" & kInvoiceId & _
                                                    "') where invoice_id = '" & kInvoiceId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                'updating invoice amount(fee temp)
                sSql = "update invoice set invoice_amount = (select SUM(invoiced_amount) + " & IIf(intAdjustmentType = 2, adjustedVal, 0) & " from time_expense  where invoice_id = '" & kInvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + tax_amount1 + tax_amount2" & _
                " where invoice_id = '" & kInvoiceId & "'"
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
            End If

            ' flag_cap comes from the slip's job code and is -1 when the flag is null. It controls
            ' both the cap totals and which line item is updated below.
            sSql = "select isnull(flag_cap,-1) from time_expense inner join project_job_code on time_expense.job_code_id = project_job_code.project_job_code_id " & _
             " where time_expense_id = '" & strTimeExpenseId & "'"
            intflagcap = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            If intSlipType = 1 Then
                If intflagcap = 0 OrElse intflagcap = 1 Then
                    ' The cap and no-cap amounts add up total, not invoiced_amount, across status
                    ' 1 fee slips on the invoice. They are split by the job code's cap flag.
                    sSql = "update invoice set cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC " & _
                            "on TE.job_code_id = pjc.project_job_code_id " & _
                            "where invoice_id = '" & kInvoiceId & "' " & _
                            " and flag_cap = 1 and slip_type_id = 1 and charge_status_id = 1) " & _
                            " where invoice_id = '" & kInvoiceId & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                    sSql = "update invoice set no_cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC " & _
                        "on TE.job_code_id = pjc.project_job_code_id " & _
                        "where invoice_id = '" & kInvoiceId & "' " & _
                        " and flag_cap = 0 and slip_type_id = 1 " & _
                        " and charge_status_id = 1) " & _
                        " where invoice_id = '" & kInvoiceId & "'"
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
                End If
            End If
            '-- update expense Reimbursable AMount also
            If intSlipType = 2 Then
                ' For an expense slip whose flag_reimbursable is 0, expense_amount is the invoiced
                ' sum of status 1 expense slips minus the invoice's markup total, so the markup
                ' added to the slips is not counted twice.
                sSql = "select isnull(flag_reimbursable,-1) from time_expense where time_expense_id = '" & strTimeExpenseId & "'"
                If CInt(gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))) = 0 Then
                    sSql = "update invoice set expense_amount = (select isnull(sum(invoiced_amount),0) from time_expense where invoice_id =  '" & kInvoiceId & "' and slip_type_id = 2 " & _
                        "and charge_status_id = 1) - expense_markup_amount from invoice where invoice_id = '" & kInvoiceId & "'"
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                    If intSplitType = 0 Then
                        strTimeExpenseId = arrParams(0)
                    End If

                End If


            End If

            'updating fee remaining
            '-- Update Line Amount
            '16dec2014 - added new Column - no limit along with capped
            sSql = "select isnull(invoice_method,'') from invoice where invoice_id = '" & kInvoiceId & "'"
            taxmethod = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            ' Uncapped slips update the line item for their job code, using the invoiced sum of
            ' status 1 uncapped slips with that job code. The inner join with project_phase leaves
            ' out slips that have no matching phase. A null budget leaves the remaining amount
            ' null.
            If intflagcap = 0 Then
                sSql = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                sSql = sSql & "FROM time_expense TE "
                sSql = sSql & "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                sSql = sSql & "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "
                sSql = sSql & "WHERE PJC.project_job_code_id = (select job_code_id from time_expense where time_expense_id = '" & strTimeExpenseId & "') "
                sSql = sSql & "AND te.invoice_id = '" & kInvoiceId & "' "
                sSql = sSql & "AND te.charge_status_id = 1 AND PJC.flag_cap = 0 "

                AppExpWithAdjust = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

                sSql = "update invoice_lineitems set amount = " & AppExpWithAdjust & " where invoice_id = '" & kInvoiceId & "' " & _
                        "and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = '" & strTimeExpenseId & "') "
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                sSql = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & kInvoiceId & "' " & _
                "and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = '" & strTimeExpenseId & "') "
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
            ElseIf intflagcap = 1 Then
                If taxmethod = "Hourly Rate" Then
                    sSql = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                    sSql = sSql & "FROM time_expense TE "
                    sSql = sSql & "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                    sSql = sSql & "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "
                    sSql = sSql & "WHERE p.project_phase_id = (select phase_id from time_expense where time_expense_id = '" & strTimeExpenseId & "') "
                    sSql = sSql & "AND te.invoice_id = '" & kInvoiceId & "' "
                    sSql = sSql & "AND te.charge_status_id = 1 AND PJC.flag_cap = 1 "
                    AppExpWithAdjust = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

                    sSql = "update invoice_lineitems set amount = " & AppExpWithAdjust & " where invoice_id = '" & kInvoiceId & "' " & _
                            "and project_phase_id = (select phase_id from time_expense where time_expense_id = '" & strTimeExpenseId & "') "
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

                    sSql = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & kInvoiceId & "' " & _
                    "and project_phase_id = (select phase_id from time_expense where time_expense_id = '" & strTimeExpenseId & "') "
                    gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
                End If
            End If

            'Adding invoice amount of edit invoice
            sSql = "update invoice set invoice_remaining = invoice_remaining -  " & dblInvoice & "  where invoice_id = '" & kInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
            sSql = "update invoice set invoice_remaining = invoice_remaining + (Select isnull(invoice_amount,0) from invoice where invoice_id = '" & kInvoiceId & "') " & _
                   " where invoice_id = '" & kInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            'Save account balance with adjusted amount
            sSql = "update invoice set account_balance = account_balance -  " & dblInvoice & "  where invoice_id = '" & kInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            sSql = "update invoice set account_balance = account_balance + (Select isnull(invoice_amount,0) from invoice where invoice_id = '" & kInvoiceId & "') " & _
                   " where invoice_id = '" & kInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            ' The grid is refilled so the loop below sees the split rows. The Finally refills it
            ' again, so on success it loads twice.
            fp_FillGrid(0)

            ' The split invoice id is kept because kInvoiceId is overwritten by each grid row, and
            ' the totals at the end must go to this invoice.
            Dim strSplitInvoiceId As String = kInvoiceId
            'adding summay total charges of previous invoice to summary total charges of current invoice
            For iRow = 0 To gridTimeExpense.Rows.Count - 1
                adjustedVal = 0
                ' Single quotes in the slip id are doubled because the id is placed inside SQL
                ' string literals.
                strTimeExpenseId = DirectCast(gridTimeExpense.Rows(iRow).FindControl("slipid"), HiddenField).Value.Replace("'", "''")
                kInvoiceId = DirectCast(gridTimeExpense.Rows(iRow).FindControl("hdnInvoiceID"), HiddenField).Value

                ' A row counts only if it holds a non-empty GUID equal, ignoring case, to the
                ' split invoice. Guid.Parse throws if a row holds text that is not a GUID.
                If Not String.IsNullOrEmpty(kInvoiceId) AndAlso Guid.Parse(kInvoiceId) <> Guid.Empty AndAlso kInvoiceId.Equals(strSplitInvoiceId, StringComparison.OrdinalIgnoreCase) Then
                    Dim intChargeStatusID As Integer
                    sSql = "select isnull(charge_status_id,-1) as charge_status_id , isnull(slip_type_id,-1) as slip_type_id , isnull(total,0) as total  from time_expense  where time_expense_id = '" & strTimeExpenseId & "'"
                    dt = gf_GetDataTable2(Session("cnGlobal"), sSql)
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            intChargeStatusID = dt.Rows(0)("charge_status_id")
                            intSlipType = dt.Rows(0)("slip_type_id")
                            newAmmount = dt.Rows(0)("total")
                        End If
                    End If


                    '----------------
                    If intChargeStatusID = 1 Then
                        ' Want to sure to deduct adjustment on fees from slips.  Change in code don many times so deduct all ways on slip amount - now deducting also
                        sSql = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options  where invoice_id = '" & kInvoiceId & "'"
                        dt = gf_GetDataTable2(Session("cnGlobal"), sSql)
                        If dt IsNot Nothing Then
                            If dt.Rows.Count > 0 Then
                                intAdjustmentType = IIf(Convert.ToString(dt.Rows(0)("adjustment_type")) = "", 0, dt.Rows(0)("adjustment_type"))
                                dblAdjustmentAmount = dt.Rows(0)("adjustment_amount")
                                intAdjustmentBy = dt.Rows(0)("adjustment_by")
                            End If
                        End If

                        If intAdjustmentType <> 0 Then
                            If intAdjustmentType = 1 AndAlso dblAdjustmentAmount <> 0 AndAlso intSlipType = 1 Then
                                If intAdjustmentBy = 0 Then
                                    adjustedVal = (newAmmount * dblAdjustmentAmount) / 100
                                ElseIf intAdjustmentBy = 1 Then
                                    adjustedVal = dblAdjustmentAmount
                                End If
                            ElseIf intAdjustmentType = 2 AndAlso dblAdjustmentAmount <> 0 Then
                                '***for fee Budget
                                sSql = "select isnull(adjustment_apply_to,-1) from invoice_options  where invoice_id = '" & kInvoiceId & "'"
                                intApplytoCurrentValue = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                                If intApplytoCurrentValue = 0 Then
                                        sSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                ElseIf intApplytoCurrentValue = 1 Then
                                    sSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                ElseIf intApplytoCurrentValue = 2 Then
                                    sSql = "select SUM(invoiced_amount) from time_expense  where invoice_id = '" & kInvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                                End If
                                ' sSql is reused to hold the scalar result, and an empty result
                                ' counts as zero.
                                sSql = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                                dblCurrentFeesHours = If(sSql = "", 0, sSql)
                                If intAdjustmentBy = 0 Then
                                    adjustedVal = (dblCurrentFeesHours * dblAdjustmentAmount) / 100
                                ElseIf intAdjustmentBy = 1 Then
                                    adjustedVal = dblAdjustmentAmount
                                End If
                                ' Type 2 is an invoice-wide figure, so it replaces whatever was
                                ' summed so far and the loop stops at the first status 1 row.
                                dblTotalPreviousInvAdjust = adjustedVal
                                Exit For
                            End If
                        End If
                        dblTotalPreviousInvAdjust = dblTotalPreviousInvAdjust + adjustedVal
                    End If
                End If
            Next
            ' added code as TotalAdjustment should be added to summary total charges call to summary total charges
            sSql = "update invoice set adjust_total_charges = " & dblTotalPreviousInvAdjust & "  where invoice_id = '" & strSplitInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)

            sSql = "update invoice set clc_total_adjustment = " & dblTotalPreviousInvAdjust & "  where invoice_id = '" & strSplitInvoiceId & "'"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSql)
        Catch ex As Exception
            Throw
        Finally
            ' The grid is refilled whether the split succeeded or failed.
            fp_FillGrid(0)
        End Try
    End Sub

#End Region

End Class

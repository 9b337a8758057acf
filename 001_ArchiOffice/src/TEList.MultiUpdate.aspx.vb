Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class TEList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Applies the grid edits (hours, description, job code and phase) of checked draft slips to
    ''' time_expense, then recomputes the invoice figures that depend on them, in two passes. The
    ''' first loop edits each checked row and adjusts that row's invoice. The second loop rebuilds
    ''' each invoice's total adjustment from every row in the grid. A failure in a checked row
    ''' registers the failure message and moves on to the next row. A failure in the second pass
    ''' registers the failure message instead of the success message and still rebinds the grid.
    ''' </summary>
    Private Sub lnkMultiUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMultiUpdate.Click
        Dim StrQuery, SlipID, JobcodeDisplayName, PhasecodeDisplayName As String
        Dim InvoiceId, JobCode As String
        Dim SlipTypeId As Integer
        Dim TotalHours As Decimal
        Dim OldInvoiceAmount, NewInvoiceamount, OldInvoiceTotal, OldTEtotalwithAmt, TotalAmount As Double
        Dim TEJobcodeDisplayname As String = ""
        Dim AdjustTypeID, ChargeStatusId As Integer
        Dim Additionalamount, Adjustmentamount, AdjustmentWithAmt, TEtotal As Double
        Dim Existscal, MarkupId, Markupby, Adjustmentby, AdjustApplyToId, Flagtax1, Flagtax2, Jobcodeid, ModifiedJobcodeid As Integer
        Dim Markupamount, Mu, JobFeeAmt As Double
        Dim Hourlybase, InvoiceMethod As String
        Dim Description As String
        Dim DescriptionChanged As Boolean
        ' dt is reused by every lookup below. Each read checks for Nothing and for at least one
        ' row before it takes Rows(0).
        Dim dt As New DataTable
        ' Keyed by the invoice ID text, this collects one adjustment figure per invoice during the
        ' second pass, so each invoice is written only once at the end.
        Dim AdjustmentByInvoice As New Dictionary(Of String, Double)



        ' Only rows whose chkSelect box is checked are edited here. The second loop below walks
        ' every row.
        For row As Integer = 0 To gridTE.Rows.Count - 1
            If CType(gridTE.Rows(row).FindControl("chkSelect"), CheckBox).Checked = True Then

                Try

                    ' Every per-row value is reset before the row is read, so a row skipped by
                    ' Continue For, or a slip with no option row, does not carry markup,
                    ' adjustment or job code values over from the previous row. ModifiedJobcodeid
                    ' starts at -1 and Jobcodeid at 0, so when no job code is typed the two differ
                    ' and the cap and no-cap sums below are recomputed.
                    SlipID = ""
                    PhasecodeDisplayName = ""
                    Description = ""
                    TotalHours = 0.0
                    JobcodeDisplayName = ""
                    OldInvoiceAmount = 0
                    NewInvoiceamount = 0
                    SlipTypeId = 0
                    MarkupId = 0
                    Markupby = 0
                    Markupamount = 0
                    Mu = 0
                    TEJobcodeDisplayname = ""
                    InvoiceId = ""
                    JobCode = ""
                    AdjustTypeID = 0
                    Adjustmentamount = 0
                    Adjustmentby = 0
                    Additionalamount = 0
                    AdjustApplyToId = 0
                    TEtotal = 0
                    Flagtax1 = 0
                    Flagtax2 = 0
                    Jobcodeid = 0
                    JobFeeAmt = 0
                    Hourlybase = ""
                    ModifiedJobcodeid = -1


                    ''''' Don't update if slip is not editable
                    SlipID = CType(gridTE.Rows(row).FindControl("hiddenTEid"), HiddenField).Value.Replace("'", "''")
                    ' Single quotes in the ID are doubled before it goes inside the quoted SQL
                    ' literal. The query returns the literal 'True' only when the slip's
                    ' completion_image contains slip_draft, so every other slip is passed over.
                    StrQuery = "select 'True' from time_expense where time_expense_id = " & "'" & SlipID & "' and completion_image like " & "'%slip_draft%' "
                    Existscal = If(gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal")) = "True", 1, 0)
                    If Existscal = 0 Then Continue For


                    ' The method comes from the invoice that the slip's invoice_id points to.
                    StrQuery = "select I.invoice_method from invoice I inner join time_expense TE on I.invoice_id = TE.invoice_id  where TE.time_expense_id =" & "'" & SlipID & "'"
                    InvoiceMethod = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))


                    StrQuery = "select isnull(project_phase.flag_hourly_fee,0) as 'flag_hourly_fee' from project_phase inner join time_expense on project_phase.project_phase_id = time_expense.phase_id where time_expense.time_expense_id = '" & SlipID & "'"
                    ' The 0/1 result is stored in a Boolean, so 0 becomes False and any other
                    ' value becomes True. A null phase flag counts as 0 through isnull.
                    Dim FlagHourlyFee As Boolean = If(gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal")) = 0, 0, 1)

                    StrQuery = "select isnull(PJC.flag_cap,0) as flag_cap from project_job_code PJC  inner join time_expense TE on PJC.project_job_code_id = TE.job_code_id where TE.time_expense_id = " & "'" & SlipID & "'"
                    Dim FlagCap As Boolean = If(gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal")) = 0, 0, 1)

                    ' A slip is skipped only when all three conditions hold: its invoice uses a
                    ' method other than Hourly Rate or Multiple of DSE/DPE, its job code is
                    ' capped, and its phase is not hourly-fee. For example, a capped job code on
                    ' such an invoice is still edited when its phase has flag_hourly_fee set.
                    If InvoiceMethod <> "Hourly Rate" AndAlso InvoiceMethod <> "Multiple of DSE/DPE" Then

                        If FlagCap = True Then

                            If FlagHourlyFee = False Then Continue For

                        End If
                    End If

                    ' Reimbursable slips are left untouched. A null flag counts as 0, so that slip
                    ' is processed.
                    StrQuery = "select isnull(flag_reimbursable,0) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                    If gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal")) = 1 Then
                        Continue For
                    End If



                    ' Values are read from the row's controls as posted back. OldInvoiceAmount is
                    ' treated as what this slip currently contributes to invoice_amount, and it is
                    ' subtracted from the invoice below. The assignments convert text implicitly,
                    ' so blank or non-numeric amounts or hours throw here, before any update, and
                    ' the Catch leaves this row unchanged.
                    Description = CType(gridTE.Rows(row).FindControl("txtDescription"), TextBox).Text.Replace("'", "''")
                    OldInvoiceAmount = CType(gridTE.Rows(row).FindControl("hdnOldInvoiceAmount"), HiddenField).Value
                    InvoiceId = CType(gridTE.Rows(row).FindControl("hdnInvoiceID"), HiddenField).Value.Replace("'", "''")
                    SlipTypeId = CType(gridTE.Rows(row).FindControl("slip_type_id"), Label).Text
                    TotalHours = CType(gridTE.Rows(row).FindControl("Hours"), TextBox).Text
                    DescriptionChanged = CType(gridTE.Rows(row).FindControl("hdnDescriptionChanged"), HiddenField).Value
                    JobCode = CType(gridTE.Rows(row).FindControl("Job_Code"), TextBox).Text

                    ' Zero hours leaves the slip as it is, so this update never sets hours to 0.
                    If TotalHours = 0 Then
                        Continue For
                    End If

                    ' HiddenJobCodeName holds the value written into job_code_id and compared with
                    ' project_job_code_id, so it is an ID, not a name. The fragment ends with a
                    ' comma because the phase fragment is always appended under the same
                    ' condition.
                    If Not String.IsNullOrEmpty(JobCode) Then
                        JobcodeDisplayName = CType(gridTE.Rows(row).FindControl("HiddenJobCodeName"), HiddenField).Value.Replace("'", "''")
                        TEJobcodeDisplayname = "job_code_id = " & "'" & JobcodeDisplayName & "' ,"
                        TEJobcodeDisplayname = TEJobcodeDisplayname & "clc_display_jobcodename = " & "(select job_code_name from project_job_code where project_job_code_id = " & "'" & JobcodeDisplayName & "')" & " , "

                        ' ModifiedJobcodeid gets the cap flag of the newly chosen job code.
                        ' Jobcodeid gets the cap flag of the job code still stored on the slip,
                        ' read before the update below. A null flag becomes -1 in both.
                        StrQuery = "select isnull(flag_cap,-1) from project_job_code where project_job_code_id = " & "'" & JobcodeDisplayName & "'"
                        ModifiedJobcodeid = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                        StrQuery = "select isnull(flag_cap,-1) from time_expense inner join project_job_code on time_expense.job_code_id = project_job_code.project_job_code_id  where time_expense_id = " & "'" & SlipID & "'"
                        Jobcodeid = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))
                    End If


                    ' This tests the same Job_Code text as above, so a phase is written only
                    ' together with a job code, and its fragment closes the SET list.
                    If Not String.IsNullOrEmpty(CType(gridTE.Rows(row).FindControl("Job_Code"), TextBox).Text) Then
                        PhasecodeDisplayName = CType(gridTE.Rows(row).FindControl("HiddenPhaseName"), HiddenField).Value.Replace("'", "''")
                        TEJobcodeDisplayname = TEJobcodeDisplayname & "phase_id = " & "'" & PhasecodeDisplayName & "' , "
                        TEJobcodeDisplayname = TEJobcodeDisplayname & "clc_display_phasename = " & "(select phase_name from project_phase where project_phase_id  = " & "'" & PhasecodeDisplayName & "')" & " "
                    End If


                    'Fetching Oldtotal amount with tax
                    StrQuery = "select isnull(total_with_tax,0) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                    OldTEtotalwithAmt = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                    'Fetching Old invoice amount
                    StrQuery = "select isnull(invoice_amount,0) from invoice where invoice_id = " & "'" & InvoiceId & "'"
                    ' OldInvoiceTotal is the invoice amount before this row changes anything. It
                    ' is used at the end to shift invoice_remaining and account_balance by the net
                    ' difference.
                    OldInvoiceTotal = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))


                    ' Builds one UPDATE. It sets the description only when the row marked it as
                    ' changed, then the hours, then a comma and the job/phase fragment when one
                    ' was built. With a changed description and a job code, the SET list reads
                    ' description, hours, job_code_id, clc_display_jobcodename, phase_id,
                    ' clc_display_phasename. The not-like slip_billed condition also leaves billed
                    ' slips unchanged.
                    StrQuery = "update time_expense set " & IIf(DescriptionChanged = True, " description = " & "'" & Description & "',", " ") & "hours = " & "'" & TotalHours & "'" & IIf(TEJobcodeDisplayname = "", " ", " , ") & TEJobcodeDisplayname & " where time_expense_id = " & "'" & SlipID & "' and completion_image not like " & "'%slip_billed%' "
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    ' Runs when the job code's cap flag changes, or whenever no job code was typed
                    ' (0 against -1). The two sums split this invoice's chargeable time slips
                    ' (slip_type_id 1, charge_status_id 1) by flag_cap, using total as stored
                    ' before it is recomputed below. The same sums are rebuilt again after the
                    ' totals are updated.
                    If Jobcodeid <> ModifiedJobcodeid Then

                        StrQuery = "update invoice set cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id where invoice_id = '" & InvoiceId & "'" & "  and flag_cap = 1 and slip_type_id = 1 and charge_status_id = 1) where invoice_id = '" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)


                        StrQuery = "update invoice set no_cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id where invoice_id = '" & InvoiceId & "'" & "  and flag_cap = 0 and slip_type_id = 1 and charge_status_id = 1) where invoice_id = '" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    End If

                    'To Update the total and invoicedamount for TE with no markup
                    StrQuery = "update time_expense set total = CASE rate_type_id WHEN 1 THEN bill_rate * hours WHEN 2 THEN bill_rate END  where time_expense_id = " & "'" & SlipID & "'"
                    ' total depends on rate_type_id. Type 1 multiplies bill_rate by hours, so a
                    ' rate of 100 and 2.5 hours give 250. Type 2 uses bill_rate as a flat charge.
                    ' Any other value leaves total null, since the CASE has no ELSE.
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    ' Tax rates are added as fractions of total. NO_TAX, or a null method, keeps
                    ' total as it is. TWO_RATES adds both tax1 and tax2. Any other method adds
                    ' tax1 only, so a total of 250 with tax1 0.05 gives 262.5.
                    StrQuery = "update time_expense set total_with_tax = CASE UPPER(ISNULL(tax_method,'NO_TAX')) WHEN 'NO_TAX' THEN total WHEN 'TWO_RATES' THEN (total * tax2) + (total * tax1)  + total else (total * tax1) + total END  where time_expense_id = " & "'" & SlipID & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    ' Only chargeable slips (charge_status_id 1) carry their total into
                    ' invoiced_amount. Status 0 sets it to 0, and any other status sets it to
                    ' null.
                    StrQuery = "Update time_expense Set invoiced_amount = CASE charge_status_id WHEN 1 THEN total WHEN 0 THEN 0 END where time_expense_id = " & "'" & SlipID & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    ' Swaps this slip's contribution to the invoice total: the old grid amount is
                    ' subtracted, then the fresh invoiced_amount is read and added. With
                    ' invoice_amount 1000, an old amount of 200 and a new amount of 250, the
                    ' invoice ends at 1050.
                    StrQuery = "update invoice set invoice_amount = invoice_amount -  " & OldInvoiceAmount & "  where invoice_id = " & "'" & InvoiceId & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    StrQuery = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                    NewInvoiceamount = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                    StrQuery = "update invoice set invoice_amount = invoice_amount +  " & NewInvoiceamount & "  where invoice_id = '" & InvoiceId & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    'Selecting Expense markupflag from time_expense
                    If SlipTypeId = 2 Then
                        ' Expense slips (slip_type_id 2) also get a markup. It depends on the
                        ' slip's flag_markup and on the invoice's markup settings.
                        StrQuery = "select isnull(flag_markup,0) from time_expense  where time_expense_id = " & "'" & SlipID & "'"
                        MarkupId = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                        'Fetching Markup by and Markup amount from invoice_options
                        StrQuery = "select isnull(expense_markup_by,-1) as expense_markup_by , isnull(expense_markup_amount,0) as expense_markup_amount from invoice_options  where invoice_id = " & "'" & InvoiceId & "'"
                        dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), StrQuery)

                        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                            Markupby = dt.Rows(0).Item("expense_markup_by")
                            Markupamount = dt.Rows(0).Item("expense_markup_amount")
                        End If

                        'Calculate markup amount 
                        If Markupby = 0 AndAlso MarkupId = 1 Then
                            ' Markup by 0 multiplies the invoiced amount by expense_markup_amount
                            ' as a fraction, so 200 with 0.1 gives 20. Markup by 1 adds
                            ' expense_markup_amount as a flat sum, but only when the slip's
                            ' invoiced amount is not zero. An unflagged slip, a null markup_by
                            ' (-1) or a missing options row (the amount stays 0) gives 0.
                            Mu = NewInvoiceamount * Markupamount
                        ElseIf Markupby = 1 AndAlso MarkupId = 1 AndAlso NewInvoiceamount <> 0.0 Then
                            Mu = Markupamount
                        Else
                            Mu = 0
                        End If


                        'To Update the total and invoicedamount for TE with markup
                        StrQuery = "update time_expense set markup = " & "'" & Mu & "' " & " where time_expense_id = " & "'" & SlipID & "'"
                        ' The markup is stored on the slip, and then the invoice's
                        ' expense_markup_amount is summed again over all its slips, so a changed
                        ' markup replaces the old one instead of piling up.
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        'Update Expense Markup amount on invoice table
                        StrQuery = "update invoice set expense_markup_amount =  (select SUM(markup) from time_expense where invoice_id = " & "'" & InvoiceId & "') where invoice_id = '" & InvoiceId & "' "
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        'To Update the invoicedamount for TE
                        StrQuery = "update time_expense set invoiced_amount = invoiced_amount + " & "'" & Mu & "' " & " where time_expense_id = " & "'" & SlipID & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        ' After Mu is added to invoiced_amount, this swap of the pre-markup amount
                        ' for the new amount raises invoice_amount by exactly Mu. OldInvoiceAmount
                        ' points at the pre-markup value only for this swap and is restored from
                        ' the grid afterwards.
                        OldInvoiceAmount = NewInvoiceamount

                        StrQuery = "update invoice set invoice_amount = invoice_amount -  " & OldInvoiceAmount & "  where invoice_id = " & "'" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        StrQuery = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                        NewInvoiceamount = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                        StrQuery = "update invoice set invoice_amount = invoice_amount +  " & NewInvoiceamount & "  where invoice_id = '" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
                        OldInvoiceAmount = CType(gridTE.Rows(row).FindControl("hdnOldInvoiceAmount"), HiddenField).Value

                    End If

                    'Selecting Adjustment type, amount, adjustmentby
                    StrQuery = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options  where invoice_id = " & "'" & InvoiceId & "'"
                    ' Adjustment settings come from invoice_options. With no row, the type stays 0
                    ' and no adjustment is applied. A null adjustment_by becomes -1, which matches
                    ' neither branch below, so the additional amount stays 0.
                    dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), StrQuery)

                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        AdjustTypeID = IIf(Convert.ToString(dt.Rows(0).Item("adjustment_type")) = "", 0, dt.Rows(0).Item("adjustment_type"))
                        Adjustmentamount = dt.Rows(0).Item("adjustment_amount")
                        Adjustmentby = dt.Rows(0).Item("adjustment_by")
                    End If

                    StrQuery = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                    ' Read again so the amount includes any expense markup added above.
                    NewInvoiceamount = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                    If AdjustTypeID <> 0 Then

                        ' Type 1 adjusts each time slip (slip_type_id 1) on its own. adjustment_by
                        ' 0 takes a percentage of the slip's invoiced amount, so 250 at 10 gives
                        ' 25. adjustment_by 1 adds adjustment_amount flat. The result is added to
                        ' the slip's invoiced_amount.
                        If AdjustTypeID = 1 AndAlso Adjustmentamount <> 0.0 AndAlso SlipTypeId = 1 Then

                            If Adjustmentby = 0 Then
                                Additionalamount = NewInvoiceamount * Adjustmentamount / 100
                            ElseIf Adjustmentby = 1 Then
                                Additionalamount = Adjustmentamount
                            End If
                            'Setting adjustment amount on time_expense table
                            StrQuery = "update time_expense set invoiced_amount = invoiced_amount + " & "'" & Additionalamount & "' " & " where time_expense_id = " & "'" & SlipID & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        ElseIf AdjustTypeID = 2 AndAlso Adjustmentamount <> 0.0 Then

                            'Fetching from invoice_options adjustmentapplyto
                            StrQuery = "select isnull(adjustment_apply_to,-1) from invoice_options  where invoice_id = " & "'" & InvoiceId & "'"
                            AdjustApplyToId = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                            ' Type 2 adjusts the invoice as a whole, and adjustment_apply_to picks
                            ' the base. 0 uses the chargeable draft time slips, 1 the chargeable
                            ' draft expense slips and 2 all chargeable draft slips. The slip
                            ' itself is not changed.
                            If AdjustApplyToId = 0 Then
                                StrQuery = "select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                            ElseIf AdjustApplyToId = 1 Then
                                StrQuery = "select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                            ElseIf AdjustApplyToId = 2 Then
                                StrQuery = "select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%'"
                            End If

                            TEtotal = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                            ' The rule is the same as for type 1 but works on the invoice sum.
                            ' adjustment_by 0 with 10 on a base of 3000 gives 300, and 1 gives
                            ' adjustment_amount itself.
                            If Adjustmentby = 0 Then
                                Additionalamount = TEtotal * Adjustmentamount / 100
                            ElseIf Adjustmentby = 1 Then
                                Additionalamount = Adjustmentamount
                            End If

                        End If

                        ' The adjustment branch is taken a second time to push the result into the
                        ' invoice. For type 1 the slip's contribution is swapped again, so
                        ' invoice_amount grows by the adjustment just added. adjust_total_charges
                        ' holds this slip's adjustment until the second pass below writes the
                        ' per-invoice figure.
                        If AdjustTypeID = 1 AndAlso Adjustmentamount <> 0.0 AndAlso SlipTypeId = 1 Then

                            OldInvoiceAmount = NewInvoiceamount

                            StrQuery = "update invoice set invoice_amount = invoice_amount -  " & OldInvoiceAmount & "  where invoice_id = " & "'" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                            StrQuery = "select isnull(invoiced_amount,0) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                            NewInvoiceamount = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                            StrQuery = "update invoice set invoice_amount = invoice_amount +  " & NewInvoiceamount & "  where invoice_id = '" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                            StrQuery = "update invoice set adjust_total_charges = " & "'" & Additionalamount & "' " & " where invoice_id = '" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
                            OldInvoiceAmount = CType(gridTE.Rows(row).FindControl("hdnOldInvoiceAmount"), HiddenField).Value

                        ElseIf AdjustTypeID = 2 AndAlso Adjustmentamount <> 0.0 Then

                            ' For type 2, invoice_amount is rebuilt from scratch as the sum of the
                            ' chargeable draft slips plus the invoice-wide adjustment, not shifted
                            ' by a difference.
                            StrQuery = "update invoice set invoice_amount = (select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + " & "'" & Additionalamount & "' where invoice_id = '" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        End If

                    End If


                    'Selecting flag_tax1,flag_tax2
                    StrQuery = "select isnull(flag_tax1,0) as flag_tax1 , isnull(flag_tax2,0) as flag_tax2  from time_expense where time_expense_id = " & "'" & SlipID & "'"
                    ' Invoice taxes are recomputed only when this slip is taxed at either rate.
                    dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), StrQuery)

                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        Flagtax1 = dt.Rows(0).Item("flag_tax1")
                        Flagtax2 = dt.Rows(0).Item("flag_tax2")
                    End If

                    If Flagtax1 = 1 Or Flagtax2 = 1 Then
                        ' Each tax amount sums invoiced_amount times the slip's rate over the
                        ' chargeable draft slips with that tax flag. A type 2 adjustment is taxed
                        ' at the highest flagged rate, because SQL multiplies before it adds.
                        ' Slips of 1000 at tax1 0.05 plus an adjustment of 100 give 50 + 5 = 55.
                        StrQuery = "update invoice set tax_amount1 =  (select SUM(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax1,0) else 0  END) + " & IIf(AdjustTypeID = 2, Additionalamount, 0) & " * MAX(CASE isnull(flag_tax1,0) WHEN 1 THEN isnull(tax1,0) else 0 END) as 'TotalTax1' from time_expense " & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = " & "'" & InvoiceId & "') where invoice_id = " & "'" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        StrQuery = "update invoice set tax_amount2 =  (select SUM(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(invoiced_amount,0) * isnull(tax2,0) else 0  END) + " & IIf(AdjustTypeID = 2, Additionalamount, 0) & " * MAX(CASE isnull(flag_tax2,0) WHEN 1 THEN isnull(tax2,0) else 0 END) as 'TotalTax2' from time_expense " & "where charge_status_id = '1' and completion_image like '%slip_draft%' and invoice_id = " & "'" & InvoiceId & "') where invoice_id = " & "'" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        ' invoice_amount is set to the slip sum, plus any type 2 adjustment, plus
                        ' both tax amounts as stored by the two updates just above, so those
                        ' updates must run first.
                        StrQuery = "update invoice set invoice_amount = (select SUM(invoiced_amount) + " & IIf(AdjustTypeID = 2, Additionalamount, 0) & " from time_expense  where invoice_id = " & "'" & InvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%') + tax_amount1 + tax_amount2 where invoice_id = '" & InvoiceId & "'"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
                    End If

                    'Fetching Modified time_expense Job codeid(CAP/NON-CAP) 
                    StrQuery = "select isnull(flag_cap,-1) from time_expense inner join project_job_code on time_expense.job_code_id = project_job_code.project_job_code_id  where time_expense_id = " & "'" & SlipID & "'"
                    ' Reads the cap flag again, now from the job code the slip holds after the
                    ' update, so the cap and no-cap sums below use the recomputed totals. A null
                    ' flag (-1) skips them.
                    Jobcodeid = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                    If SlipTypeId = 1 Then
                        If Jobcodeid = 0 OrElse Jobcodeid = 1 Then
                            StrQuery = "update invoice set cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id where invoice_id = " & "'" & InvoiceId & "'" & "  and flag_cap = 1 and slip_type_id = 1 and charge_status_id = 1)  where invoice_id = '" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                            StrQuery = "update invoice set no_cap_amount = (select isnull(sum(total),0) from time_expense TE inner join project_job_code PJC on TE.job_code_id = pjc.project_job_code_id where invoice_id = " & "'" & InvoiceId & "'" & "  and flag_cap = 0 and slip_type_id = 1  and charge_status_id = 1)  where invoice_id = '" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
                        End If

                    End If

                    If SlipTypeId = 2 Then
                        StrQuery = "select isnull(flag_reimbursable,-1) from time_expense where time_expense_id = " & "'" & SlipID & "'"
                        ' Only a stored 0 counts here; a null flag reads as -1 and leaves
                        ' expense_amount unchanged. expense_amount is the invoice's chargeable
                        ' expense total minus the summed markup, so 220 invoiced with 20 of markup
                        ' gives 200.
                        If CInt(gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))) = 0 Then
                            StrQuery = "update invoice set expense_amount = (select isnull(sum(invoiced_amount),0) from time_expense where invoice_id =  " & "'" & InvoiceId & "'" & " and slip_type_id = 2 and charge_status_id = 1) - expense_markup_amount from invoice where invoice_id = '" & InvoiceId & "'"
                            gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
                        End If
                    End If

                    StrQuery = "select isnull(invoice_method,'') from invoice where invoice_id = " & "'" & InvoiceId & "'"
                    ' Hourlybase is the invoice's billing method, the same value read into
                    ' InvoiceMethod above. An invoice with no method gives an empty string.
                    Hourlybase = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                    ' For a non-capped job code, the invoice line item matched on
                    ' project_jobcode_id is set to the sum of the chargeable non-capped slips of
                    ' that job code on this invoice. Fees remaining then become the fixed budget
                    ' minus that amount.
                    If Jobcodeid = 0 Then

                        StrQuery = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                        StrQuery = StrQuery & "FROM time_expense TE "
                        StrQuery = StrQuery & "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                        StrQuery = StrQuery & "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "
                        StrQuery = StrQuery & "WHERE PJC.project_job_code_id = (select job_code_id from time_expense where time_expense_id = " & "'" & SlipID & "') "
                        StrQuery = StrQuery & "AND te.invoice_id = " & "'" & InvoiceId & "' "
                        StrQuery = StrQuery & "AND te.charge_status_id = 1 AND PJC.flag_cap = 0 "

                        JobFeeAmt = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                        StrQuery = "update invoice_lineitems set amount = " & JobFeeAmt & " where invoice_id = '" & InvoiceId & "' and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = " & "'" & SlipID & "') "
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        ' A null budget gives null in either branch, since null minus an amount is
                        ' null.
                        StrQuery = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & InvoiceId & "' and project_jobcode_id = (select job_code_id from time_expense where time_expense_id = " & "'" & SlipID & "') "
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    ElseIf Hourlybase = "Hourly Rate" AndAlso Jobcodeid = 1 Then

                        ' On an Hourly Rate invoice, a capped job code is matched by phase
                        ' instead. The line item for the slip's phase gets the sum of the
                        ' chargeable capped slips in that phase. Other combinations leave line
                        ' items unchanged.
                        StrQuery = "SELECT ISNULL(SUM( te.invoiced_amount), 0) AS invoiced_amount "
                        StrQuery = StrQuery & "FROM time_expense TE "
                        StrQuery = StrQuery & "INNER JOIN project_phase p ON TE.phase_id = p.project_phase_id "
                        StrQuery = StrQuery & "INNER JOIN project_job_code PJC ON pjc.project_job_code_id = TE.job_code_id "
                        StrQuery = StrQuery & "WHERE p.project_phase_id = (select phase_id from time_expense where time_expense_id = " & "'" & SlipID & "') "
                        StrQuery = StrQuery & "AND te.invoice_id = " & "'" & InvoiceId & "' "
                        StrQuery = StrQuery & "AND te.charge_status_id = 1 AND PJC.flag_cap = 1 "

                        JobFeeAmt = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                        StrQuery = "update invoice_lineitems set amount = " & JobFeeAmt & " where invoice_id = '" & InvoiceId & "' and project_phase_id = (select phase_id from time_expense where time_expense_id = " & "'" & SlipID & "') "
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                        StrQuery = "update invoice_lineitems set clc_invoiced_fees_remaining = Case clc_budget_fees_fixed when null then null else clc_budget_fees_fixed - amount end where invoice_id = '" & InvoiceId & "' and project_phase_id = (select phase_id from time_expense where time_expense_id = " & "'" & SlipID & "') "
                        gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
                    End If


                    ' invoice_remaining and account_balance are shifted by the invoice's net
                    ' change: the amount before this row is taken off and the current
                    ' invoice_amount is put back. With remaining 400, an old total of 1000 and a
                    ' new total of 1050, remaining becomes 450.
                    StrQuery = "update invoice set invoice_remaining = invoice_remaining -  " & OldInvoiceTotal & "  where invoice_id = " & "'" & InvoiceId & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    StrQuery = "update invoice set invoice_remaining = invoice_remaining + (Select isnull(invoice_amount,0) from invoice where invoice_id = " & "'" & InvoiceId & "')  where invoice_id = " & "'" & InvoiceId & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)


                    StrQuery = "update invoice set account_balance = account_balance -  " & OldInvoiceTotal & "  where invoice_id = " & "'" & InvoiceId & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                    StrQuery = "update invoice set account_balance = account_balance + (Select isnull(invoice_amount,0) from invoice where invoice_id = " & "'" & InvoiceId & "')  where invoice_id = " & "'" & InvoiceId & "'"
                    gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)


                Catch ex As Exception
                    ' Registered under the same key, this keeps the success message below from being shown.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Time/Expense(s) could not be updated.','TOP');</script>")
                End Try

            End If

        Next


        ' The second pass goes over every grid row, checked or not, and rebuilds each invoice's
        ' total adjustment from scratch.
        Try

            For row As Integer = 0 To gridTE.Rows.Count - 1
                ' Reset for each row, so a slip that matches no adjustment branch adds 0.
                Additionalamount = 0
                SlipID = CType(gridTE.Rows(row).FindControl("hiddenTEid"), HiddenField).Value.Replace("'", "''")
                StrQuery = "select 'True' from time_expense where time_expense_id = " & "'" & SlipID & "' and completion_image like " & "'%slip_draft%' "
                Existscal = If(gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal")) = "True", 1, 0)
                If Existscal = 0 Then Continue For
                InvoiceId = CType(gridTE.Rows(row).FindControl("hdnInvoiceID"), HiddenField).Value
                ' Rows with no invoice, or with the empty GUID, are skipped. Any other text that
                ' is not a GUID makes Guid.Parse throw, which ends the pass in the outer Catch.
                If String.IsNullOrEmpty(InvoiceId) Then Continue For
                If Guid.Parse(InvoiceId) = Guid.Empty Then Continue For
                ' Each invoice seen gets an entry starting at 0, so an invoice with no adjustment
                ' still has its adjustment columns written as 0 below.
                If Not AdjustmentByInvoice.ContainsKey(InvoiceId) Then AdjustmentByInvoice(InvoiceId) = 0

                'Fetching Charge status id , slip_type_id, and total from time_expense
                StrQuery = "select isnull(charge_status_id,-1) as charge_status_id , isnull(slip_type_id,-1) as slip_type_id , isnull(total,0) as total  from time_expense  where time_expense_id = " & "'" & SlipID & "'"
                dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), StrQuery)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ChargeStatusId = dt.Rows(0).Item("charge_status_id")
                    SlipTypeId = dt.Rows(0).Item("slip_type_id")
                    TotalAmount = dt.Rows(0).Item("total")
                End If

                ' Only chargeable slips contribute to an adjustment.
                If ChargeStatusId = 1 Then
                    'Selecting Adjustment type, amount, adjustmentby
                    StrQuery = "select isnull(adjustment_type,0) as adjustment_type , isnull(adjustment_amount,0) as adjustment_amount , isnull(adjustment_by,-1) as adjustment_by from invoice_options  where invoice_id = " & "'" & InvoiceId & "'"
                    dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), StrQuery)

                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        AdjustTypeID = IIf(Convert.ToString(dt.Rows(0).Item("adjustment_type")) = "", 0, dt.Rows(0).Item("adjustment_type"))
                        Adjustmentamount = dt.Rows(0).Item("adjustment_amount")
                        Adjustmentby = dt.Rows(0).Item("adjustment_by")
                    End If

                    If AdjustTypeID <> 0 Then

                        ' Here type 1 works per time slip on total, not on invoiced_amount, and
                        ' the results are added up across slips. Three time slips with totals 100,
                        ' 200 and 300 at 10 percent give 10 + 20 + 30 = 60 for their invoice.
                        ' Expense slips add 0.
                        If AdjustTypeID = 1 AndAlso Adjustmentamount <> 0.0 AndAlso SlipTypeId = 1 Then
                            If Adjustmentby = 0 Then
                                Additionalamount = TotalAmount * Adjustmentamount / 100
                            ElseIf Adjustmentby = 1 Then
                                Additionalamount = Adjustmentamount
                            End If

                        ElseIf AdjustTypeID = 2 AndAlso Adjustmentamount <> 0.0 Then

                            'Fetching from invoice_options adjustmentapplyto
                            StrQuery = "select isnull(adjustment_apply_to,-1) from invoice_options  where invoice_id = " & "'" & InvoiceId & "'"
                            AdjustApplyToId = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))

                            If AdjustApplyToId = 0 Then
                                StrQuery = "select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and slip_type_id = '1' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                            ElseIf AdjustApplyToId = 1 Then
                                StrQuery = "select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and slip_type_id = '2' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                            ElseIf AdjustApplyToId = 2 Then
                                StrQuery = "select SUM(invoiced_amount) from time_expense  where invoice_id = " & "'" & InvoiceId & "' and charge_status_id = '1' and completion_image like '%slip_draft%' "
                            End If

                            ' StrQuery is reused to hold the scalar result, and an empty result
                            ' counts as 0.
                            StrQuery = gf_ExecuteQueryScalar(StrQuery, Session("cnGlobal"))
                            TEtotal = If(StrQuery = "", 0, StrQuery)

                            If Adjustmentby = 0 Then
                                Additionalamount = TEtotal * Adjustmentamount / 100
                            ElseIf Adjustmentby = 1 Then
                                Additionalamount = Adjustmentamount
                            End If
                            ' Type 2 is one invoice-wide amount, so it is assigned rather than
                            ' added. Continue For stops it from also being added at the end of the
                            ' row. Every row of the same invoice computes the same value from the
                            ' unchanged data.
                            AdjustmentByInvoice(InvoiceId) = Additionalamount
                            Continue For
                        End If


                    End If

                    ' Type 1 amounts from all slips of an invoice add up here.
                    AdjustmentByInvoice(InvoiceId) = AdjustmentByInvoice(InvoiceId) + Additionalamount

                End If

            Next

            'Updating with the  final adjusted amount 
            For Each InvoiceAdjustment As KeyValuePair(Of String, Double) In AdjustmentByInvoice
                InvoiceId = InvoiceAdjustment.Key
                AdjustmentWithAmt = InvoiceAdjustment.Value

                ' Both adjustment columns receive the same per-invoice value, which replaces
                ' whatever the first pass wrote.
                StrQuery = "update invoice set adjust_total_charges = " & AdjustmentWithAmt & "  where invoice_id = " & "'" & InvoiceId & "'"
                gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)

                StrQuery = "update invoice set clc_total_adjustment = " & AdjustmentWithAmt & "  where invoice_id = " & "'" & InvoiceId & "'"
                gf_ExecuteQuery(Current.Session("cnGlobal"), StrQuery)
            Next

            ' The flag is set just before the rebind and cleared in Finally, so it is True only
            ' for the rest of this request.
            Session("IsUpdateSplitSlip") = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Time/Expense(s) updated successfully.','TOP');</script>")

            ResetOptimizedGridLoading()

            ' The grid is rebound with the search and sort state kept in hidden fields, whose text
            ' is converted to the Boolean arguments.
            BindGrid(hdnButtonFindAllValue.Value, hdnSortingValue.Value, hdnButtonFindValue.Value)


        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Time/Expense(s) could not be updated.','TOP');</script>")
            ' On failure the grid is still rebound, so the page shows the data as it now stands in
            ' the database.
            BindGrid(hdnButtonFindAllValue.Value, hdnSortingValue.Value, hdnButtonFindValue.Value)
        Finally
            Session("IsUpdateSplitSlip") = Nothing
        End Try

    End Sub

End Class

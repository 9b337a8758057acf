' Computes invoice totals and writes invoice records for a project, using the SQL connection and
' client and project ids kept in the ASP.NET session. Each shared helper fills fields on the
' Invoice it is given: fixed-fee sums and budget percentages, tax totals and labels, previous
' balance, credits, refunds and retainer figures. createInvoiceLineItems writes invoice_lineitems,
' and setTransactionsOnInvoice links open transaction items to a saved invoice. The credit, refund
' and retainer-movement queries only count items whose invoice_id_on is still NULL, so linking
' items to an invoice removes them from totals read afterwards. In the numeric lookups, an empty
' or non-numeric scalar becomes zero, except for job-code lines, which are then skipped.
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class Invoice

    ''' <summary>
    ''' Rebuilds the fixed-fee totals from scratch. Each total is zeroed, the amount columns of the
    ''' first table in ds_fixedFees are summed by column position, and the three percentage totals
    ''' are copied from the aggregate row of gf_GetProjBudDetails. Column 7 feeds both fixedFeeTotal
    ''' and fixedFeeTotalBill, so the two always end equal. Always returns True.
    ''' </summary>
    Private Shared Function calculateFixedFeeTotal(ByRef objinv As Invoice) As Boolean
        Dim rowsNo As Integer
        Dim dt As New DataTable
        ' rowsNo stays 0 when the table is Nothing, so the loop is skipped and every total remains
        ' zero.
        If objinv.ds_fixedFees.Tables(0) IsNot Nothing Then
            rowsNo = objinv.ds_fixedFees.Tables(0).Rows.Count
        End If

        objinv.fixedFeeTotal = 0
        objinv.fixedFeeTotalBudgetPer = 0
        objinv.fixedFeeTotalBudget = 0
        objinv.fixedFeeTotalPreviousPer = 0
        objinv.fixedFeeTotalPrevious = 0
        objinv.fixedFeeTotalBillPer = 0
        objinv.fixedFeeTotalBill = 0
        objinv.fixedFeeTotalRemain = 0

        ' Columns are read by index, so ds_fixedFees must keep budget at 3, previously invoiced at
        ' 5, billed at 7 and remaining at 8. Example: two rows billing 200 and 300 give
        ' fixedFeeTotal and fixedFeeTotalBill of 500.
        For i = 0 To rowsNo - 1
            objinv.fixedFeeTotal += objinv.ds_fixedFees.Tables(0).Rows(i)(7)
            objinv.fixedFeeTotalBudget += objinv.ds_fixedFees.Tables(0).Rows(i)(3) 'clc_budget_fees_fixed
            objinv.fixedFeeTotalPrevious += objinv.ds_fixedFees.Tables(0).Rows(i)(5) ' clc_invoiced_fees_fixed
            objinv.fixedFeeTotalBill += objinv.ds_fixedFees.Tables(0).Rows(i)(7) 'invoice_bill_fees
            objinv.fixedFeeTotalRemain += objinv.ds_fixedFees.Tables(0).Rows(i)(8) 'clc_invoiced_fees_remaining
        Next

        ' The percentages are not summed from ds_fixedFees but read from the database for the
        ' session's project; a Nothing result leaves them at zero.
        dt = gf_GetProjBudDetails()

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            objinv.fixedFeeTotalBudgetPer = dt.Rows(0)("BudPer") 'budget_percent
            objinv.fixedFeeTotalPreviousPer = dt.Rows(0)("PrevInvdAmt") 'clc_invoiced_percent
            objinv.fixedFeeTotalBillPer = dt.Rows(0)("InvBillPer") 'invoice_bill_percent
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns one aggregate row of budget, billed and previously invoiced percentages, summed over
    ''' the leaf phases (node_has_children not 1) of the project in Session("pid") for the client in
    ''' Session("gs_ol_client"). Returns Nothing if the query throws. Those keys and
    ''' Session("cnGlobal") must be set before calling.
    ''' </summary>
    Public Shared Function gf_GetProjBudDetails() As DataTable
        Dim strsql As String
        Dim dttable As New DataTable
        ' SUM and MAX without GROUP BY yield exactly one row, so callers only need Rows(0).
        strsql = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(project_phase.invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
        strsql = strsql & "As PrevInvdAmt, SUM(ISNULL(budget_fees_fixed, 0)) As ssTotalBudFee, MAX(ISNULL(user_total_budget_fees, 0)) As TotalBudFee, MAX(flag_set_budget_by_percent) "
        strsql = strsql & "As BudByPerc FROM project_phase INNER JOIN project ON "
        strsql += "project_phase.project_id = project.project_id" &
            " WHERE project_phase.ol_client_id = @ol_client_id"
        strsql = strsql & " AND project_phase.project_id = @project_id AND ISNULL(project_phase.node_has_children, 0) <> 1"
        ' ToString on a missing session entry throws here, outside the Try, so this failure is not
        ' turned into Nothing.
        Dim projectId As String = System.Web.HttpContext.Current.Session("pid").ToString()
        Try
            ' The connection is the shared one from Session("cnGlobal"). Only the command and
            ' adapter are disposed, not the connection.
            Using cmd As New SqlCommand(strsql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                cmd.Parameters.AddWithValue("@ol_client_id", System.Web.HttpContext.Current.Session("gs_ol_client"))
                cmd.Parameters.AddWithValue("@project_id", projectId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dttable)
                End Using
            End Using
        Catch ex As Exception
            ' Any SQL or connection error is swallowed and reported only as Nothing, which callers
            ' check before reading.
            dttable = Nothing
        End Try
        Return dttable
    End Function

    ''' <summary>
    ''' Attaches each transaction item of the project that is not yet on an invoice to pInvID,
    ''' saving them one at a time. The credit, refund and retainer-movement queries filter on
    ''' invoice_id_on IS NULL, so totals read after this call no longer include these items.
    ''' </summary>
    Private Shared Sub setTransactionsOnInvoice(pOlClientID As String, pProjID As String, pInvID As System.Guid)
        Dim dt As New DataTable
        Dim sqlStr As String
        ' Val turns the client id into a number, and non-numeric text gives 0. Single quotes in
        ' the project id are doubled to keep the literal intact.
        sqlStr = "SELECT * FROM transaction_items WHERE ol_client_id = " & Val(pOlClientID) & " AND project_id = " & "'" & Replace(pProjID, "'", "''") & "' AND invoice_id_on IS NULL"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlStr)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                Dim item As New TransactionItem
                ' Each row is copied onto a TransactionItem and marked BoState.Old before gf_Save,
                ' with only invoice_id_on changed from what was read.
                TypeHelper.gf_FillObjectProperties(item, dt.Rows(i))
                item.invoice_id_on = pInvID
                item.State = BoState.Old
                item.gf_Save()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes invoice_lineitems in two passes: one line per project phase in sort order, then one
    ''' line per uncapped job code with billed time on this invoice. invoice_id, ol_client_id,
    ''' project_id and invoice_method must be set on objinv. time_expense rows must already carry
    ''' this invoice_id, or the time-based amounts come out as 0.
    ''' </summary>
    Private Shared Sub createInvoiceLineItems(objinv As Invoice)
        Dim l As InvoiceLineItem
        Dim dt As New DataTable
        Dim sqlStr As String
        Dim val As String
        ' node_expanded_for_billing is negated, so a stored -1 arrives as 1. fee is
        ' invoice_bill_fees rounded to two places.
        sqlStr = "SELECT PP.project_phase_id, ISNULL(PP.flag_hourly_fee,0) AS flag_hourly_fee, ROUND(COALESCE(PP.invoice_bill_fees,0),2) as fee, " &
                      "ISNULL(clc_budget_percent,0) As clc_budget_percent, " &
                      "ISNULL(budget_fees_fixed,0) As clc_budget_fees_fixed, " &
                      "ISNULL(clc_actual_percent,0) As clc_actual_percent, " &
                      "ISNULL(clc_invoiced_percent,0) As clc_invoiced_percent, " &
                      "ISNULL(invoice_bill_percent,0) As invoice_bill_percent, " &
                      "ISNULL(invoice_bill_fees,0) As invoice_bill_fees, " &
                      "ISNULL(clc_invoiced_fees_remaining,0) As clc_invoiced_fees_remaining, " &
                      "ISNULL(clc_invoiced_fees_fixed,0) As clc_invoiced_fees_fixed, " &
                      "ISNULL(node_expanded_for_billing, 0) * -1 As node_expanded_for_billing, " &
                      "ISNULL(flag_show_on_invoice, 0) As flag_show_on_invoice, parent_id" &
                      " FROM project_phase PP" &
                      " WHERE PP.ol_client_id = " & objinv.ol_client_id &
                      " AND PP.project_id = '" & objinv.project_id.ToString() & "' ORDER BY PP.sort_order ASC"


        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlStr)
        If dt IsNot Nothing Then
            For i = 0 To dt.Rows.Count - 1
                l = New InvoiceLineItem
                ' Non-hourly phases are flagged as capped here, and the fixed-fee branch below
                ' sets the flag again, so only hourly phases keep the default.
                If dt.Rows(i)("flag_hourly_fee") <> 1 Then
                    l.flag_cap = 1
                End If
                l.invoice_id = objinv.invoice_id
                l.ol_client_id = objinv.ol_client_id
                l.project_id = objinv.project_id
                l.project_phase_id = dt.Rows(i)("project_phase_id")
                l.clc_budget_percent = dt.Rows(i)("clc_budget_percent")
                l.clc_budget_fees_fixed = dt.Rows(i)("clc_budget_fees_fixed")
                l.clc_actual_percent = dt.Rows(i)("clc_actual_percent")
                l.clc_invoiced_percent = dt.Rows(i)("clc_invoiced_percent")
                l.clc_invoiced_fees_fixed = dt.Rows(i)("clc_invoiced_fees_fixed")
                l.clc_budget_fees_fixed = dt.Rows(i)("clc_budget_fees_fixed")
                l.clc_actual_percent = dt.Rows(i)("clc_actual_percent")
                l.invoice_bill_percent = dt.Rows(i)("invoice_bill_percent")
                l.invoice_bill_fees = dt.Rows(i)("invoice_bill_fees")
                l.clc_invoiced_fees_remaining = dt.Rows(i)("clc_invoiced_fees_remaining")
                l.node_expanded_for_billing = dt.Rows(i)("node_expanded_for_billing")
                l.flag_show_on_invoice = dt.Rows(i)("flag_show_on_invoice")
                ' A phase is billed from time when it is hourly itself or when the invoice method
                ' is Hourly Rate or Multiple of DSE/DPE; otherwise it is billed its fixed fee.
                ' Example: a fixed-fee phase on an Hourly Rate invoice still takes its amount from
                ' time slips.
                If dt.Rows(i)("flag_hourly_fee") = 1 Or (objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE") Then
                    ' Sums the rounded invoiced_amount of type-1 slips on this phase and invoice
                    ' whose job code is one of the project's capped codes. The project and invoice
                    ' GUIDs are wrapped in braces inside the literals.
                    sqlStr = "SELECT ROUND(SUM(te.invoiced_amount),2) FROM time_expense te WHERE te.phase_id = '" & dt.Rows(i)("project_phase_id").ToString() & "' AND te.slip_type_id = 1" & _
                        " AND te.job_code_id IN (SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.project_id = '{" & objinv.project_id.ToString() & "}' AND pj.flag_cap = 1)" & _
                        " AND te.invoice_id = '{" & objinv.invoice_id.ToString() & "}'"
                    val = gf_ExecuteQueryScalar(sqlStr, System.Web.HttpContext.Current.Session("cnGlobal"))
                    ' A non-numeric result becomes an amount of 0.
                    If Not IsNumeric(val) Then
                        val = 0
                    End If
                    l.amount = val
                Else
                    l.amount = dt.Rows(i)("fee")
                    l.flag_cap = 1

                End If
                ' Each line gets a fresh GUID before saving; the id is needed later to update this
                ' same row.
                l.invoice_lineitem_id = System.Guid.NewGuid
                l.gf_Save()

                ' Only leaf phases have their budget_fees_fixed and flag_hourly_fee written back
                ' through Update_project_phase. A leaf phase is one that no row in this result
                ' names as parent_id.
                If dt.Select("parent_id = '" & dt.Rows(i)("project_phase_id").ToString() & "'").Length = 0 Then
                    Dim n As New project_phase With {.budget_fees_fixed = dt.Rows(i)("clc_budget_fees_fixed")}
                    n.project_phase_id = dt.Rows(i)("project_phase_id")
                    n.flag_hourly_fee = CInt(dt.Rows(i)("flag_hourly_fee"))
                    n.Update_project_phase(System.Guid.Parse(dt.Rows(i)("project_phase_id").ToString()), False)
                End If

                ' The remaining fee is read back from project_phase after that update and copied
                ' onto the saved line. The line therefore carries the phase value stored at this
                ' point, not the one selected at the top of the loop.
                sqlStr = "SELECT clc_invoiced_fees_remaining FROM project_phase WHERE project_phase_id = '" & dt.Rows(i)("project_phase_id").ToString() & "'"

                ' sqlStr is reused to hold the scalar result, and only a numeric value triggers
                ' the UPDATE.
                sqlStr = gf_ExecuteQueryScalar(sqlStr, System.Web.HttpContext.Current.Session("cnGlobal"))
                If IsNumeric(sqlStr) = True Then
                    sqlStr = "UPDATE invoice_lineitems SET clc_invoiced_fees_remaining = " & sqlStr & " WHERE invoice_lineitem_id = '" & l.invoice_lineitem_id.ToString() & "'"
                    sqlStr = gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sqlStr)
                End If

                l = Nothing
            Next
        End If

        ' Second pass: the project's job codes whose flag_cap is NULL or 0, in sort order. Each
        ' can become its own line item.
        sqlStr = "SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.ol_client_id = " & objinv.ol_client_id &
                      " AND pj.project_id = '{" & objinv.project_id.ToString() & "}' AND (pj.flag_cap IS NULL OR pj.flag_cap = 0) ORDER BY pj.sort_order ASC"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlStr)
        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                sqlStr = "SELECT ROUND(SUM(t.invoiced_amount),2) as amt FROM time_expense t WHERE t.ol_client_id = " & objinv.ol_client_id & " AND t.invoice_id = '{" & objinv.invoice_id.ToString() & "}' AND t.slip_type_id = 1" & _
                    " AND t.job_code_id = '" & dt.Rows(i)("project_job_code_id").ToString() & "'"

                ' A job code gets a line only when its summed invoiced_amount for type-1 slips on
                ' this invoice is numeric. Codes whose sum is not numeric get no line at all,
                ' rather than a zero line.
                val = gf_ExecuteQueryScalar(sqlStr, System.Web.HttpContext.Current.Session("cnGlobal"))
                If IsNumeric(val) = True Then
                    l = New InvoiceLineItem
                    l.invoice_id = objinv.invoice_id
                    l.ol_client_id = objinv.ol_client_id
                    l.project_id = objinv.project_id
                    l.project_jobcode_id = dt.Rows(i)("project_job_code_id")
                    l.amount = val
                    l.invoice_lineitem_id = System.Guid.NewGuid
                    l.gf_Save()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns what is still owed from earlier invoices: total invoice_amount for the project minus
    ''' positive transaction amounts already attached to an invoice. Items flagged
    ''' flag_retainer_payment_to and Overpayment or Refund types are excluded. Example: invoices of
    ''' 1000 and 500 with 600 paid against them give 900.
    ''' </summary>
    Private Shared Function calculatePreviousBalance(pOlClientID As String, pProjID As String) As Double
        Dim bal As String

        bal = gf_ExecuteQueryScalar("SELECT SUM(ISNULL(invoice_amount, 0)) - " &
                               "(SELECT ISNULL(SUM(amount), 0) FROM transaction_items " &
                                       "WHERE project_id = " & "'" & Replace(pProjID, "'", "''") & "' AND                    " &
                                       "ISNULL(flag_retainer_payment_to, 0) = 0 AND                                " &
                                                   "ISNULL(amount, 0) > 0 AND                                                  " &
                                                   "trans_type <> 'Overpayment' AND                                            " &
                                            "trans_type <> 'Refund' AND                                                 " &
                                                   "invoice_id_on IS NOT NULL                                                  " &
                                                   ") FROM  invoice WHERE project_id = '" & Replace(pProjID, "'", "''") & "'", System.Web.HttpContext.Current.Session("cnGlobal"))

        ' An empty or non-numeric result gives 0, for example the NULL sum when the project has no
        ' invoices.
        If bal = String.Empty Or Not IsNumeric(bal) Then
            bal = 0
        End If
        ' The value is converted with CDec and widened to the Double return type.
        Return CDec(bal)
    End Function
    ''' <summary>
    ''' Adds the time, expense, fixed-fee and hourly basic-service parts into tax1Total and
    ''' tax2Total, sums those into taxTotal, and loads the client's two tax labels. Always returns
    ''' True.
    ''' </summary>
    Private Shared Function calculateTax(ByRef objinv As Invoice) As Boolean
        Dim old As String
        objinv.tax1Total = objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1 + objinv.hourlyBasicSvcTax1
        objinv.tax2Total = objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2 + objinv.hourlyBasicSvcTax2
        objinv.taxTotal = objinv.tax1Total + objinv.tax2Total
        ' Both labels come back in one scalar joined by the two-character separator "|.", which is
        ' split below.
        old = gf_ExecuteQueryScalar("SELECT tax_label1 + '|.' + tax_label2 FROM tax WHERE ol_client_id = " & objinv.ol_client_id, System.Web.HttpContext.Current.Session("cnGlobal"))
        ' With no tax result for the client, the labels default to PST and GST. Otherwise the text
        ' before the separator is label 1 and the text after it is label 2, so "A|.B" gives A and
        ' B.
        If old = String.Empty Then
            objinv.taxLabel1 = "PST"
            objinv.taxLabel2 = "GST"
        Else
            objinv.taxLabel1 = old.Split(New String() {"|."}, StringSplitOptions.None)(0)
            objinv.taxLabel2 = old.Split(New String() {"|."}, StringSplitOptions.None)(1)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Splits the project's open credit items (flag_credit = 1, invoice_id_on NULL) by whether they
    ''' already name an invoice. Those with invoice_id go to credits and those without go to
    ''' creditsForInvoice, each with its sign flipped, so a stored 50 adds -50. Always returns True.
    ''' </summary>
    Private Shared Function calculateCredits(ByRef objinv As Invoice) As Boolean
        Dim sqlStr As String
        Dim dt As New DataTable
        sqlStr = "SELECT TI.transaction_item_id, invoice_id, amount" &
          " FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id &
          " AND TI.project_id = " & "'{" & objinv.project_id.ToString() & "}'" & " AND TI.flag_credit = 1 AND TI.invoice_id_on IS NULL"

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlStr)

        ' When rows exist, the amounts are added onto the current values of credits and
        ' creditsForInvoice; only the no-row branch sets them to zero.
        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                If dt.Rows(i)("invoice_id").ToString() <> "" Then
                    objinv.credits += dt.Rows(i)("amount") * -1
                Else
                    objinv.creditsForInvoice += dt.Rows(i)("amount") * -1
                End If
            Next
        Else

            objinv.credits = 0
            objinv.creditsForInvoice = 0
        End If

        Return True
    End Function
    ''' <summary>
    ''' Totals the project's open refund items (flag_refund = 1) into refunds and forces the result
    ''' to zero or below. A sum of 75 is stored as -75, while a negative sum is kept as is. Always
    ''' returns True.
    ''' </summary>
    Private Shared Function calculateRefunds(ByRef objinv As Invoice) As Boolean
        Dim val As String
        val = gf_ExecuteQueryScalar("SELECT SUM(TI.amount)" &
             " FROM [transaction_items] TI WHERE TI.ol_client_id = " & objinv.ol_client_id & " AND TI.project_id = " & "'{" & objinv.project_id.ToString() & "}' AND TI.flag_refund = 1 " &
             "AND TI.invoice_id_on IS null ", System.Web.HttpContext.Current.Session("cnGlobal"))

        If Not IsNumeric(val) Then
            val = 0
        End If
        If val > 0 Then val = val * -1
        objinv.refunds = val
        Return True
    End Function


    ''' <summary>
    ''' Computes the project's whole retainer balance from every Retainer item, whether or not it is
    ''' on an invoice. Items flagged as payment to the retainer add, and items whose transaction
    ''' draws from the retainer (flag 1) subtract. Flags 2 or 3 add their amount unchanged, and
    ''' other rows are NULL, which SUM ignores. Example: 1000 paid in and 300 drawn gives 700.
    ''' </summary>
    Private Shared Function calculateRetainerBalance(ByRef objinv As Invoice) As Boolean
        Dim val As String
        val = gf_ExecuteQueryScalar("SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 " &
                                                     "THEN T.amount " &
                                                     "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR " &
                                                     "T.flag_retainer_payment_to = 0) AND TT.flag_payment_from_retainer = 1 " &
                                                     "THEN T.amount * -1 " &
                                                     "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR " &
                                                     "T.flag_retainer_payment_to = 0) AND (TT.flag_payment_from_retainer = 2 OR " &
                                                     "TT.flag_payment_from_retainer = 3) " &
                                                     "THEN T.amount " &
                                                   "ELSE NULL " &
                                              "END) AS 'Retainer' " &
                                              "FROM transaction_table TT INNER JOIN transaction_items t ON TT.trans_id = t.trans_id  " &
                                              "WHERE t.ol_client_id = " & objinv.ol_client_id & " AND t.project_id = " & "'{" & objinv.project_id.ToString() & "}'", System.Web.HttpContext.Current.Session("cnGlobal"))
        ' A non-numeric result is stored as a zero balance.
        If Not IsNumeric(val) Then
            val = 0
        End If
        objinv.retainerBalance = val
        Return True
    End Function
    ''' <summary>
    ''' Sums open items of transactions flagged flag_refund_retainer = 1 or
    ''' flag_payment_from_retainer = 2 into retainerRefund, made zero or negative as in
    ''' calculateRefunds. Flag 2 items therefore count here and also add in
    ''' calculateRetainerBalance.
    ''' </summary>
    Private Shared Function calculateRetainerRefund(ByRef objinv As Invoice) As Boolean
        Dim val As String
        val = gf_ExecuteQueryScalar("SELECT SUM(TI.amount)" &
                                    " FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id" &
                                    " WHERE T.ol_client_id  = " & objinv.ol_client_id & " AND T.project_id = " & "'{" & objinv.project_id.ToString() & "}' AND (T.flag_refund_retainer = 1 OR flag_payment_from_retainer = 2)" &
                                    " AND TI.invoice_id_on IS null", System.Web.HttpContext.Current.Session("cnGlobal"))

        If Not IsNumeric(val) Then
            val = 0
        End If
        If val > 0 Then val = val * -1
        objinv.retainerRefund = val
        Return True
    End Function

    ''' <summary>
    ''' Unassigned payments from the retainer (flag 1), with the sign flipped. Items that have an
    ''' invoice_id go to retainerFrom. Only items without one go to retainerFromForInvoice, and add
    ''' to payments when the retainer is hidden.
    ''' </summary>
    Private Shared Function calculateRetainer_from(ByRef objinv As Invoice)
        ' Both totals start at zero, so the loop accumulates from a clean value. payments is not
        ' reset here; hidden-retainer amounts are added to whatever it already holds.
        Dim sqlStr As String
        Dim dt As New DataTable
        objinv.retainerFrom = 0
        objinv.retainerFromForInvoice = 0

        ' Selects open items of this project's transactions flagged flag_payment_from_retainer =
        ' 1. Client and project are both filtered on the transaction table.
        sqlStr = "SELECT TI.transaction_item_id, invoice_id, TI.amount" &
             " FROM [transaction_items] TI INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id WHERE T.ol_client_id = " & objinv.ol_client_id &
             " AND T.project_id = " & "'{" & objinv.project_id.ToString() & "}' AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL"

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlStr)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                ' Example: an open item of 200 with no invoice_id adds -200 to
                ' retainerFromForInvoice. If showRetainer is "hide", it also adds -200 to
                ' payments.
                If dt.Rows(i)("invoice_id").ToString <> String.Empty Then
                    objinv.retainerFrom += dt.Rows(i)("amount") * -1
                Else
                    objinv.retainerFromForInvoice += dt.Rows(i)("amount") * -1
                    ' With the retainer hidden, the item's own amount is added to payments. When it is
                    ' shown, the balance adds the retainer totals instead.
                    If objinv.showRetainer = "hide" Then
                        objinv.payments += dt.Rows(i)("amount") * -1
                    End If
                End If
            Next
        Else
            objinv.retainerFrom = 0
            objinv.retainerFromForInvoice = 0
        End If

        Return True
    End Function
    ''' <summary>
    ''' Sums open items into retainerTo when their transaction is flagged as payment to the retainer
    ''' or has flag_payment_from_retainer 3. The sign is kept as stored, not forced negative as in
    ''' the refund totals. The project filter is on the item while the client filter is on the
    ''' transaction. Flag 3 items also add in calculateRetainerBalance.
    ''' </summary>
    Private Shared Function calculateRetainer_to(ByRef objinv As Invoice)
        Dim val As String

        val = gf_ExecuteQueryScalar("SELECT SUM(TI.amount)" &
                                    " FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id" &
                                    " WHERE T.ol_client_id = " & objinv.ol_client_id &
                                    " AND TI.project_id = " & "'{" & objinv.project_id.ToString() & "}'" & " AND (T.flag_payment_to_retainer = 1 OR ISNULL(T.flag_payment_from_retainer,0) = 3) " &
                                    " AND TI.invoice_id_on IS NULL;", System.Web.HttpContext.Current.Session("cnGlobal"))

        ' A non-numeric result leaves retainerTo at 0.
        If Not IsNumeric(val) Then
            val = 0
        End If
        objinv.retainerTo = val

        Return True
    End Function

End Class

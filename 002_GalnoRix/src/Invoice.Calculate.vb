' Computes an invoice's fixed-fee, tax, credit, refund, retainer and previous-balance totals, and
' writes line items and transaction links for an invoice. Each calculate method reads rows for the
' invoice's ol_client_id and project_id, writes the results into fields of the Invoice passed in,
' and returns True. Every query runs on the SqlConnection stored in the session under "cnGlobal".
' Some queries bind SqlParameters through getParamDataTable and getParamScalar; others build SQL
' text for gf_GetDataTable2, gf_ExecuteQueryScalar and gf_ExecuteQuery. createInvoiceLineItems
' sums time_expense rows by invoice_id, so those rows must already carry the invoice id when it
' runs.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data.OleDb


Partial Public Class Invoice


#Region "Methodes"
   ''' <summary>
   ''' Resets the eight fixed-fee totals, sums amount columns of ds_fixedFees table 0 by position,
   ''' then copies the percentage totals from gf_GetProjBudDetails. The percentage fields stay 0
   ''' when that lookup returns Nothing, returns no rows, or has a NULL BudPer.
   ''' </summary>
   Private Shared Function calculateFixedFeeTotal(ByRef objinv As Invoice) As Boolean
      Dim lo_row_cnt As Integer
      Dim dt_futurefees As New DataTable
      ' When table 0 is Nothing the row count stays 0, the loop below is skipped and every amount
      ' total stays zero.
      If objinv.ds_fixedFees.Tables(0) IsNot Nothing Then
         lo_row_cnt = objinv.ds_fixedFees.Tables(0).Rows.Count
      End If

      ' Zeroing first makes a repeated call recompute the totals instead of adding onto the
      ' previous results.
      objinv.fixedFeeTotal = 0
      objinv.fixedFeeTotalBudgetPer = 0
      objinv.fixedFeeTotalBudget = 0
      objinv.fixedFeeTotalPreviousPer = 0
      objinv.fixedFeeTotalPrevious = 0
      objinv.fixedFeeTotalBillPer = 0
      objinv.fixedFeeTotalBill = 0
      objinv.fixedFeeTotalRemain = 0

      ' Columns are read by ordinal: 3 budget, 5 previously invoiced, 7 bill, 8 remaining. Column
      ' 7 feeds both fixedFeeTotal and fixedFeeTotalBill, so rows with 100 and 50 there set both
      ' fields to 150.
      For lo_ind = 0 To lo_row_cnt - 1

         objinv.fixedFeeTotal += objinv.ds_fixedFees.Tables(0).Rows(lo_ind)(7)
         objinv.fixedFeeTotalBudget += objinv.ds_fixedFees.Tables(0).Rows(lo_ind)(3)
         objinv.fixedFeeTotalPrevious += objinv.ds_fixedFees.Tables(0).Rows(lo_ind)(5)
         objinv.fixedFeeTotalBill += objinv.ds_fixedFees.Tables(0).Rows(lo_ind)(7)
         objinv.fixedFeeTotalRemain += objinv.ds_fixedFees.Tables(0).Rows(lo_ind)(8)
      Next

      dt_futurefees = gf_GetProjBudDetails()

      If dt_futurefees IsNot Nothing Then

         ' An aggregate query without GROUP BY returns one row even when no phase matches, with
         ' NULL sums. Testing BudPer for DBNull catches that case, and the three percentages then
         ' stay 0.
         If dt_futurefees.Rows.Count > 0 AndAlso Not IsDBNull(dt_futurefees.Rows(0)("BudPer")) Then
            objinv.fixedFeeTotalBudgetPer = dt_futurefees.Rows(0)("BudPer")
            objinv.fixedFeeTotalPreviousPer = dt_futurefees.Rows(0)("PrevInvdAmt")
            objinv.fixedFeeTotalBillPer = dt_futurefees.Rows(0)("InvBillPer")
         End If
      End If

      Return True
   End Function
   ''' <summary>
   ''' Returns one aggregate row over the leaf phases (node_has_children not 1) of the session's
   ''' project. The row holds the summed budget, bill and invoiced percentages, the summed fixed
   ''' budget fees, the largest user total budget and the largest budget-by-percent flag. Client and
   ''' project come from session keys "gs_ol_client" and "pid". Any exception, including the one
   ''' ToString raises when "pid" is missing, makes the result Nothing, so callers must check for
   ''' it.
   ''' </summary>
   Public Shared Function gf_GetProjBudDetails() As DataTable
      Dim lo_sql As String
      Dim lo_dt As New DataTable

      lo_sql = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
      lo_sql += "As PrevInvdAmt, SUM(ISNULL(budget_fees_fixed, 0)) As ssTotalBudFee, MAX(ISNULL(user_total_budget_fees, 0)) As TotalBudFee, MAX(flag_set_budget_by_percent) "
      lo_sql += "As BudByPerc FROM project_phase INNER JOIN project ON "
      lo_sql += "project_phase.project_id = project.project_id WHERE project_phase.ol_client_id = @ol_client_id"
      lo_sql += " AND project_phase.project_id = @project_id AND ISNULL(project_phase.node_has_children, 0) <> 1"
      Try
         lo_dt = getParamDataTable(lo_sql,
                                   New SqlParameter("@ol_client_id", HttpContext.Current.Session("gs_ol_client")),
                                   New SqlParameter("@project_id", HttpContext.Current.Session("pid").ToString))
      Catch ex As Exception
         lo_dt = Nothing
      End Try
      Return lo_dt
   End Function

   ''' <summary>
   ''' Runs a parameterized query on the session connection and returns the filled table. It does
   ''' not open the connection: SqlDataAdapter.Fill opens a closed connection and closes it
   ''' afterwards, and leaves an already open one open.
   ''' </summary>
   Private Shared Function getParamDataTable(pSql As String, ParamArray pParams() As SqlParameter) As DataTable
      Dim lo_cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
      Using lo_cmd As New SqlCommand(pSql, lo_cn)
         lo_cmd.Parameters.AddRange(pParams)
         Using lo_da As New SqlDataAdapter(lo_cmd)
            Dim lo_dt As New DataTable
            lo_da.Fill(lo_dt)
            Return lo_dt
         End Using
      End Using
   End Function

   ''' <summary>
   ''' Returns the first column of the first row as text, or an empty string when there are no rows
   ''' or the value is NULL. The connection is opened only if it was found closed, and the Finally
   ''' block closes it again, so the caller's connection state is restored even when the query
   ''' throws.
   ''' </summary>
   Private Shared Function getParamScalar(pSql As String, ParamArray pParams() As SqlParameter) As String
      Dim lo_cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
      Dim lo_wasClosed As Boolean = (lo_cn.State = ConnectionState.Closed)
      Using lo_cmd As New SqlCommand(pSql, lo_cn)
         lo_cmd.Parameters.AddRange(pParams)
         If lo_wasClosed Then lo_cn.Open()
         Try
            Dim lo_result As Object = lo_cmd.ExecuteScalar()
            If lo_result Is Nothing OrElse IsDBNull(lo_result) Then Return String.Empty
            Return lo_result.ToString
         Finally
            If lo_wasClosed Then lo_cn.Close()
         End Try
      End Using
   End Function

   ''' <summary>
   ''' Attaches every transaction item of the project that has no invoice_id_on to the given
   ''' invoice. Each row is mapped onto a TransactionItem by gf_FillObjectProperties, given the
   ''' invoice id, marked BoState.Old and saved one at a time with gf_Save.
   ''' </summary>
   Private Shared Sub setTransactionsOnInvoice(pOlClientID As String, pProjID As String, pInvID As Guid)
      Dim lo_dt_trans As New DataTable
      Dim lo_sql As String

      lo_sql = "SELECT * FROM transaction_items WHERE ol_client_id = @ol_client_id AND project_id = @project_id AND invoice_id_on IS NULL"
      lo_dt_trans = getParamDataTable(lo_sql,
                                      New SqlParameter("@ol_client_id", pOlClientID),
                                      New SqlParameter("@project_id", pProjID))

      If lo_dt_trans IsNot Nothing Then
         If lo_dt_trans.Rows.Count > 0 Then
            For lo_ind = 0 To lo_dt_trans.Rows.Count - 1
               Dim objTransItem = New TransactionItem
               Call gf_FillObjectProperties(objTransItem, lo_dt_trans.Rows(lo_ind))

               objTransItem.invoice_id_on = pInvID
               objTransItem.State = BoState.Old
               objTransItem.gf_Save()

            Next lo_ind
         End If
      End If

   End Sub
   Private Shared Sub createInvoiceLineItems(objinv As Invoice)
      Dim lo_ln_item As InvoiceLineItem
      Dim lo_dt As New DataTable
      Dim lo_sql As String
      Dim lo_temp As String
      ' Fee is rounded to two decimals. node_expanded_for_billing is multiplied by -1, so a stored
      ' -1 becomes 1. Rows come in sort_order, which is the order the line items are saved.
      lo_sql = "SELECT PP.project_phase_id, ISNULL(PP.flag_hourly_fee,0) AS flag_hourly_fee, " &
                  "ROUND(COALESCE(PP.invoice_bill_fees,0),2) as fee, " &
                  "ISNULL(clc_budget_percent,0) As clc_budget_percent, " &
                  "ISNULL(budget_fees_fixed,0) As clc_budget_fees_fixed, " &
                  "ISNULL(clc_actual_percent,0) As clc_actual_percent, " &
                  "ISNULL(clc_invoiced_percent,0) As clc_invoiced_percent, " &
                  "ISNULL(invoice_bill_percent,0) As invoice_bill_percent, " &
                  "ISNULL(invoice_bill_fees,0) As invoice_bill_fees, " &
                  "ISNULL(clc_invoiced_fees_remaining,0) As clc_invoiced_fees_remaining, " &
                  "ISNULL(clc_invoiced_fees_fixed,0) As clc_invoiced_fees_fixed, " &
                  "ISNULL(node_expanded_for_billing, 0) * -1 As node_expanded_for_billing, " &
                  "ISNULL(flag_show_on_invoice, 0) As flag_show_on_invoice, parent_id " &
                                "FROM project_phase PP WHERE PP.ol_client_id = " & objinv.ol_client_id &
                                " AND PP.project_id = '" & objinv.project_id.ToString & "' ORDER BY PP.sort_order ASC"


      lo_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lo_sql)

      If lo_dt IsNot Nothing Then
         For lo_ind = 0 To lo_dt.Rows.Count - 1
            lo_ln_item = New InvoiceLineItem

            ' Phases not flagged hourly are marked as cap here. The Else branch below also sets
            ' the flag for every phase that uses its stored fee.
            If lo_dt.Rows(lo_ind)("flag_hourly_fee") <> 1 Then
               lo_ln_item.flag_cap = 1
            End If
            lo_ln_item.invoice_id = objinv.invoice_id
            lo_ln_item.ol_client_id = objinv.ol_client_id
            lo_ln_item.project_id = objinv.project_id
            lo_ln_item.project_phase_id = lo_dt.Rows(lo_ind)("project_phase_id")
            lo_ln_item.clc_budget_percent = lo_dt.Rows(lo_ind)("clc_budget_percent")
            lo_ln_item.clc_budget_fees_fixed = lo_dt.Rows(lo_ind)("clc_budget_fees_fixed")
            lo_ln_item.clc_actual_percent = lo_dt.Rows(lo_ind)("clc_actual_percent")
            lo_ln_item.clc_invoiced_percent = lo_dt.Rows(lo_ind)("clc_invoiced_percent")
            lo_ln_item.clc_invoiced_fees_fixed = lo_dt.Rows(lo_ind)("clc_invoiced_fees_fixed")

            lo_ln_item.clc_budget_fees_fixed = lo_dt.Rows(lo_ind)("clc_budget_fees_fixed")
            lo_ln_item.clc_actual_percent = lo_dt.Rows(lo_ind)("clc_actual_percent")
            lo_ln_item.invoice_bill_percent = lo_dt.Rows(lo_ind)("invoice_bill_percent")
            lo_ln_item.invoice_bill_fees = lo_dt.Rows(lo_ind)("invoice_bill_fees")
            lo_ln_item.clc_invoiced_fees_remaining = lo_dt.Rows(lo_ind)("clc_invoiced_fees_remaining")

            lo_ln_item.node_expanded_for_billing = lo_dt.Rows(lo_ind)("node_expanded_for_billing")
            lo_ln_item.flag_show_on_invoice = lo_dt.Rows(lo_ind)("flag_show_on_invoice")

            ' Hourly phases take their amount from this invoice's time. So does every phase when
            ' invoice_method is "Hourly Rate" or "Multiple of DSE/DPE". The amount is the rounded
            ' sum of time_expense slips of type 1 on the phase, counting only job codes with
            ' flag_cap = 1. All other phases use their stored invoice_bill_fees.
            If lo_dt.Rows(lo_ind)("flag_hourly_fee") = 1 Or (objinv.invoice_method = "Hourly Rate" Or objinv.invoice_method = "Multiple of DSE/DPE") Then
               lo_sql = "SELECT ROUND(SUM(te.invoiced_amount),2) FROM time_expense te " &
                    "WHERE te.phase_id = '" & lo_dt.Rows(lo_ind)("project_phase_id").ToString & "' AND te.slip_type_id = 1 AND te.job_code_id " &
                    "IN (SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.project_id = '{" & objinv.project_id.ToString &
                    "}' AND pj.flag_cap = 1) AND te.invoice_id = '{" & objinv.invoice_id.ToString & "}'"


               lo_temp = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))
               ' A phase with no matching slips sums to NULL, so the result is not numeric and the
               ' amount becomes 0.
               If Not IsNumeric(lo_temp) Then lo_temp = 0
               lo_ln_item.amount = lo_temp
            Else
               lo_ln_item.amount = lo_dt.Rows(lo_ind)("fee")
               lo_ln_item.flag_cap = 1
            End If

            ' The id is set before saving so the UPDATE below can find this line item.
            lo_ln_item.invoice_lineitem_id = Guid.NewGuid
            lo_ln_item.gf_Save()

            'Select phases that do not have children
            If lo_dt.Select("parent_id = '" & lo_dt.Rows(lo_ind)("project_phase_id").ToString & "'").Length = 0 Then
               ' Runs only for leaf phases, those that no row names as parent_id. The phase's
               ' fixed budget fees, id and hourly flag go onto a project_phase, which is passed to
               ' Update_project_phase with False. The remaining-fees read below comes after this
               ' call, so it sees whatever the call wrote.
               Dim objPhase As New project_phase
               objPhase.budget_fees_fixed = lo_dt.Rows(lo_ind)("clc_budget_fees_fixed")
               objPhase.project_phase_id = lo_dt.Rows(lo_ind)("project_phase_id")
               objPhase.flag_hourly_fee = CInt(lo_dt.Rows(lo_ind)("flag_hourly_fee"))

               objPhase.Update_project_phase(Guid.Parse(lo_dt.Rows(lo_ind)("project_phase_id").ToString), False)

            End If

            'update invoice_lineitem clc_invoiced_fees_remaining
            lo_sql = "SELECT clc_invoiced_fees_remaining FROM project_phase WHERE project_phase_id = '" & lo_dt.Rows(lo_ind)("project_phase_id").ToString & "'"
            ' lo_sql is reused to hold the scalar result. The UPDATE runs only when that result is
            ' numeric, so a NULL value leaves the remaining fees the line item was saved with.
            lo_sql = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))
            If IsNumeric(lo_sql) Then
               lo_sql = "UPDATE invoice_lineitems SET clc_invoiced_fees_remaining = " & lo_sql & " WHERE invoice_lineitem_id = '" & lo_ln_item.invoice_lineitem_id.ToString & "'"
               lo_sql = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lo_sql)
            End If

            lo_ln_item = Nothing
         Next lo_ind
      End If

      'Create lineitem for expense
      lo_dt = New DataTable
      ' Selects the project's job codes whose flag_cap is NULL or 0, which the phase sums above
      ' leave out. Each gets its own line item, in sort_order.
      lo_sql = "SELECT pj.project_job_code_id FROM project_job_code pj WHERE pj.ol_client_id = " & objinv.ol_client_id &
         " AND pj.project_id = '{" & objinv.project_id.ToString & "}' AND (pj.flag_cap IS NULL OR pj.flag_cap = 0)" &
         " ORDER BY pj.sort_order ASC"

      lo_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lo_sql)

      If lo_dt.Rows.Count > 0 Then
         For lo_ind = 0 To lo_dt.Rows.Count - 1

            lo_sql = "SELECT ROUND(SUM(t.invoiced_amount),2) as amt FROM time_expense t" &
                                " WHERE t.ol_client_id = " & objinv.ol_client_id & " AND t.invoice_id = '{" & objinv.invoice_id.ToString & "}'" &
                                " AND t.slip_type_id = 1 AND t.job_code_id = '" & lo_dt.Rows(lo_ind)("project_job_code_id").ToString & "'"
            lo_temp = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))

            ' A job code with no invoiced type-1 slips sums to NULL, fails IsNumeric and gets no
            ' line item.
            If IsNumeric(lo_temp) Then
               lo_ln_item = New InvoiceLineItem
               lo_ln_item.invoice_id = objinv.invoice_id
               lo_ln_item.ol_client_id = objinv.ol_client_id
               lo_ln_item.project_id = objinv.project_id
               lo_ln_item.project_jobcode_id = lo_dt.Rows(lo_ind)("project_job_code_id")

               lo_ln_item.amount = lo_temp
               lo_ln_item.invoice_lineitem_id = Guid.NewGuid
               lo_ln_item.gf_Save()
            End If

         Next lo_ind
      End If


   End Sub
   ''' <summary>
   ''' Returns the sum of invoice_amount over the project's invoices, minus the positive item
   ''' amounts that are linked to an invoice and are not retainer payments, Overpayment or Refund.
   ''' For example, invoices of 1000 and 500 with 600 paid against them give 900. With no invoices
   ''' the SUM is NULL, the whole expression is NULL, and the result is 0.
   ''' </summary>
   Private Shared Function calculatePreviousBalance(pOlClientID As String, pProjID As String) As Double
      Dim lo_temp As String
      lo_temp = getParamScalar("SELECT SUM(ISNULL(invoice_amount, 0)) - (SELECT ISNULL(SUM(amount), 0) FROM transaction_items WHERE project_id = @project_id AND                    ISNULL(flag_retainer_payment_to, 0) = 0 AND                                ISNULL(amount, 0) > 0 AND                                                  trans_type <> 'Overpayment' AND                                            trans_type <> 'Refund' AND                                                 invoice_id_on IS NOT NULL                                                  ) FROM  invoice WHERE project_id = @project_id",
                               New SqlParameter("@project_id", pProjID))

      If lo_temp = String.Empty Or Not IsNumeric(lo_temp) Then lo_temp = 0
      Return CDec(lo_temp)
   End Function
   ''' <summary>
   ''' Adds the time, expense, fixed-fee and hourly basic-service parts of each tax, then reads the
   ''' two labels as one string joined by "|." and splits them back. For example, "HST|.GST" gives
   ''' taxLabel1 "HST" and taxLabel2 "GST". An empty result falls back to PST and GST.
   ''' </summary>
   Private Shared Function calculateTax(ByRef objinv As Invoice) As Boolean
      Dim lo_sql As String
      'calculate taxes
      objinv.tax1Total = objinv.timeTax1 + objinv.expenseTax1 + objinv.fixedFeeTax1 + objinv.hourlyBasicSvcTax1
      objinv.tax2Total = objinv.timeTax2 + objinv.expenseTax2 + objinv.fixedFeeTax2 + objinv.hourlyBasicSvcTax2
      objinv.taxTotal = objinv.tax1Total + objinv.tax2Total

      'get taxlabels from country_setup
      lo_sql = "SELECT tax_label1 + '|.' + tax_label2 FROM tax WHERE ol_client_id = " & objinv.ol_client_id
      lo_sql = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))
      If lo_sql = String.Empty Then
         objinv.taxLabel1 = "PST"
         objinv.taxLabel2 = "GST"
      Else
         objinv.taxLabel1 = lo_sql.Split(New String() {"|."}, StringSplitOptions.None)(0)
         objinv.taxLabel2 = lo_sql.Split(New String() {"|."}, StringSplitOptions.None)(1)
      End If
      Return True
   End Function
   ''' <summary>
   ''' Splits the project's open credit items, those with flag_credit 1 and no invoice_id_on. Items
   ''' with an invoice_id go to credits and the others to creditsForInvoice, each with its sign
   ''' flipped, so a credit of 50 adds -50. The totals are reset only when no rows are found;
   ''' otherwise amounts are added to whatever the fields already hold.
   ''' </summary>
   Private Shared Function calculateCredits(ByRef objinv As Invoice) As Boolean
      Dim dt_credits As New DataTable
      Dim lo_sql As String

      lo_sql = "SELECT TI.transaction_item_id, invoice_id, amount FROM [transaction_items] TI" _
                             & " WHERE TI.ol_client_id = " & objinv.ol_client_id _
                             & " AND TI.project_id = '{" & objinv.project_id.ToString & "}'" _
                             & " AND TI.flag_credit = 1 AND TI.invoice_id_on IS NULL"

      dt_credits = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lo_sql)
      If dt_credits.Rows.Count > 0 Then
         For lo_ind = 0 To dt_credits.Rows.Count - 1
            If dt_credits.Rows(lo_ind)("invoice_id").ToString <> "" Then
               objinv.credits += dt_credits.Rows(lo_ind)("amount") * -1
            Else
               objinv.creditsForInvoice += dt_credits.Rows(lo_ind)("amount") * -1
            End If
         Next lo_ind
      Else
         objinv.credits = 0
         objinv.creditsForInvoice = 0
      End If

      Return True
   End Function
   ''' <summary>
   ''' Sums the project's open refund items. A positive total is stored negated, so 120 becomes
   ''' -120, and a negative sum is kept as it is. No matching items give a non-numeric result, and
   ''' refunds becomes 0.
   ''' </summary>
   Private Shared Function calculateRefunds(ByRef objinv As Invoice) As Boolean
      Dim lo_sql, lo_refund As String

      lo_sql = "SELECT SUM(TI.amount) FROM [transaction_items] TI" _
                      & " WHERE TI.ol_client_id = " & objinv.ol_client_id _
                      & " AND TI.project_id = '{" & objinv.project_id.ToString & "}'" _
                      & " AND TI.flag_refund = 1 AND TI.invoice_id_on IS null "

      lo_refund = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))
      If Not IsNumeric(lo_refund) Then lo_refund = 0
      If lo_refund > 0 Then
         lo_refund = lo_refund * -1
      End If

      objinv.refunds = lo_refund
      Return True
   End Function
   ''' <summary>
   ''' The CASE decides each item's sign. Retainer items paid to the retainer add their amount.
   ''' Other retainer items subtract when their transaction's flag_payment_from_retainer is 1 and
   ''' add when it is 2 or 3. Everything else is NULL, which SUM ignores. For example, a 1000
   ''' deposit and a 300 draw give 700. Items count whether or not they are linked to an invoice.
   ''' </summary>
   Private Shared Function calculateRetainerBalance(ByRef objinv As Invoice) As Boolean
      Dim lo_sql, lo_retainerBalance As String
      lo_sql = "SELECT SUM (CASE WHEN T.trans_type = 'Retainer' AND T.flag_retainer_payment_to = 1 THEN T.amount " & _
           "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) AND TT.flag_payment_from_retainer = 1 THEN T.amount * -1 " & _
           "WHEN T.trans_type = 'Retainer' AND (T.flag_retainer_payment_to IS NULL OR T.flag_retainer_payment_to = 0) AND (TT.flag_payment_from_retainer = 2 OR TT.flag_payment_from_retainer = 3) THEN T.amount ELSE NULL END) AS 'Retainer' " & _
           "FROM transaction_table TT INNER JOIN transaction_items t ON TT.trans_id = t.trans_id " & _
           " WHERE t.ol_client_id = " & objinv.ol_client_id & " AND t.project_id = '{" & objinv.project_id.ToString & "}'"

      lo_retainerBalance = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))
      If Not IsNumeric(lo_retainerBalance) Then lo_retainerBalance = 0
      objinv.retainerBalance = lo_retainerBalance
      Return True
   End Function
   Private Shared Function calculateRetainerRefund(ByRef objinv As Invoice) As Boolean
      Dim lo_sql, lo_retRefund As String
      ' Sums the amounts of the matching open items, and negates a positive total as in
      ' calculateRefunds.
      lo_sql = "SELECT SUM(TI.amount) FROM [transaction_table] T INNER JOIN [transaction_items] TI ON T.trans_id = TI.trans_id" _
                   & " WHERE T.ol_client_id  = " & objinv.ol_client_id _
                   & " AND T.project_id = '{" & objinv.project_id.ToString & "}'" _
                   & " AND (T.flag_refund_retainer = 1 OR flag_payment_from_retainer = 2) AND TI.invoice_id_on IS null"

      lo_retRefund = gf_ExecuteQueryScalar(lo_sql, HttpContext.Current.Session("cnGlobal"))
      ' No matching items yield a non-numeric result, and retainerRefund becomes 0.
      If Not IsNumeric(lo_retRefund) Then lo_retRefund = 0
      If lo_retRefund > 0 Then
         lo_retRefund = lo_retRefund * -1
      End If

      objinv.retainerRefund = lo_retRefund
      Return True
   End Function
   ''' <summary>
   ''' Both retainer totals are zeroed first. Rows with an invoice_id add to retainerFrom. Rows
   ''' without one add to retainerFromForInvoice and also raise payments, using
   ''' the row's amount when showRetainer is "hide" and retainerFrom otherwise.
   ''' </summary>
   Private Shared Function calculateRetainer_from(ByRef objinv As Invoice)
      Dim lo_sql As String
      Dim dt_payFromRetainer As New DataTable
      'Continue with calculations for invoice
      objinv.retainerFrom = 0
      objinv.retainerFromForInvoice = 0

      lo_sql = "SELECT TI.transaction_item_id, invoice_id, TI.amount FROM [transaction_items] TI" _
                              & " INNER JOIN [transaction_table] T ON T.trans_id = TI.trans_id" _
                              & " WHERE T.ol_client_id = " & objinv.ol_client_id _
                              & " AND T.project_id = '{" & objinv.project_id.ToString & "}'" _
                              & " AND T.flag_payment_from_retainer = 1 AND TI.invoice_id_on IS NULL"

      dt_payFromRetainer = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lo_sql)
      If dt_payFromRetainer IsNot Nothing AndAlso dt_payFromRetainer.Rows.Count > 0 Then
         For lo_ind = 0 To dt_payFromRetainer.Rows.Count - 1
            If dt_payFromRetainer.Rows(lo_ind)("invoice_id").ToString <> String.Empty Then
               ' Amounts are negated, so a draw of 400 adds -400.
               objinv.retainerFrom += dt_payFromRetainer.Rows(lo_ind)("amount") * -1
            Else
               objinv.retainerFromForInvoice += dt_payFromRetainer.Rows(lo_ind)("amount") * -1
               'Then the invoice itself is the retainer fee. Move the amount to payments
               'If RBhideRetainer was checked.
               If objinv.showRetainer = "hide" Then
                  objinv.payments += dt_payFromRetainer.Rows(lo_ind)("amount") * -1
               Else
                  ' Adds the running retainerFrom total as it stands at this row, not this row's
                  ' amount. The result therefore depends on how many invoice-linked rows came
                  ' earlier in the result set. If the first row has no invoice_id, retainerFrom is
                  ' still 0 and payments gains nothing.
                  objinv.payments += objinv.retainerFrom
               End If
            End If
         Next lo_ind
      Else
         objinv.retainerFrom = 0
         objinv.retainerFromForInvoice = 0
      End If
      Return True
   End Function
#End Region

End Class

' Reverses and finalizes a project's invoices in a SQL database, using the session connection
' "cnGlobal" for most queries. Deleting an invoice resets each affected Time_Expense slip and
' recomputes its totals. It then removes the invoice's line items, options and invoice row, and
' rolls back phase and project balances when the invoice was not a draft. It also unlinks
' transaction items and finishes with the Recal_Inv_Previous_Balance stored procedure. Finalizing
' takes the project's draft invoice, flags it, then runs finalizeSlips, fp_UpdatePhaseCals,
' checkOverPayments and checkCredits in that order. The last two apply unapplied overpayment or
' credit rows against the invoice amount and split any row larger than what is still due.
Imports System.Web

Partial Public Class Invoice


    ''' <summary>
    ''' isDraft picks which slips are reset. With True, every slip on the project whose image
    ''' contains slip_draft is reset, whatever invoice it is on. With False, only slip_billed slips
    ''' tied to this invoice are reset. iProjectID must parse as a Guid, because the stored
    ''' procedure call near the end uses Guid.Parse. If it does not parse, that throws after all the
    ''' deletes have already run. The function returns True whenever it reaches the end.
    ''' </summary>
    Public Shared Function deleteAnyInvoice(ByVal iInvoiceID As String, ByVal iProjectID As String, ByVal ol_client_id As String, Optional ByVal isDraft As Boolean = True) As Boolean
        Dim ts As New Time_Expense
        Dim sql As String
        Dim dt As New DataTable
        Dim lst As New ArrayList
        ' Single quotes are doubled so the IDs can sit inside the SQL string literals built below.
        Dim sqlInvoiceID As String = Replace(iInvoiceID, "'", "''")
        Dim sqlProjectID As String = Replace(iProjectID, "'", "''")
        If isDraft Then
            sql = "SELECT * From Time_Expense WHERE completion_image LIKE '%slip_draft%' AND project_id = '" & sqlProjectID & "'"
        Else
            sql = "SELECT * From Time_Expense WHERE completion_image LIKE '%slip_billed%' AND project_id = '" & sqlProjectID & "' AND invoice_id = '" & sqlInvoiceID & "'"
        End If

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
        If dt IsNot Nothing Then
            For i = 0 To dt.Rows.Count - 1
                ts = New Time_Expense
                ' lst names the Time_Expense properties that will be written. It is cleared for
                ' each row so ParamList carries only this slip's columns.
                lst.Clear()
                ' When the project needs approval, a null, empty or "0" flag_approved sends the
                ' slip back to complete, and anything else to approved. Without approval,
                ' charge_status_id 0 marks it no charge.
                If fnSlipApprovalRequird(iProjectID) Then
                    If (dt.Rows(i)("flag_approved") & "") = "" OrElse (dt.Rows(i)("flag_approved") & "") = "0" Then
                        ts.completion_image = "../AO_Images/slip_complete.png"
                    Else
                        ts.completion_image = "../AO_Images/slip_approved.png"
                    End If
                Else
                    If dt.Rows(i)("charge_status_id") = 0 Then
                        ts.completion_image = "../AO_Images/slip_nocharge.png"
                    Else
                        ts.completion_image = "../AO_Images/slip_complete.png"
                    End If
                End If
                lst.Add("completion_image")

                ts.markup = 0
                lst.Add("markup")

                ts.invoiced_amount = 0.0
                lst.Add("invoiced_amount")

                ' Example: rate_type_id 1 with hours 2.5 and bill_rate 80 gives total 200. Rate
                ' type 2 takes bill_rate itself as a flat total. A no-charge slip of slip_type_ID
                ' 1 gets 0. If no branch matches, total keeps the default of the new object and is
                ' not added to lst.
                If (dt.Rows(i)("charge_status_id") & "") = "0" And (dt.Rows(i)("slip_type_ID") & "") = "1" Then
                    ts.total = 0
                    lst.Add("total")
                    ts.total_with_tax = 0
                    lst.Add("total_with_tax")

                ElseIf (dt.Rows(i)("rate_type_id") & "") = "1" And IsNumeric(dt.Rows(i)("hours") & "") And IsNumeric(dt.Rows(i)("bill_rate") & "") Then
                    ts.total = dt.Rows(i)("hours") * dt.Rows(i)("bill_rate")
                    lst.Add("total")

                ElseIf (dt.Rows(i)("rate_type_id") & "") = "2" And IsNumeric(dt.Rows(i)("bill_rate")) Then
                    ts.total = dt.Rows(i)("bill_rate")
                    lst.Add("total")

                    ' The bill rate is a flat amount with no hour details, so markup does not make sense
                End If
                ' Tax1 applies unless tax_method is no_tax, and tax2 applies only with two_rates.
                ' Both add rate times total, and then total is added on. Example: total 200, tax1
                ' 0.05 and tax2 0.07 give 10 + 14, so total_with_tax becomes 224. With no tax it
                ' equals total.
                If (dt.Rows(i)("flag_tax1") & "") <> "" AndAlso (dt.Rows(i)("flag_tax1") & "") = True And IsNumeric(dt.Rows(i)("tax1") & "") And (dt.Rows(i)("tax_method") & "") <> "no_tax" Then
                    ts.total_with_tax = dt.Rows(i)("tax1") * ts.total
                End If
                If (dt.Rows(i)("flag_tax2") & "") <> "" AndAlso (dt.Rows(i)("flag_tax2") & "") = "True" And IsNumeric(dt.Rows(i)("tax2") & "") And (dt.Rows(i)("tax_method") & "") = "two_rates" Then
                    ts.total_with_tax += dt.Rows(i)("tax2") * ts.total
                End If
                'taxes
                ts.total_with_tax = ts.total + ts.total_with_tax
                lst.Add("total_with_tax")

                ' Clearing invoice_id and listing it detaches the slip from the invoice being
                ' removed.
                ts.invoice_id = Nothing
                lst.Add("invoice_id")

                ' time_expense_id is listed so the update can find the existing slip row.
                ts.time_expense_id = dt.Rows(i)("time_expense_id")
                lst.Add("time_expense_id")

                ' Only the columns collected in lst are written for this slip.
                ts.ParamList = lst
                ts.CreateUpdateTimeExpense(True, False)
            Next
        End If

        ' Amounts are summed per phase before the line items are deleted just below. After that
        ' delete, nothing would be left to roll back.
        sql = "SELECT SUM(ISNULL(amount,0)) AS amount, project_phase_id FROM invoice_lineitems WHERE invoice_id = '" & sqlInvoiceID & "' GROUP BY project_phase_id"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        sql = "DELETE From invoice_lineitems WHERE invoice_id = '" & sqlInvoiceID & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        ' Phase figures are reversed only for a non-draft invoice. Example: a phase whose line
        ' items sum to 1500 has clc_invoiced_fees_fixed lowered by 1500 and
        ' clc_invoiced_fees_remaining raised by 1500. Phases whose fixed figure is not above zero
        ' are left alone, and zero sums are skipped.
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) And Not isDraft Then
            For Each dr As DataRow In dt.Rows
                If dr("amount") <> 0 Then
                    sql = "UPDATE project_phase SET "
                    sql &= "clc_invoiced_fees_fixed = ISNULL(clc_invoiced_fees_fixed, 0) - " & dr("amount")
                    sql &= ", clc_invoiced_fees_remaining = ISNULL(clc_invoiced_fees_remaining, 0) + " & dr("amount")
                    sql &= " WHERE project_phase_id = '" & dr("project_phase_id").ToString & "' AND ISNULL(clc_invoiced_fees_fixed, 0) > 0"

                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

                    ' The percent is recomputed from the new fixed figure, treating a null budget
                    ' as 1. Example: fixed 3000 on budget 10000 gives 0.3. A budget of 0 excludes
                    ' the row, so there is no division by zero.
                    sql = "UPDATE project_phase SET clc_invoiced_percent = clc_invoiced_fees_fixed / ISNULL(budget_fees_fixed, 1) WHERE project_phase_id = '" & dr("project_phase_id").ToString & "' AND ISNULL(budget_fees_fixed, 1) <> 0"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
                End If
            Next

        End If

        If Not isDraft Then
            ' Lowers the project balance by the invoice amount through a join on invoice. It must
            ' run before the invoice row is deleted below, or the join finds nothing.
            sql = "UPDATE project SET clc_t_project_balance = ISNULL(clc_t_project_balance, 0) - ISNULL(invoice_amount, 0) from invoice WHERE "
            sql &= "project.project_id=invoice.project_id AND invoice.invoice_id= '" & sqlInvoiceID & "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
        End If

        ' Options are removed before the invoice row they belong to.
        sql = "DELETE From invoice_options WHERE invoice_id = '" & sqlInvoiceID & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        sql = "DELETE From invoice WHERE invoice_id = '" & sqlInvoiceID & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        ' Transaction items are kept but unlinked from the deleted invoice.
        sql = "UPDATE transaction_items SET invoice_id_on = null WHERE invoice_id_on = '" & sqlInvoiceID & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        ' done manually in a lot of places, so letting the sp that does all this work for us 
        ' while removing redundant code and making sure it is all consistant
        Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            ' The stored procedure runs on its own connection built from SQLNative, inside a
            ' transaction committed right after the single call.
            Dim cm As New SqlClient.SqlCommand
            If cn.State <> ConnectionState.Open Then cn.Open()
            Dim tr As SqlClient.SqlTransaction = cn.BeginTransaction()

            cm = cn.CreateCommand
            cm.Connection = cn
            cm.Transaction = tr

            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "Recal_Inv_Previous_Balance"

            cm.Parameters.Add(New SqlClient.SqlParameter("@in_proj", SqlDbType.UniqueIdentifier))
            ' Guid.Parse throws a FormatException if the project ID is not a GUID.
            cm.Parameters("@in_proj").Value = Guid.Parse(iProjectID)

            cm.ExecuteNonQuery()
            tr.Commit()
            cn.Close()
        End Using
        ' Appending "" turns a null scalar into an empty string before the project's contact ID is
        ' passed to gf_BillingColor.
        Dim strColour As String = gf_ExecuteQueryScalar("SELECT Contact_ID FROM Project WHERE Project_ID='" & sqlProjectID & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & ""

        Contact.gf_BillingColor(strColour)

        Return True
    End Function

    ''' <summary>
    ''' Looks up the project's invoice with flag_draft = 1. If none is found, the ID is empty and
    ''' nothing changes. The function still returns True, and since no return type is declared it
    ''' returns Object.
    ''' </summary>
    Public Shared Function finalizeInvoice(pProjID As String)
        Dim pInvID As String
        Dim sql As String

        Dim localClass As New SQLNative

        sql = "SELECT invoice_id from invoice WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND flag_draft=1"

        pInvID = gf_ExecuteQueryScalar(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        If pInvID <> "" Then
            ' Moves the invoice out of draft, marks it finalized and outstanding, and replaces
            ' invoice_number with alt_invoice_number whenever that is not null.
            sql = "UPDATE invoice set flag_draft = null, flag_finalized = 1, clc_outstanding = 1, invoice_number = ISNULL(alt_invoice_number, invoice_number) " &
                " WHERE invoice_id = '" & pInvID & "'"

            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

            ' Order matters here. Slips and phase calculations are settled first, then
            ' overpayments are applied before credits.
            finalizeSlips(pInvID)

            Call fp_UpdatePhaseCals(pProjID, pInvID, Action.Finalized)

            checkOverPayments(pProjID, pInvID.ToString)
            checkCredits(pProjID, pInvID.ToString)
        End If
        Return True
    End Function

    '-----	check for Payments and Overpayment and applied to Invoice 
    Private Shared Function checkOverPayments(pProjID As String, pInvID As String) As Boolean
        ' Available overpayment is the sum of Overpayment rows minus refunds (flag_refund = 1,
        ' type Refund). Rows are applied in table order against invoice_amount. A row that fits
        ' becomes a Payment on the invoice, and a larger row is split. If no invoice row is found,
        ' or the loop ends with neither early exit taken, control reaches End Function and returns
        ' False.
        Dim fullyPaid As Boolean
        Dim transPrevPays As Decimal
        Dim transBeforeAmount As Decimal
        Dim paidAmount As Decimal
        Dim pTrans As New TransactionItem
        Dim pInv As New Invoice
        Dim rsTrans As New DataTable
        Dim rsInv As New DataTable
        Dim sql As String
        Dim pAmount As Decimal
        Dim pTotPaid As Decimal
        Dim pRem As Decimal
        Dim sqlProjID As String = Replace(pProjID, "'", "''")

        sql = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & sqlProjID & "' AND flag_refund = 1 AND trans_type = 'Refund'"
        sql = gf_ExecuteQueryScalar(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        ' SUM over no rows yields NULL, which fails IsNumeric, so transPrevPays stays 0.
        If IsNumeric(sql) Then transPrevPays = CDec(sql)

        sql = "SELECT * FROM transaction_items WHERE project_id = '" & sqlProjID & "' AND trans_type = 'Overpayment'"
        rsTrans = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
        If rsTrans Is Nothing OrElse rsTrans.Rows.Count = 0 Then
            Return True
        End If

        transBeforeAmount = rsTrans.Compute("SUM(amount)", "")
        transBeforeAmount = transBeforeAmount - transPrevPays
        ' When refunds equal or exceed the overpayments, the net is checked again in SQL, and a
        ' positive net returns early. Otherwise the available amount is reset to the gross
        ' overpayment total. Example: overpayments 300 and refunds 300 give 0, so it becomes 0 +
        ' 300 = 300.
        If transBeforeAmount <= 0 Then
            sql = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM FROM [transaction_items] T WHERE T.project_id = '" & sqlProjID & "'"
            sql = gf_ExecuteQueryScalar(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If CDbl(sql) > 0 Then
                Return True
            End If
            transBeforeAmount = transPrevPays + transBeforeAmount
        End If
        Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        ' cn carries only the invoice updates and the per-row transactions. The invoice row itself
        ' is read through the session connection.
        If cn.State <> ConnectionState.Open Then cn.Open()   'get the inv data
        sql = "SELECT * FROM invoice where invoice_id = '" & pInvID & "'"
        rsInv = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        If rsInv IsNot Nothing AndAlso rsInv.Rows.Count > 0 Then           'process
            ' pRem starts at the full invoice_amount and falls as each row is applied.
            pRem = rsInv.Rows(0).Item("invoice_amount")
            For r As Integer = 0 To rsTrans.Rows.Count - 1
                'Save current trans state
                Dim tr As SqlClient.SqlTransaction = cn.BeginTransaction
                paidAmount = rsTrans.Rows(r).Item("amount")
                ' A row bigger than what is still unapplied of the available total is cut
                ' to the unapplied remainder.
                If paidAmount > transBeforeAmount - pTotPaid Then
                    paidAmount = transBeforeAmount - pTotPaid
                End If
                TypeHelper.gf_FillObjectProperties(pTrans, rsTrans.Rows(r))
                ' Example: invoice 500, overpayment rows 200 and 400, available 600. Row 1 fits,
                ' becomes a Payment, and pRem drops to 300. Row 2 (400) exceeds 300. The original
                ' is cut to 100 and unlinked, and a new 300 Payment row is created. The invoice
                ' then shows paid 500, remaining 0, and the loop exits.
                If pRem >= paidAmount Then
                    'update trans				
                    pRem = pRem - paidAmount
                    pTrans.State = BoState.Old
                    pTrans.trans_type = "Payment"
                    pTrans.invoice_id = rsInv.Rows(0).Item("invoice_id")
                    pTrans.account_code = Nothing
                    pTrans.account_text = Nothing
                    pInv = New Invoice
                    If pRem = 0 Then
                        fullyPaid = True
                        pInv.flag_fully_paid = 1
                    End If
                    pInv.invoice_id = Guid.Parse(pInvID)
                    pInv.invoice_paid = pTotPaid + paidAmount
                    pInv.invoice_remaining = pRem
                    ' Only the listed columns are updated, within tr. The transaction is committed
                    ' before pTrans.gf_Save, which is not part of tr.
                    InvoiceDAL.gf_UpdateInvoice(pInv, cn, tr, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")

                    If Not tr Is Nothing Then
                        tr.Commit()
                    End If
                    pTrans.gf_Save()
                    pTotPaid = pTotPaid + paidAmount
                Else
                    ' The leftover beyond what the invoice still owes stays on the original row,
                    ' now unlinked from any invoice.
                    pAmount = paidAmount - pRem
                    pTrans.amount = pAmount
                    pTrans.account_code = Nothing
                    pTrans.account_text = Nothing
                    pTrans.invoice_id = Nothing
                    pTrans.State = BoState.Old
                    pTrans.gf_Save()

                    ' The same object is reused. Marking it New with a fresh ID makes the next
                    ' save insert the applied part rather than overwrite the reduced original.
                    pTrans.State = BoState.[New]
                    pTrans.transaction_item_id = Guid.NewGuid
                    pTrans.invoice_id = Guid.Parse(rsInv.Rows(0).Item("invoice_id").ToString)
                    pTrans.amount = pRem
                    pTrans.trans_type = "Payment"
                    pTrans.gf_Save()
                    fullyPaid = True

                    pInv = New Invoice
                    pInv.invoice_id = Guid.Parse(pInvID)
                    pInv.flag_fully_paid = 1
                    pInv.invoice_paid = pTotPaid + pRem
                    pInv.invoice_remaining = 0
                    InvoiceDAL.gf_UpdateInvoice(pInv, cn, tr, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")

                    If tr IsNot Nothing Then
                        tr.Commit()
                    End If

                    pTotPaid = pTotPaid + paidAmount
                End If
                ' Once the invoice is covered, no further rows are used.
                If fullyPaid Then Exit For

                ' Stops when the available amount has been fully applied, even if the invoice
                ' still has a balance.
                If transBeforeAmount - pTotPaid <= 0 Then
                    Return True
                End If
            Next
        End If
        End Using
    End Function
    '-----	check for credits and applied to Invoice 
    Private Shared Function checkCredits(pProjID As String, pInvID As String) As Boolean
        ' Mirrors checkOverPayments for Credit rows. Credits already linked to an invoice are
        ' subtracted from the available total and skipped in the loop. Applied credits keep type
        ' Credit and set both invoice_id and invoice_id_on to the invoice. Like the overpayment
        ' version, it returns False when it reaches End Function.
        Dim fullyPaid As Boolean
        Dim transPrevPays As Decimal
        Dim transBeforeAmount As Decimal
        Dim paidAmount As Decimal
        Dim pTrans As New TransactionItem
        Dim pInv As New Invoice
        Dim rsTrans As New DataTable
        Dim rsInv As New DataTable
        Dim sql As String
        Dim pAmount As Decimal
        Dim pTotPaid As Decimal
        Dim pRem As Decimal
        Dim sqlProjID As String = Replace(pProjID, "'", "''")

        ' Counts only credits already attached to some invoice, so they are not applied twice.
        sql = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & sqlProjID & "' AND flag_credit = 1 AND trans_type = 'Credit' AND invoice_id IS NOT NULL"
        sql = gf_ExecuteQueryScalar(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If IsNumeric(sql) Then transPrevPays = CDec(sql)

        sql = "SELECT * FROM transaction_items WHERE project_id = '" & sqlProjID & "' AND trans_type = 'Credit'"
        rsTrans = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
        If rsTrans Is Nothing OrElse rsTrans.Rows.Count = 0 Then
            Return True
        End If

        transBeforeAmount = rsTrans.Compute("SUM(amount)", "")
        transBeforeAmount = transBeforeAmount - transPrevPays
        If transBeforeAmount <= 0 Then
            'check if any refunds made
            sql = "SELECT SUM(ISNULL(CASE WHEN T.trans_type = 'Credit' THEN T.amount END,0)) - SUM(ISNULL(CASE WHEN T.trans_type = 'Refund' THEN T.amount END,0)) AS REM FROM [transaction_items] T WHERE T.project_id = '" & sqlProjID & "'"
            ' ISNULL makes each side 0 when that type has no rows, so REM stays numeric. Example:
            ' credits 400 and refunds 100 give 300, which returns early.
            sql = gf_ExecuteQueryScalar(sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If CDbl(sql) > 0 Then
                Return True
            End If
            transBeforeAmount = transPrevPays + transBeforeAmount
        End If
        Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        If cn.State <> ConnectionState.Open Then cn.Open()   'get the inv data
        sql = "SELECT * FROM invoice where invoice_id = '" & pInvID & "'"
        rsInv = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)

        If rsInv IsNot Nothing AndAlso rsInv.Rows.Count > 0 Then           'process
            pRem = rsInv.Rows(0).Item("invoice_amount")
            For r As Integer = 0 To rsTrans.Rows.Count - 1
                ' Linked credits are skipped before any transaction is begun for the row.
                If Not IsDBNull(rsTrans.Rows(r).Item("invoice_id")) Then Continue For
                'Save current trans state
                Dim tr As SqlClient.SqlTransaction = cn.BeginTransaction
                paidAmount = rsTrans.Rows(r).Item("amount")
                ' A credit larger than what is still unapplied of the available total is cut to
                ' that remainder.
                If paidAmount > transBeforeAmount - pTotPaid Then
                    paidAmount = transBeforeAmount - pTotPaid
                End If
                TypeHelper.gf_FillObjectProperties(pTrans, rsTrans.Rows(r))
                ' Example: invoice 250 with an unapplied credit of 400. The credit exceeds pRem,
                ' so the original is cut to 150 and unlinked. A new 250 Credit row is tied to the
                ' invoice, which is then marked fully paid.
                If pRem >= paidAmount Then
                    'update trans				
                    pRem = pRem - paidAmount
                    pTrans.State = BoState.Old
                    pTrans.trans_type = "Credit"
                    pTrans.invoice_id = rsInv.Rows(0).Item("invoice_id")
                    pTrans.invoice_id_on = rsInv.Rows(0).Item("invoice_id")
                    pTrans.account_code = Nothing
                    pTrans.account_text = Nothing
                    pInv = New Invoice
                    If pRem = 0 Then
                        fullyPaid = True
                        pInv.flag_fully_paid = 1
                    End If
                    pInv.invoice_id = Guid.Parse(pInvID)
                    pInv.invoice_paid = pTotPaid + paidAmount
                    pInv.invoice_remaining = pRem
                    ' In this branch the column list also names invoice_id_on.
                    InvoiceDAL.gf_UpdateInvoice(pInv, cn, tr, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id,invoice_id_on")

                    If Not tr Is Nothing Then
                        tr.Commit()
                    End If
                    pTrans.gf_Save()
                    pTotPaid = pTotPaid + paidAmount
                Else
                    pAmount = paidAmount - pRem
                    pTrans.amount = pAmount
                    pTrans.account_code = Nothing
                    pTrans.account_text = Nothing
                    pTrans.invoice_id = Nothing
                    pTrans.State = BoState.Old
                    ' The first save updates the original credit with its reduced amount. The
                    ' object is then turned into a new row for the applied part.
                    pTrans.gf_Save()

                    pTrans.State = BoState.[New]
                    pTrans.transaction_item_id = Guid.NewGuid
                    pTrans.invoice_id = Guid.Parse(rsInv.Rows(0).Item("invoice_id").ToString)
                    pTrans.invoice_id_on = Guid.Parse(rsInv.Rows(0).Item("invoice_id").ToString)
                    pTrans.amount = pRem
                    pTrans.trans_type = "Credit"
                    pTrans.gf_Save()
                    fullyPaid = True

                    pInv = New Invoice
                    pInv.invoice_id = Guid.Parse(pInvID)
                    pInv.flag_fully_paid = 1
                    pInv.invoice_paid = pTotPaid + pRem
                    pInv.invoice_remaining = 0
                    InvoiceDAL.gf_UpdateInvoice(pInv, cn, tr, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")

                    If tr IsNot Nothing Then
                        tr.Commit()
                    End If

                    pTotPaid = pTotPaid + paidAmount
                End If
                ' Ends the loop once the invoice is fully covered.
                If fullyPaid Then Exit For

                ' Returns once every available credit has been applied.
                If transBeforeAmount - pTotPaid <= 0 Then
                    Return True
                End If
            Next
        End If
        End Using
    End Function


End Class

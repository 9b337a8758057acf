Imports System.Data.SqlClient
Imports System.Web

Partial Public Class Invoice

    Public Shared Function deleteAnyInvoice(ByVal iInvoiceID As String, ByVal iProjectID As String, ByVal ol_client_id As String, Optional ByVal isDraft As Boolean = True) As Boolean
        Dim oTE As New Time_Expense
        Dim sSQL As String
        Dim oDS As New DataTable
        Dim paramList As New ArrayList

        ' If() turns a Nothing id into an empty string so Replace does not fail, and doubling each
        ' single quote lets the value sit inside the quoted SQL literals built below.
        iInvoiceID = If(iInvoiceID, "").Replace("'", "''")
        iProjectID = If(iProjectID, "").Replace("'", "''")

        ' A draft invoice picks up every slip of the project still marked with the draft image,
        ' whatever invoice it belongs to. A billed invoice picks up only the billed slips that
        ' carry this invoice id.
        If isDraft Then
            sSQL = "SELECT * From Time_Expense WHERE completion_image LIKE '%slip_draft%' AND project_id = '" & iProjectID & "'"
        Else
            sSQL = "SELECT * From Time_Expense WHERE completion_image LIKE '%slip_billed%' AND project_id = '" & iProjectID & "' AND invoice_id = '" & iInvoiceID & "'"
        End If

        oDS = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        If oDS IsNot Nothing Then
            Dim iRow As Integer
            ' Each matched slip is rebuilt on a fresh Time_Expense so values set for one row
            ' cannot carry over into the next row's update.
            For iRow = 0 To oDS.Rows.Count - 1
                oTE = New Time_Expense
                'Create data state to update
                paramList.Clear()
                ' When the project needs slip approval, a slip with a blank or "0" flag_approved
                ' goes back to the complete image, and any other value goes to the approved image.
                ' Without approval, charge_status_id 0 selects the no-charge image.
                If fnSlipApprovalRequird(iProjectID) = True Then
                    If oDS.Rows(iRow).Item("flag_approved") & "" = "" Or oDS.Rows(iRow).Item("flag_approved") & "" = "0" Then
                        oTE.completion_image = "../AO_Images/slip_complete.png"
                    Else
                        oTE.completion_image = "../AO_Images/slip_approved.png"
                    End If
                Else
                    If oDS.Rows(iRow).Item("charge_status_id") = 0 Then
                        oTE.completion_image = "../AO_Images/slip_nocharge.png"
                    Else
                        oTE.completion_image = "../AO_Images/slip_complete.png"
                    End If
                End If
                paramList.Add("completion_image")
                ' Markup and invoiced amount are zeroed so the slip no longer reports anything as
                ' billed.
                oTE.markup = 0
                paramList.Add("markup")
                oTE.invoiced_amount = 0
                paramList.Add("invoiced_amount")

                ' Hourly slips (rate_type_id "1") and no-charge slips get total = hours ×
                ' bill_rate, but only when both values are numeric; for example, 2.5 hours at 100
                ' gives 250. Fixed slips (rate_type_id "2") take bill_rate as the whole total. Any
                ' other slip leaves "total" off the list, so its stored total is not rewritten.
                If ((((oDS.Rows(iRow).Item("rate_type_id") & "" = "1") Or (oDS.Rows(iRow).Item("charge_status_id") & "" = "0")) _
                   And (IsNumeric(oDS.Rows(iRow).Item("hours") & "")) _
                   And (IsNumeric(oDS.Rows(iRow).Item("bill_rate") & "")))) Then
                    oTE.total = oDS.Rows(iRow).Item("hours") * oDS.Rows(iRow).Item("bill_rate")
                    paramList.Add("total")
                ElseIf (oDS.Rows(iRow).Item("rate_type_id") & "" = "2" And IsNumeric(oDS.Rows(iRow).Item("bill_rate"))) Then
                    'Fixed fee or expense needs item to be fully billed instantly. If only part of the fee is being billed, then the original slip needs to be deleted and reentered.
                    oTE.total = oDS.Rows(iRow).Item("bill_rate")
                    paramList.Add("total")
                End If

                ' Tax1 applies unless tax_method is "no_tax", and tax2 only under "two_rates".
                ' Each tax also needs its flag set and a numeric rate. Both taxes are rates
                ' multiplied by oTE.total. For example, total 250 with tax1 0.08 and tax2 0.05
                ' adds 20 and 12.5, and 250 is then added, giving 282.5 on a fresh object.
                If (((oDS.Rows(iRow).Item("flag_tax1") & "") <> "") AndAlso (oDS.Rows(iRow).Item("flag_tax1") & "" = True) AndAlso (IsNumeric(oDS.Rows(iRow).Item("tax1") & ""))) _
                   AndAlso (oDS.Rows(iRow).Item("tax_method") & "" <> "no_tax") Then
                    oTE.total_with_tax = oDS.Rows(iRow).Item("tax1") * oTE.total
                End If
                If (((oDS.Rows(iRow).Item("flag_tax2") & "") <> "") AndAlso (oDS.Rows(iRow).Item("flag_tax2") & "" = True) AndAlso (IsNumeric(oDS.Rows(iRow).Item("tax2") & ""))) _
                   AndAlso (oDS.Rows(iRow).Item("tax_method") & "" = "two_rates") Then
                    oTE.total_with_tax += oDS.Rows(iRow).Item("tax2") * oTE.total
                End If

                'Reset Time Expense state to ready to bill
                oTE.total_with_tax += oTE.total
                paramList.Add("total_with_tax")
                ' Clearing invoice_id unlinks the slip from the invoice being deleted, so the slip
                ' can be billed again.
                oTE.invoice_id = Nothing
                paramList.Add("invoice_id")

                ' time_expense_id is listed with the other columns so the update can locate the
                ' existing slip row.
                oTE.time_expense_id = oDS.Rows(iRow).Item("time_expense_id")
                paramList.Add("time_expense_id")
                oTE.ParamList = paramList
                ' Runs once per slip, so n matched slips mean n separate updates.
                oTE.CreateUpdateTimeExpense(True, False)
            Next
        End If

        ''Remove Lines From Invoice
        sSQL = "SELECT SUM(ISNULL(amount,0)) AS amount, project_phase_id FROM invoice_lineitems WHERE invoice_id = '" & iInvoiceID & "' GROUP BY project_phase_id"
        ' The line-item sums must be read before the DELETE below, because they are needed
        ' afterwards to roll back phase balances. Grouping by phase yields one amount per
        ' project_phase_id, with null amounts counted as 0.
        oDS = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        sSQL = "DELETE From invoice_lineitems WHERE invoice_id = '" & iInvoiceID & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        'updating project_phase invoice balance
        If oDS IsNot Nothing AndAlso oDS.Rows.Count > 0 And Not isDraft Then
            ' Phase balances are rolled back only for finalized invoices. Phases whose summed
            ' amount is 0 are skipped.
            For Each dr As DataRow In oDS.Rows
                If dr("amount") <> 0 Then
                    sSQL = "UPDATE project_phase SET "
                    ' Moves the amount from invoiced back to remaining. For example, an amount of
                    ' 500 on a phase with 2000 invoiced and 3000 remaining leaves 1500 and 3500.
                    ' The "> 0" guard leaves phases with nothing invoiced unchanged.
                    sSQL &= "clc_invoiced_fees_fixed = ISNULL(clc_invoiced_fees_fixed, 0) - " & dr("amount")
                    sSQL &= ", clc_invoiced_fees_remaining = ISNULL(clc_invoiced_fees_remaining, 0) + " & dr("amount")
                    sSQL &= " WHERE project_phase_id = '" & dr("project_phase_id").ToString & "' AND ISNULL(clc_invoiced_fees_fixed, 0) > 0"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

                    ' Recomputes the invoiced share against the fixed budget, where a null budget
                    ' divides by 1. For example, 1500 invoiced on a 6000 budget gives 0.25. This
                    ' runs even when the guarded update above changed nothing.
                    sSQL = "UPDATE project_phase SET clc_invoiced_percent = clc_invoiced_fees_fixed / ISNULL(budget_fees_fixed, 1)"
                    sSQL &= " WHERE project_phase_id = '" & dr("project_phase_id").ToString & "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
                End If
            Next
        End If

        'updating project balance
        If Not isDraft Then
            ' Subtracts the invoice amount from the project balance by joining on the invoice row.
            ' It must run before the invoice itself is deleted below, or the join finds nothing.
            sSQL = "UPDATE project SET clc_t_project_balance = ISNULL(clc_t_project_balance, 0) - ISNULL(invoice_amount, 0) from invoice WHERE "
            sSQL &= "project.project_id=invoice.project_id AND invoice.invoice_id= '" & iInvoiceID & "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        End If

        'Delete invoice options
        sSQL = "DELETE From invoice_options WHERE invoice_id = '" & iInvoiceID & "'"
        ' Options and line items are removed before the invoice row they refer to.
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        'Delete Invoice
        sSQL = "DELETE From invoice WHERE invoice_id = '" & iInvoiceID & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        'Delete Invoicing on
        sSQL = "UPDATE transaction_items SET invoice_id_on = null WHERE invoice_id_on = '" & iInvoiceID & "'"
        ' Transaction items that were applied on this invoice lose that link, so credits and
        ' payments no longer point at a deleted invoice.
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        ' The stored procedure runs on its own connection and transaction, separate from the
        ' session connection used above. iProjectID must parse as a Guid, or Guid.Parse throws
        ' after all the deletes above have already run.
        Using gcnLocal As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            Dim gcmdLocal As New SqlClient.SqlCommand()
            If gcnLocal.State <> ConnectionState.Open Then
                gcnLocal.Open()
            End If
            Dim gTransLocal As SqlClient.SqlTransaction = gcnLocal.BeginTransaction()
            Dim sp As SqlClient.SqlCommand = gcnLocal.CreateCommand()
            sp.Connection = gcnLocal
            sp.Transaction = gTransLocal
            sp.CommandType = CommandType.StoredProcedure
            sp.CommandText = "Recal_Inv_Previous_Balance"

            sp.Parameters.Add(New SqlClient.SqlParameter("@in_proj", SqlDbType.UniqueIdentifier))
            sp.Parameters("@in_proj").Value = Guid.Parse(iProjectID)

            sp.ExecuteNonQuery()

            ' Only the stored procedure call is inside this transaction. The earlier statements
            ' are not rolled back if it fails.
            gTransLocal.Commit()
            gcnLocal.Close()
        End Using
        ' Looks up the project's contact and passes its id to gf_BillingColor. Appending "" turns
        ' a null result into an empty string.
        Contact.gf_BillingColor(gf_ExecuteQueryScalar("SELECT Contact_ID FROM Project WHERE Project_ID='" & iProjectID & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) & "")

        ' No path in this method returns False.
        Return True
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is Object; it is always True. pInvNumber is ByRef
    ''' and receives the chosen number even when no draft invoice exists.
    ''' </summary>
    Public Shared Function finalizeInvoice(ByVal pProjID As String, Optional ByRef pInvNumber As String = "")

        Dim sSQL As String = ""
        Dim sInvoiceID As String
        Dim sInvoiceNumber As String
        Dim dt, dtFlagProjectSpecific As DataTable
        Dim oSql As New SQLNative
        Dim sAltInvoiceNumber As String
        ' Nothing becomes an empty string, and quotes are doubled because pProjID is embedded in
        ' every query below and is passed on to the helper calls.
        pProjID = If(pProjID, "").Replace("'", "''")
        sSQL = "SELECT ISNULL(flag_use_project_specific_inv_num,0) AS flag_use_project_specific_inv_num, invoice_number FROM project_bill WHERE project_id = '" & pProjID & "';"
        dtFlagProjectSpecific = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        ' Project-specific numbering is used only when the flag reads "1" and the project_bill row
        ' already holds an invoice number. Otherwise the shared numbering is used.
        If dtFlagProjectSpecific IsNot Nothing AndAlso dtFlagProjectSpecific.Rows.Count > 0 AndAlso (dtFlagProjectSpecific.Rows(0)("flag_use_project_specific_inv_num").ToString = "1" And dtFlagProjectSpecific.Rows(0)("invoice_number").ToString <> "") Then
            ' Only the first draft invoice of the project is finalized. If none exists, sInvoiceID
            ' stays unset and no update happens.
            sSQL = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & pProjID & "' AND flag_draft=1"
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                sInvoiceID = dt.Rows(0)("invoice_id").ToString
                sAltInvoiceNumber = dt.Rows(0)("alt_invoice_number").ToString
            End If
            ' With no alternate number stored, numbers are drawn from the project sequence until
            ' fp_checkInvoiceNumberInUse reports one free. Each draw passes True to the increment,
            ' so skipped numbers are consumed. A stored alternate number is used as-is in this
            ' branch.
            If sAltInvoiceNumber = "" Then
                sInvoiceNumber = projectSpecific_invoiceNumber_increment(pProjID, True)
                If fp_checkInvoiceNumberInUse(sInvoiceNumber) Then
                    While fp_checkInvoiceNumberInUse(sInvoiceNumber)
                        sInvoiceNumber = projectSpecific_invoiceNumber_increment(pProjID, True)
                    End While
                End If
                sAltInvoiceNumber = sInvoiceNumber ' alt_invoice_number for legacy invoice numbers
            Else
                sInvoiceNumber = sAltInvoiceNumber
            End If
        Else
            sSQL = "SELECT invoice_id, alt_invoice_number from invoice WHERE project_id = '" & pProjID & "' AND flag_draft=1"
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                sInvoiceID = dt.Rows(0)("invoice_id").ToString
                sAltInvoiceNumber = dt.Rows(0)("alt_invoice_number").ToString
            End If
            ' In the shared sequence, a stored alternate number is kept only if it is not already
            ' in use. Otherwise numbers are drawn until a free one appears.
            If sAltInvoiceNumber = "" Then
                sInvoiceNumber = invoiceNumber_increment(True)
                If fp_checkInvoiceNumberInUse(sInvoiceNumber) Then
                    While fp_checkInvoiceNumberInUse(sInvoiceNumber)
                        sInvoiceNumber = invoiceNumber_increment(True)
                    End While
                End If
                sAltInvoiceNumber = sInvoiceNumber ' alt_invoice_number for legacy invoice numbers
            Else ' wenn legacy invoice number is in use, choose a new invoice number
                If (fp_checkInvoiceNumberInUse(sAltInvoiceNumber)) Then
                    While fp_checkInvoiceNumberInUse(sAltInvoiceNumber)
                        sAltInvoiceNumber = invoiceNumber_increment(True)
                    End While
                End If
                sInvoiceNumber = sAltInvoiceNumber
            End If
        End If
        pInvNumber = sInvoiceNumber
        ' Everything below requires a draft invoice to have been found.
        If sInvoiceID <> "" Then
            ' The draft flag is cleared, the invoice is marked finalized and outstanding, and
            ' invoice_number and alt_invoice_number are both set to the chosen number.
            sSQL = "UPDATE invoice set flag_draft = null, flag_finalized = 1, clc_outstanding = 1, invoice_number = '" & Replace(sInvoiceNumber, "'", "''") & "', alt_invoice_number = '" & Replace(sInvoiceNumber, "'", "''") & "'  WHERE invoice_id = '" & sInvoiceID & "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

            ' The order is slips first, then phase figures, then overpayments and credits.
            ' Overpayments are applied before credits, so credits only cover what overpayments
            ' left unpaid.
            finalizeSlips(sInvoiceID)

            fp_UpdatePhaseCals(pProjID, sInvoiceID, Action.Finalized)

            checkOverPayments(pProjID, sInvoiceID.ToString)
            checkCredits(pProjID, sInvoiceID.ToString)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the project's overpayments to the invoice just finalized, turning them into
    ''' payments. Returns True when there were none, when the early check exits, or when the
    ''' overpayment total is used up. It returns False when the invoice is paid first or the invoice
    ''' row is missing.
    ''' </summary>
    Private Shared Function checkOverPayments(pProjID As String, pInvID As String) As Boolean
        Dim sSQL As String
        Dim bTransactionsComplete As Boolean
        Dim bInvoiceComplete As Boolean
        Dim dOverpayments_Total As Decimal
        Dim dInvoiceAmount As Decimal
        Dim dTransactionAmount As Decimal
        Dim dAppliedThisLoop As Decimal
        Dim dDifference As Decimal
        Dim dRefund_Total As Decimal
        Dim bioverpayment_Tmp As New TransactionItem
        Dim boInvoice_Tmp As New Invoice
        Dim DTOverpayments As New DataTable
        Dim DTInvoice As New DataTable

        ' Only refunds flagged with flag_refund count here. A non-numeric or empty result leaves
        ' dRefund_Total at 0.
        sSQL = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & pProjID & "' AND flag_refund = 1 AND trans_type = 'Refund'"
        sSQL = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If IsNumeric(sSQL) Then
            dRefund_Total = sSQL
        End If
        sSQL = "SELECT * FROM transaction_items WHERE project_id = '" & pProjID & "' AND trans_type = 'Overpayment'"
        DTOverpayments = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        If DTOverpayments Is Nothing OrElse DTOverpayments.Rows.Count = 0 Then
            bTransactionsComplete = True
            GoTo exitfunction
        Else
            ' Compute sums the amount column of the fetched rows. Refunds are subtracted to get
            ' what is still available.
            dOverpayments_Total = DTOverpayments.Compute("SUM(amount)", "")
            dOverpayments_Total -= dRefund_Total
            ' When refunds cover the overpayments, a second total that counts every Refund row is
            ' checked. If that total is positive, the method stops. Otherwise the refunds are
            ' added back, so the loop works with the raw overpayment sum; for example, 300
            ' overpaid and 300 refunded gives 0, the check is not positive, and the loop uses 300.
            If dOverpayments_Total <= 0 Then
                sSQL = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM "
                sSQL &= "FROM [transaction_items] T "
                sSQL &= "WHERE T.project_id = '" & pProjID & "'"

                sSQL = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                If sSQL > 0 Then
                    bTransactionsComplete = True
                    GoTo exitfunction
                Else

                    dOverpayments_Total += dRefund_Total
                End If

            End If
        End If
        ' This connection is opened only past the early exits, so the GoTo paths never open it.
        ' Each row below starts its own transaction on it.
        Dim cnLocal = New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        If cnLocal.State <> ConnectionState.Open Then
            cnLocal.Open()
        End If
        sSQL = "SELECT * FROM invoice where invoice_id = '" & pInvID & "'"
        DTInvoice = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        If DTInvoice IsNot Nothing AndAlso DTInvoice.Rows.Count > 0 Then
            ' dInvoiceAmount is the invoice's full amount. It is reduced as overpayments are
            ' applied, and any earlier invoice_paid value is not read.
            dInvoiceAmount = DTInvoice.Rows(0)("invoice_amount")
            For I As Integer = 0 To DTOverpayments.Rows.Count - 1
                Dim lTrans As SqlClient.SqlTransaction = cnLocal.BeginTransaction()
                dTransactionAmount = DTOverpayments.Rows(I)("amount")
                ' Caps each row at what is left of the total, so the amount applied never exceeds
                ' dOverpayments_Total.
                If dTransactionAmount > dOverpayments_Total - dAppliedThisLoop Then
                    dTransactionAmount = dOverpayments_Total - dAppliedThisLoop
                End If
                ' Copies the row's columns onto the reused TransactionItem, so each pass starts
                ' from that row's stored values.
                TypeHelper.gf_FillObjectProperties(bioverpayment_Tmp, DTOverpayments.Rows(I)) 'Fill same values
                ' The whole row fits in what is still owed: it becomes a Payment on this invoice.
                ' For example, invoice 1000 with a 400 overpayment leaves 600, giving paid 400 and
                ' remaining 600.
                If dInvoiceAmount >= dTransactionAmount Then

                    dInvoiceAmount -= dTransactionAmount
                    bioverpayment_Tmp.State = BoState.Old
                    bioverpayment_Tmp.trans_type = "Payment"
                    bioverpayment_Tmp.invoice_id = DTInvoice.Rows(0)("invoice_id")
                    bioverpayment_Tmp.account_code = Nothing
                    bioverpayment_Tmp.account_text = Nothing
                    boInvoice_Tmp = New Invoice
                    If dInvoiceAmount = 0 Then
                        bInvoiceComplete = True
                        boInvoice_Tmp.flag_fully_paid = 1
                    End If
                    boInvoice_Tmp.invoice_id = Guid.Parse(pInvID)
                    boInvoice_Tmp.invoice_paid = dAppliedThisLoop + dTransactionAmount
                    ' Remaining is worked out from the original invoice amount minus everything
                    ' applied so far, including this row.
                    boInvoice_Tmp.invoice_remaining = CType(DTInvoice.Rows(0)("invoice_amount") - dAppliedThisLoop - dTransactionAmount, Nullable(Of Double))
                    InvoiceDAL.gf_UpdateInvoice(boInvoice_Tmp, cnLocal, lTrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")


                    ' The invoice update is committed before the transaction item is saved, and
                    ' gf_Save is not given lTrans.
                    If lTrans IsNot Nothing Then lTrans.Commit()

                    bioverpayment_Tmp.gf_Save()
                    dAppliedThisLoop += dTransactionAmount

                Else
                    'split the entry
                    dDifference = dTransactionAmount - dInvoiceAmount
                    bioverpayment_Tmp.amount = dDifference
                    bioverpayment_Tmp.account_code = Nothing
                    bioverpayment_Tmp.account_text = Nothing
                    bioverpayment_Tmp.invoice_id = Nothing
                    bioverpayment_Tmp.State = BoState.Old
                    bioverpayment_Tmp.gf_Save()

                    ' Switching State to New and assigning a new Guid makes the second save insert
                    ' a row instead of overwriting the one just saved.
                    bioverpayment_Tmp.State = BoState.New
                    bioverpayment_Tmp.transaction_item_id = Guid.NewGuid
                    bioverpayment_Tmp.invoice_id = Guid.Parse(DTInvoice.Rows(0)("invoice_id").ToString)
                    bioverpayment_Tmp.amount = dInvoiceAmount
                    bioverpayment_Tmp.trans_type = "Payment"
                    bioverpayment_Tmp.gf_Save()
                    bInvoiceComplete = True
                    boInvoice_Tmp = New Invoice
                    boInvoice_Tmp.invoice_id = Guid.Parse(pInvID)
                    boInvoice_Tmp.flag_fully_paid = 1
                    boInvoice_Tmp.invoice_paid = dAppliedThisLoop + dInvoiceAmount
                    boInvoice_Tmp.invoice_remaining = 0
                    InvoiceDAL.gf_UpdateInvoice(boInvoice_Tmp, cnLocal, lTrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")
                    If lTrans IsNot Nothing Then lTrans.Commit()
                    dAppliedThisLoop += dTransactionAmount
                End If
                ' Stops once the invoice is paid, or once no overpayment is left to apply.
                If bInvoiceComplete Then Exit For
                If dOverpayments_Total - dAppliedThisLoop <= 0 Then
                    bTransactionsComplete = True

                    Exit For
                End If
            Next

        End If
        cnLocal.Close()

exitfunction:
        Return bTransactionsComplete
    End Function

    ''' <summary>
    ''' Mirrors checkOverPayments for credits. Only credits not yet linked to an invoice are
    ''' applied, and applied credits keep the Credit type rather than becoming payments. Both
    ''' invoice_id and invoice_id_on are set to the finalized invoice.
    ''' </summary>
    Private Shared Function checkCredits(pProjID As String, pInvID As String) As Boolean
        Dim sSQL As String
        Dim bTransactionsComplete As Boolean
        Dim bInvoiceComplete As Boolean
        Dim dOverpayments_Total As Decimal
        Dim dPaymentsUsed_Total As Decimal
        Dim dInvoiceAmount As Decimal
        Dim dTransactionAmount As Decimal
        Dim dAppliedThisLoop As Decimal
        Dim dDifference As Decimal

        Dim bioverpayment_Tmp As New TransactionItem
        Dim boInvoice_Tmp As New Invoice
        Dim DTOverpayments As New DataTable
        Dim DTInvoice As New DataTable

        ' Credits already linked to an invoice count as used. They are subtracted from the sum of
        ' all Credit rows to get what is still available.
        sSQL = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & pProjID & "' AND flag_credit = 1 AND trans_type = 'Credit' AND invoice_id IS NOT NULL"
        sSQL = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If IsNumeric(sSQL) Then
            dPaymentsUsed_Total = sSQL
        End If
        sSQL = "SELECT * FROM transaction_items WHERE project_id = '" & pProjID & "' AND trans_type = 'Credit'"
        DTOverpayments = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        If DTOverpayments Is Nothing OrElse DTOverpayments.Rows.Count = 0 Then
            bTransactionsComplete = True
            GoTo exitfunction
        Else
            dOverpayments_Total = DTOverpayments.Compute("SUM(amount)", "")
            dOverpayments_Total -= dPaymentsUsed_Total
            If dOverpayments_Total <= 0 Then
                ' Unlike the overpayment check, ISNULL makes a missing Credit or Refund sum count
                ' as 0.
                sSQL = "SELECT SUM(ISNULL(CASE WHEN T.trans_type = 'Credit' THEN T.amount END,0)) - SUM(ISNULL(CASE WHEN T.trans_type = 'Refund' THEN T.amount END,0)) AS REM "
                sSQL &= "FROM [transaction_items] T "
                sSQL &= "WHERE T.project_id = '" & pProjID & "'"

                sSQL = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                If sSQL > 0 Then
                    bTransactionsComplete = True
                    GoTo exitfunction
                Else

                    ' Adds the used credits back, so the loop works with the sum of all credit
                    ' rows.
                    dOverpayments_Total += dPaymentsUsed_Total
                End If
            End If
        End If
        Dim cnLocal = New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        If cnLocal.State <> ConnectionState.Open Then
            cnLocal.Open()
        End If
        sSQL = "SELECT * FROM invoice where invoice_id = '" & pInvID & "'"
        DTInvoice = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        If DTInvoice IsNot Nothing AndAlso DTInvoice.Rows.Count > 0 Then
            dInvoiceAmount = DTInvoice.Rows(0)("invoice_amount")
            For I As Integer = 0 To DTOverpayments.Rows.Count - 1
                ' Credits already tied to an invoice are skipped. No transaction is opened for
                ' them.
                If Not IsDBNull(DTOverpayments.Rows(I)("invoice_id")) Then Continue For
                Dim lTrans As SqlClient.SqlTransaction = cnLocal.BeginTransaction()
                dTransactionAmount = DTOverpayments.Rows(I)("amount")
                If dTransactionAmount > dOverpayments_Total - dAppliedThisLoop Then
                    dTransactionAmount = dOverpayments_Total - dAppliedThisLoop
                End If
                TypeHelper.gf_FillObjectProperties(bioverpayment_Tmp, DTOverpayments.Rows(I)) 'Fill same values
                ' The credit fits in what is owed, so the existing credit row is linked to this
                ' invoice through invoice_id and invoice_id_on.
                If dInvoiceAmount >= dTransactionAmount Then

                    dInvoiceAmount -= dTransactionAmount
                    bioverpayment_Tmp.State = BoState.Old
                    bioverpayment_Tmp.trans_type = "Credit"
                    bioverpayment_Tmp.invoice_id = DTInvoice.Rows(0)("invoice_id")
                    bioverpayment_Tmp.invoice_id_on = DTInvoice.Rows(0)("invoice_id")
                    bioverpayment_Tmp.account_code = Nothing
                    bioverpayment_Tmp.account_text = Nothing
                    boInvoice_Tmp = New Invoice
                    If dInvoiceAmount = 0 Then
                        bInvoiceComplete = True
                        boInvoice_Tmp.flag_fully_paid = 1
                    End If
                    boInvoice_Tmp.invoice_id = Guid.Parse(pInvID)
                    boInvoice_Tmp.invoice_paid = dAppliedThisLoop + dTransactionAmount
                    boInvoice_Tmp.invoice_remaining = CType(DTInvoice.Rows(0)("invoice_amount") - dAppliedThisLoop - dTransactionAmount, Nullable(Of Double))
                    ' invoice_id_on is included in this invoice update's column list, which the
                    ' split branch below does not include.
                    InvoiceDAL.gf_UpdateInvoice(boInvoice_Tmp, cnLocal, lTrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id,invoice_id_on")


                    If lTrans IsNot Nothing Then lTrans.Commit()

                    bioverpayment_Tmp.gf_Save()
                    dAppliedThisLoop += dTransactionAmount

                Else
                    'split the entry
                    dDifference = dTransactionAmount - dInvoiceAmount
                    bioverpayment_Tmp.amount = dDifference
                    bioverpayment_Tmp.account_code = Nothing
                    bioverpayment_Tmp.account_text = Nothing
                    bioverpayment_Tmp.invoice_id = Nothing
                    bioverpayment_Tmp.State = BoState.Old
                    bioverpayment_Tmp.gf_Save()

                    bioverpayment_Tmp.State = BoState.New
                    bioverpayment_Tmp.transaction_item_id = Guid.NewGuid
                    bioverpayment_Tmp.invoice_id = Guid.Parse(DTInvoice.Rows(0)("invoice_id").ToString)
                    bioverpayment_Tmp.invoice_id_on = Guid.Parse(DTInvoice.Rows(0)("invoice_id").ToString)
                    bioverpayment_Tmp.amount = dInvoiceAmount
                    bioverpayment_Tmp.trans_type = "Credit"
                    bioverpayment_Tmp.gf_Save()
                    bInvoiceComplete = True
                    boInvoice_Tmp = New Invoice
                    boInvoice_Tmp.invoice_id = Guid.Parse(pInvID)
                    boInvoice_Tmp.flag_fully_paid = 1
                    boInvoice_Tmp.invoice_paid = dAppliedThisLoop + dInvoiceAmount
                    boInvoice_Tmp.invoice_remaining = 0
                    InvoiceDAL.gf_UpdateInvoice(boInvoice_Tmp, cnLocal, lTrans, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")
                    If lTrans IsNot Nothing Then lTrans.Commit()
                    dAppliedThisLoop += dTransactionAmount
                End If
                If bInvoiceComplete Then Exit For
                ' Ends the loop once available credit runs out. It is marked complete in the same
                ' way as overpayments.
                If dOverpayments_Total - dAppliedThisLoop <= 0 Then
                    bTransactionsComplete = True

                    Exit For
                End If
            Next

        End If
        cnLocal.Close()

exitfunction:

        Return bTransactionsComplete
    End Function

End Class
